/*
 * Declares one KeePass-backed sync role and two property pages to the host, and handles
 * command-line syncs. The host calls SupportSyncType before SyncSilent. SyncSilent loads a
 * folder's stored XML settings under PropertiesId_Sync, deserializes them into
 * KeePassSyncProperties and passes them to Helper.KeePassSync.SyncKeePass with no owner window.
 * The same id names the folder property page and keys the lookup in SyncSilent.
 */
using System;
using System.Collections.Generic;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CommonHelper.Helper;
using PlugInKeePass.DataObjects;

namespace PlugInKeePass
{
    /// <summary>
    /// Plug-in that lets a credential folder be synced from a KeePass file (the "Password Source"
    /// role), keeps the path of KeePass.exe as a setting for all users and runs the sync from the
    /// command line (type "KeePass": one folder or, with an empty id, all).
    /// </summary>
    public class KeePassPlugIn : IPlugIn, IPlugInNodeRoles, IPlugInNodeRoleProperties, IPlugInSyncSilent
    {
        /// <summary>
        /// Used both as the folder page's RolePropertiesId and as the key SyncSilent reads and
        /// enumerates. If its value changes, settings saved under the old value are no longer
        /// found.
        /// </summary>
        public static readonly Guid PropertiesId_Sync = new Guid("2F7A94C1-0B3E-4D68-A5E2-7C19D84B36F0");
        /// <summary>
        /// Keys the settings page only. Nothing else in this class reads it.
        /// </summary>
        public static readonly Guid PropertiesId_Settings = new Guid("B81E3D56-92AF-4C07-8E14-6D2A5F90C7E3");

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
                    Text = Properties.Resources.NodeRoleProperty_KeePass,
                    NodeRoleId = NodeRoleIds.CredFolder_Sync,
                    PropertyControlFullname = "PlugInKeePass.Controls.FolderSyncKeePass",
                    PropertyDataObject = new KeePassSyncProperties(),
                    AllowedUsageType = PropertiesAllowedUsageTypes.None,
                    DoNotShowOnRootNode = true
                },
                new NodeRoleProperties
                {
                    NodeTypeId = NodeTypeIds.Settings,
                    RolePropertiesId = PropertiesId_Settings,
                    Text = Properties.Resources.NodeRoleProperty_KeePassSettings,
                    NodeRoleId = NodeRoleIds.UserSettings,
                    PropertyControlFullname = "PlugInKeePass.Settings.KeePassSettingsControl",
                    PropertyDataObject = new KeePassSettings(),
                    AllowedUsageType = PropertiesAllowedUsageTypes.DefaultOnly,
                    ShowAlways = true
                }
            };
        }

        public bool SupportSyncType(string type)
        {
            // The comparison is exact and case-sensitive, so "keepass" is not accepted.
            return type == "KeePass";
        }

        /// <summary>1 when synced (with an empty id: always), -71 when the folder has no KeePass sync, -100 when it failed.</summary>
        public int SyncSilent(string type, Guid id, Dictionary<string, string> commands)
        {
            // An empty id means every item that has stored settings under PropertiesId_Sync. Each
            // one is synced through a recursive call with its own ItemId.
            if (id == Guid.Empty)
            {
                // The per-item return codes are not inspected, so a -71 or -100 from one folder
                // does not stop the loop.
                foreach (IPropertiesItemData prop in DataAccessor.PropertiesGetAllByType(PropertiesId_Sync))
                    SyncSilent(type, prop.ItemId, commands);
                return 1;
            }
            // Reads the credential folder's XML stored under PropertiesId_Sync. When
            // deserialization yields null, the next check returns -71 without trying a sync.
            KeePassSyncProperties props = (KeePassSyncProperties)SerializerFunctions.GetObjectFromXmlString(typeof(KeePassSyncProperties), DataAccessor.PropertiesGet(id, NodeTypeIds.FolderCredentials, PropertiesId_Sync));
            if (props == null)
                return -71;
            // The null owner runs the sync without a parent window, as in command-line use. Only a
            // true result maps to 1.
            return Helper.KeePassSync.SyncKeePass(null, id, props) ? 1 : -100;
        }
    }
}
