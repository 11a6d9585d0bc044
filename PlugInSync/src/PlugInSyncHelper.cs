/*
 * Registers the folder-sync plug-in with the host and runs the syncs it offers. The host gets one
 * node role, one image and two property pages. Each page names its control class by full type name
 * and carries a default settings object. SyncSilent reads a folder's stored settings XML and
 * deserializes it into CsvProperties or ActiveDirectoryProperties. It then hands that object to
 * SyncHelper without a page.
 */
using System;
using System.Collections.Generic;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using PlugInSync.DataObjects;
using PlugInSync.Helper;

namespace PlugInSync
{
    /// <summary>
    /// Plug-in that lets a connection folder be synced from a CSV file or from Active Directory
    /// (the "Connection Source" role with one property page each), and runs those syncs from the
    /// command line: type "Csv" or "ActiveDirectory", one folder or, with an empty id, all.
    /// </summary>
    public class PlugInSyncHelper : IPlugIn, IPlugInNodeRoles, IPlugInNodeRoleProperties, IPlugInImages, IPlugInSyncSilent
    {
        /// <summary>
        /// These fixed ids tie the role, its group and its image together. The role's ImageId is
        /// the same ImageId_Sync that GetPlugInImages registers.
        /// </summary>
        public static readonly Guid NodeRoleId_FolderSync = new Guid("5B0E8F3A-6C1D-4E52-9A47-2D8F61C3B904");
        public static readonly Guid NodeRoleGroupId_ConnectionSource = new Guid("9E3C7A15-48B2-4F6D-8C09-B1A5D27E4F38");
        public static readonly Guid ImageId_Sync = new Guid("C47D2B90-1E6A-4B85-97F3-5A0C8E2D61B7");

        public string GetPlugInName => global::PlugInSync.Properties.Resources.PlugIn_Name;

        public List<INodeRole> GetPlugInNodeRoles()
        {
            return new List<INodeRole>
            {
                new NodeRole { NodeRoleId = NodeRoleId_FolderSync, NodeRoleGroupId = NodeRoleGroupId_ConnectionSource, Text = global::PlugInSync.Properties.Resources.NodeRole_ConnectionSource, ImageId = ImageId_Sync }
            };
        }

        public List<INodeRoleProperties> GetPlugInNodeRoleProperties()
        {
            // The control names are strings, so renaming or moving FolderSyncCsv or
            // FolderSyncActiveDirectory needs the matching string changed here.
            return new List<INodeRoleProperties>
            {
                SyncPage(CloudAdminAPI.BaseIds.NodeRolePropertyIds.Sync_Folder_Csv, global::PlugInSync.Properties.Resources.NodeRoleProperty_Csv, "PlugInSync.Controls.FolderSyncCsv", new CsvProperties()),
                SyncPage(CloudAdminAPI.BaseIds.NodeRolePropertyIds.Sync_Folder_ActiveDirectory, global::PlugInSync.Properties.Resources.NodeRoleProperty_ActiveDirectory, "PlugInSync.Controls.FolderSyncActiveDirectory", new ActiveDirectoryProperties())
            };
        }

        /// <summary>
        /// Both pages apply only to connection folders, belong to the sync role and are hidden on
        /// the root node. The data argument is the page's default settings object.
        /// </summary>
        private static NodeRoleProperties SyncPage(Guid propertiesId, string text, string control, object data)
        {
            return new NodeRoleProperties
            {
                NodeTypeIdList = new List<Guid> { CloudAdminAPI.BaseIds.NodeTypeIds.FolderConnections },
                RolePropertiesId = propertiesId,
                Text = text,
                NodeRoleId = NodeRoleId_FolderSync,
                PropertyControlFullname = control,
                PropertyDataObject = data,
                AllowedUsageType = PropertiesAllowedUsageTypes.None,
                DoNotShowOnRootNode = true
            };
        }

        public List<IBaseImage> GetPlugInImages()
        {
            return new List<IBaseImage> { new BaseImage { Icon = global::PlugInSync.Properties.Resources.SyncIcon, ImageId = ImageId_Sync } };
        }

        public bool SupportSyncType(string type)
        {
            // The match is exact and case-sensitive, so "csv" is not supported.
            return type == "Csv" || type == "ActiveDirectory";
        }

        /// <summary>1 when synced (with an empty id: always), -71 when the folder has no such sync, -100 when the sync failed.</summary>
        public int SyncSilent(string type, Guid id, Dictionary<string, string> commands)
        {
            // Any type other than exactly "Csv" takes the Active Directory path, both for this
            // properties id and for the sync below.
            Guid propertiesId = type == "Csv" ? CloudAdminAPI.BaseIds.NodeRolePropertyIds.Sync_Folder_Csv : CloudAdminAPI.BaseIds.NodeRolePropertyIds.Sync_Folder_ActiveDirectory;
            // An empty id syncs, one by one, every item that has properties of this type. Their
            // results are ignored, so this branch returns 1 even when some of them fail.
            if (id == Guid.Empty)
            {
                foreach (IPropertiesItemData prop in DataAccessor.PropertiesGetAllByType(propertiesId))
                    SyncSilent(type, prop.ItemId, commands);
                return 1;
            }

            // The folder's settings are read as XML and deserialized into a fresh object. A null
            // or empty string returns -71 before any sync.
            string xml = DataAccessor.PropertiesGet(id, CloudAdminAPI.BaseIds.NodeTypeIds.FolderConnections, propertiesId);
            if (string.IsNullOrEmpty(xml))
                return -71;
            // A null first argument runs the sync without a page, and only the CSV sync gets the
            // command-line options.
            bool synced = type == "Csv"
                ? SyncHelper.SyncCsv(null, id, (CsvProperties)CommonHelper.Helper.SerializerFunctions.GetObjectFromXmlString(typeof(CsvProperties), xml), false, commands)
                : SyncHelper.SyncAD(null, id, (ActiveDirectoryProperties)CommonHelper.Helper.SerializerFunctions.GetObjectFromXmlString(typeof(ActiveDirectoryProperties), xml));
            return synced ? 1 : -100;
        }
    }
}
