using System;
using System.Collections.Generic;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CommonHelper.Helper;
using PlugInPleasant.DataObjects;
using PlugInPleasant.Helper;

namespace PlugInPleasant
{
    /// <summary>
    /// Plug-in that lets a credential folder be synced from a Pleasant password server (the
    /// "Password Source" role) and runs the sync from the command line (type "Pleasant": one
    /// folder or, with an empty id, all).
    /// </summary>
    public class PleasantPlugIn : IPlugIn, IPlugInNodeRoles, IPlugInNodeRoleProperties, IPlugInSyncSilent
    {
        public static readonly Guid PropertiesId_Sync = new Guid("6D13C8E2-5A4F-4B91-B07D-E82F3A6C5D19");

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
                    Text = Properties.Resources.NodeRoleProperty_Pleasant,
                    NodeRoleId = NodeRoleIds.CredFolder_Sync,
                    PropertyControlFullname = "PlugInPleasant.Controls.FolderSyncPleasant",
                    PropertyDataObject = new PleasantSyncProperties(),
                    AllowedUsageType = PropertiesAllowedUsageTypes.None,
                    DoNotShowOnRootNode = true
                }
            };
        }

        public bool SupportSyncType(string type)
        {
            return type == "Pleasant";
        }

        /// <summary>1 when synced (with an empty id: always), -71 when the folder has no Pleasant sync, -100 when it failed.</summary>
        public int SyncSilent(string type, Guid id, Dictionary<string, string> commands)
        {
            if (id == Guid.Empty)
            {
                foreach (IPropertiesItemData prop in DataAccessor.PropertiesGetAllByType(PropertiesId_Sync))
                    SyncSilent(type, prop.ItemId, commands);
                return 1;
            }
            PleasantSyncProperties props = (PleasantSyncProperties)SerializerFunctions.GetObjectFromXmlString(typeof(PleasantSyncProperties), DataAccessor.PropertiesGet(id, NodeTypeIds.FolderCredentials, PropertiesId_Sync));
            if (props == null)
                return -71;
            using (PleasantSync sync = new PleasantSync())
                return sync.SyncPleasant(null, id, props) ? 1 : -100;
        }
    }
}
