/*
 * Plugs Password Safe sync into the host. It declares a sync node role, a property page on
 * credential folders whose data is PasswordSafeSyncProperties, and the images both use. SyncSilent
 * runs saved syncs without UI: with an empty id it recurses once per folder that has PasswordSafe
 * settings. GetCredentials serves items synced with a nonzero SyncType. It walks up from the item
 * to the nearest ancestor folder with settings and fetches that entry's credentials live from the
 * server.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using CloudAdminAPI.Access;

namespace PlugInPasswordSafe
{
    public class PlugInPasswordSafe : CloudAdminAPI.Interfaces.IPlugIn,
        CloudAdminAPI.Interfaces.IPlugInNodeRoles,
        CloudAdminAPI.Interfaces.IPlugInNodeRoleProperties,
        CloudAdminAPI.Interfaces.IPlugInImages,
        CloudAdminAPI.Interfaces.IPlugInSyncSilent,
        CloudAdminCommon.Interfaces.IPlugInResolveCredExternal
    {
        public string GetPlugInName => Properties.Resources.PlugIn_Name;

        /// <summary>
        /// Attaches the page only to credential folders and never to the root node, under the role
        /// declared in GetPlugInNodeRoles. The control is named by its full type name, and a
        /// default settings object (FlatSync true, SyncType 0) seeds new pages.
        /// </summary>
        public List<CloudAdminAPI.Interfaces.INodeRoleProperties> GetPlugInNodeRoleProperties()
        {
            List<CloudAdminAPI.Interfaces.INodeRoleProperties> nodeRolesProperties = new List<CloudAdminAPI.Interfaces.INodeRoleProperties>();

            var nrp = new CloudAdminAPI.DataObjects.NodeRoleProperties();
            nrp.NodeTypeIdList = new List<Guid>() { CloudAdminAPI.BaseIds.NodeTypeIds.FolderCredentials };
            nrp.RolePropertiesId = CloudAdminAPI.BaseIds.NodeRolePropertyIds.Sync_CredFolder_PasswordSafe;
            nrp.Text = Properties.Resources.NodeRoleProperty_PasswordSafe;
            nrp.NodeRoleId = CloudAdminAPI.BaseIds.NodeRoleIds.CredFolder_Sync;
            nrp.PropertyControlFullname = "PlugInPasswordSafe.Controls.FolderSyncPasswordSafe";
            nrp.PropertyDataObject = new DataObjects.PasswordSafeSyncProperties();
            nrp.AllowedUsageType = CloudAdminAPI.DataObjects.PropertiesAllowedUsageTypes.None;
            nrp.DoNotShowOnRootNode = true;
            nrp.HelpTopicId = 7421;
            nodeRolesProperties.Add(nrp);

            return nodeRolesProperties;
        }

        public List<CloudAdminAPI.Interfaces.INodeRole> GetPlugInNodeRoles()
        {
            List<CloudAdminAPI.Interfaces.INodeRole> nodeRoles = new List<CloudAdminAPI.Interfaces.INodeRole>();

            // The role id matches the NodeRoleId in GetPlugInNodeRoleProperties, and its image id
            // is supplied by GetPlugInImages.
            CloudAdminAPI.DataObjects.NodeRole nrCred = new CloudAdminAPI.DataObjects.NodeRole();
            nrCred.NodeRoleId = CloudAdminAPI.BaseIds.NodeRoleIds.CredFolder_Sync;
            nrCred.NodeRoleGroupId = CloudAdminAPI.BaseIds.NodeRoleGroupIds.CredFolder_PasswordSource;
            nrCred.Text = Properties.Resources.NodeRole_PasswordSource;
            nrCred.ImageId = CloudAdminAPI.BaseIds.ImageIds.NodeRole_Keys;
            nodeRoles.Add(nrCred);

            return nodeRoles;
        }

        public List<CloudAdminAPI.Interfaces.IBaseImage> GetPlugInImages()
        {
            List<CloudAdminAPI.Interfaces.IBaseImage> baseImages = new List<CloudAdminAPI.Interfaces.IBaseImage>();

            #region key
            CloudAdminAPI.DataObjects.BaseImage bi = new CloudAdminAPI.DataObjects.BaseImage();
            bi.Icon = Properties.Resources.keys;
            bi.ImageId = CloudAdminAPI.BaseIds.ImageIds.NodeRole_Keys;
            baseImages.Add(bi);
            #endregion

            #region passwordsafe
            CloudAdminAPI.DataObjects.BaseImage bik = new CloudAdminAPI.DataObjects.BaseImage();
            bik.Icon = Properties.Resources.PasswordSafe;
            bik.ImageId = CloudAdminAPI.BaseIds.ImageIds.PasswordSafe;
            baseImages.Add(bik);
            #endregion

            return baseImages;
        }

        public bool SupportSyncType(string type)
        {
            // Exact, case-sensitive match on the same type string used by SyncSilent,
            // GetCredentials and the sync helper.
            if (type == "PasswordSafe")
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Returns 1 on success or after a fan-out, -71 when the folder has no PasswordSafe
        /// settings, -100 when the sync fails, and -1 for other types.
        /// </summary>
        public int SyncSilent(string type, Guid id, Dictionary<string, string> commands)
        {
            // Each folder's result is ignored, so the fan-out returns 1 even if some syncs fail.
            if (type == "PasswordSafe" && id.Equals(Guid.Empty))
            {
                List<CloudAdminAPI.Interfaces.IPropertiesItemData> props = CloudAdminCommon.Access.DataAccessor.PropertiesGetAllByType(CloudAdminAPI.BaseIds.NodeRolePropertyIds.Sync_CredFolder_PasswordSafe);
                if (props != null)
                {
                    foreach (CloudAdminAPI.Interfaces.IPropertiesItemData prop in props)
                    {
                        SyncSilent(type, prop.ItemId, commands);
                    }
                }
                return 1;
            }

            var startFolderBaseItem = CloudAdminCommon.Access.DataAccessor.BaseItemGet(id);
            List<object> properties = CloudAdminCommon.Access.DataAccessor.PropertiesItemGet(id, CloudAdminAPI.BaseIds.NodeTypeIds.FolderCredentials);

            if (type == "PasswordSafe")
            {
                DataObjects.PasswordSafeSyncProperties props = (DataObjects.PasswordSafeSyncProperties)CloudAdminCommon.Helper.PropertiesHelper.GetPropertyObjectFromList(properties, typeof(DataObjects.PasswordSafeSyncProperties));
                if (props == null)
                {
                    return -71;
                }

                // A null owner means credentials that always prompt cause a -100 result. Reading
                // Result blocks until the async sync completes.
                var t = Helper.PasswordSafeSync.SyncPasswordSafe(null, (startFolderBaseItem).ItemId, props);
                if (t.Result)
                {
                    return 1;
                }
                else
                {
                    return -100;
                }
            }

            return -1;
        }

        /// <summary>
        /// Returns an empty string for other systems, "?" when no ancestor with settings is found,
        /// and otherwise the lookup's Result ("!" on success).
        /// </summary>
        public string GetCredentials(string externalSystem, CloudAdminAPI.Interfaces.IBaseItem baseItem, ref CloudAdminCommon.DataObjects.CredentialsProperties credProps, ref string errorMessage)
        {
            string result = string.Empty;
            if (externalSystem == "PasswordSafe")
            {
                result = "?";
                DataObjects.PasswordSafeSyncProperties kpProps = null;

                // Captured before the loop because baseItem is replaced by each parent in turn.
                string id = baseItem.ExternalId;

                // Starts at the parent, so the item's own properties are never checked. Example:
                // an item in folder B inside folder A with settings; the first pass reads B and
                // finds nothing, the second reads A and fetches. Reaching a root item stops the
                // walk and leaves "?".
                while (kpProps == null && baseItem != null)
                {
                    baseItem = CloudAdminCommon.Access.DataAccessor.BaseItemGet(baseItem.ParentItemId);
                    if (CloudAdminCommon.Access.ConnectionManager.RootItems.Contains(baseItem.ItemId))
                    {
                        break;
                    }

                    List<object> properties = CloudAdminCommon.Access.DataAccessor.PropertiesItemGet(baseItem.ItemId, CloudAdminAPI.BaseIds.NodeTypeIds.FolderCredentials);
                    // A null result continues the walk to the next parent.
                    kpProps = (DataObjects.PasswordSafeSyncProperties)CloudAdminCommon.Helper.PropertiesHelper.GetPropertyObjectFromList_OnlyExisting(properties, typeof(DataObjects.PasswordSafeSyncProperties));


                    if (kpProps != null)
                    {
                        // Runs the async lookup on a thread-pool thread and blocks until it
                        // finishes, because this interface method is synchronous.
                        var t = System.Threading.Tasks.Task.Run(async () => await Helper.PasswordSafeSync.GetCredentialsFromPasswordSafe(kpProps, id));
                        t.Wait();
                        DataObjects.CredReturn cret = t.Result;

                        // Replaced even on failure, then with the empty preset object.
                        credProps = cret.CredProps;
                        errorMessage = cret.ErrorMessage;
                        return cret.Result;
                    }
                }
            }

            return result;
        }
    }
}
