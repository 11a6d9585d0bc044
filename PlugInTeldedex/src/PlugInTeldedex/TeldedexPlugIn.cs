/*
 * Tells the host application what this plug-in adds: a display name, one node role and three
 * property pages. The role puts credential-folder sync into the password-source role group. Each
 * property set ties a node type, a property id and a role to a control and to an empty data
 * object. The folder-sync page hangs off the same role id the role list declares, and so is tied
 * to that role. The other two pages are for the settings node and for single credentials.
 */
using System;
using System.Collections.Generic;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using PlugInTeldedex.DataObjects;

namespace PlugInTeldedex
{
    /// <summary>
    /// Plug-in that lets a credential folder be synced from the personal and group vaults of a
    /// KeyHub server (the "Password Source" role), with the server's settings page and a
    /// credential page choosing whether the rotating password is written into the credential.
    /// </summary>
    public class TeldedexPlugIn : IPlugIn, IPlugInNodeRoles, IPlugInNodeRoleProperties
    {
        /// <summary>
        /// Read from the resource file on each access, so it follows Resources.Culture when that is
        /// set.
        /// </summary>
        public string GetPlugInName => global::PlugInTeldedex.Properties.Resources.PlugIn_Name;

        public List<INodeRole> GetPlugInNodeRoles()
        {
            // The only role this plug-in declares; its id is the role that the folder-sync
            // property set refers to.
            return new List<INodeRole> { new NodeRole { NodeRoleId = NodeRoleIds.CredFolder_Sync, NodeRoleGroupId = NodeRoleGroupIds.CredFolder_PasswordSource, Text = global::PlugInTeldedex.Properties.Resources.NodeRole_PasswordSource, ImageId = ImageIds.NodeRole_Keys } };
        }

        public List<INodeRoleProperties> GetPlugInNodeRoleProperties()
        {
            // Control types are given as strings, so renaming or moving a control class won't be
            // caught when compiling and must be matched here by hand.
            return new List<INodeRoleProperties>
            {
                new NodeRoleProperties
                {
                    // Only this entry fills NodeTypeIdList; the other two use a single NodeTypeId.
                    NodeTypeIdList = new List<Guid> { NodeTypeIds.FolderCredentials },
                    RolePropertiesId = NodeRolePropertyIds.Sync_CredFolder_Teldedex,
                    Text = global::PlugInTeldedex.Properties.Resources.NodeRoleProperty_Teldedex,
                    NodeRoleId = NodeRoleIds.CredFolder_Sync,
                    PropertyControlFullname = "PlugInTeldedex.Controls.FolderSyncTeldedexControl",
                    PropertyDataObject = new TeldedexSyncProperties(),
                    AllowedUsageType = PropertiesAllowedUsageTypes.None,
                    DoNotShowOnRootNode = true
                },
                new NodeRoleProperties
                {
                    NodeTypeId = NodeTypeIds.Settings,
                    RolePropertiesId = NodeRolePropertyIds.EnvironmentSettings_Teldedex,
                    Text = global::PlugInTeldedex.Properties.Resources.NodeRoleProperty_TeldedexSettings,
                    NodeRoleId = NodeRoleIds.UserSettings,
                    PropertyControlFullname = "PlugInTeldedex.Controls.TeldedexSettingsControl",
                    PropertyDataObject = new TeldedexSettings(),
                    AllowedUsageType = PropertiesAllowedUsageTypes.DefaultOnly,
                    ShowAlways = true
                },
                new NodeRoleProperties
                {
                    NodeTypeId = NodeTypeIds.Credential,
                    RolePropertiesId = NodeRolePropertyIds.TeldedexCredentialProperties,
                    Text = global::PlugInTeldedex.Properties.Resources.NodeRoleProperty_TeldedexCredential,
                    NodeRoleId = NodeRoleIds.General,
                    PropertyControlFullname = "PlugInTeldedex.Controls.TeldedexCredentialControl",
                    PropertyDataObject = new TeldedexCredentialProperties(),
                    AllowedUsageType = PropertiesAllowedUsageTypes.None,
                    ShowAlways = true
                }
            };
        }
    }
}
