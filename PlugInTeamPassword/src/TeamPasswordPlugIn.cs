using System;
using System.Collections.Generic;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CommonHelper.Helper;
using PlugInTeamPassword.DataObjects;
using PlugInTeamPassword.Helper;

namespace PlugInTeamPassword
{
    /// <summary>
    /// Plug-in that lets a credential folder be synced from a Team Password Manager (the
    /// "Password Source" role) and runs the sync from the command line (type "TeamPassword": one
    /// folder or, with an empty id, all).
    /// </summary>
    public class TeamPasswordPlugIn : IPlugIn, IPlugInNodeRoles, IPlugInNodeRoleProperties, IPlugInSyncSilent
    {
        public static readonly Guid PropertiesId_Sync = new Guid("A3E5B7C9-1D2F-4E60-8B4A-9C7D6E5F4A31");

        public string GetPlugInName => Properties.Resources.PlugIn_Name;

        public List<INodeRole> GetPlugInNodeRoles()
        {
            return new List<INodeRole> { new NodeRole { NodeRoleId = NodeRoleIds.CredFolder_Sync, NodeRoleGroupId = NodeRoleGroupIds.CredFolder_PasswordSource, Text = Properties.Resources.NodeRole_PasswordSource, ImageId = ImageIds.NodeRole_Keys } };
        }

        public List<INodeRoleProperties> GetPlugInNodeRoleProperties()
        {
            return new List<INodeRoleProperties>
            {
                new NodeRoleProperties
                {
                    NodeTypeIdList = new List<Guid> { NodeTypeIds.FolderCredentials },
                    RolePropertiesId = PropertiesId_Sync,
                    Text = Properties.Resources.NodeRoleProperty_TeamPassword,
                    NodeRoleId = NodeRoleIds.CredFolder_Sync,
                    PropertyControlFullname = "PlugInTeamPassword.Controls.FolderSyncTeamPassword",
                    PropertyDataObject = new TeamPasswordSyncProperties(),
                    AllowedUsageType = PropertiesAllowedUsageTypes.None,
                    DoNotShowOnRootNode = true
                }
            };
        }

        public bool SupportSyncType(string type)
        {
            return type == "TeamPassword";
        }

        /// <summary>1 when synced (with an empty id: always), -71 when the folder has no Team Password sync, -100 when it failed.</summary>
        public int SyncSilent(string type, Guid id, Dictionary<string, string> commands)
        {
            if (id == Guid.Empty)
            {
                foreach (IPropertiesItemData prop in DataAccessor.PropertiesGetAllByType(PropertiesId_Sync))
                    SyncSilent(type, prop.ItemId, commands);
                return 1;
            }
            TeamPasswordSyncProperties props = (TeamPasswordSyncProperties)SerializerFunctions.GetObjectFromXmlString(typeof(TeamPasswordSyncProperties), DataAccessor.PropertiesGet(id, NodeTypeIds.FolderCredentials, PropertiesId_Sync));
            if (props == null)
                return -71;
            return TeamPasswordSync.SyncTeamPassword(null, id, props) ? 1 : -100;
        }
    }
}
