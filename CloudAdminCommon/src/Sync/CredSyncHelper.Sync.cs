/*
 * Carries the folder-and-connection merge over to credentials. SyncSubObjects seeds the counts and
 * the changedItems map, and SyncLevel pairs entries with stored credential children through
 * CommonSyncHelper.FindItem. It creates or updates them, recurses into credential folders, and
 * sends leftovers to CommonSyncHelper.HandleMissing unless an exclusion or ImportOnly spares them.
 * Each credential also gains or loses a stored reference to its source, which ResolveCredExternal
 * later reads so a plug-in can fill it in. SyncSubObjectsInTransaction wraps the whole merge so it
 * commits or rolls back as one.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using CloudAdminAPI.Access;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Interfaces;
using CommonHelper.Helper;

namespace CloudAdminCommon.Helper
{
    /// <summary>
    /// Merges credential folders and credentials read from a password source into the tree under
    /// a credential folder, by the rules of CommonSyncHelper. Passwords compare by clear text, so
    /// an unchanged credential is not written again. With ExcludePersonalFolder the personal
    /// folder, with ExcludePublicFolders the other folders, are kept when the source lacks them.
    /// </summary>
    public static partial class CredSyncHelper
    {
        /// <summary>Property of a credential kept as a reference: the sync source whose plug-in resolves it.</summary>
        public static readonly Guid PropertiesId_ExternalSource = new Guid("E4B2A7C3-58D1-4F06-9B3E-2A6C71D0F845");

        /// <summary>
        /// Fills in a credential that a sync kept as a reference (ResolveCredExternal) from the
        /// plug-in of its source; true when there was nothing to resolve or the plug-in did it.
        /// </summary>
        public static bool ResolveCredExternal(CredentialsParameter credentials, ref string errorMessage)
        {
            string xml = DataAccessor.PropertiesGet(credentials.BaseItem.ItemId, NodeTypeIds.Credential, PropertiesId_ExternalSource);
            // The reference is a serialized string; no stored value or an empty name means there
            // is nothing to resolve.
            string source = (string)SerializerFunctions.GetObjectFromXmlString(typeof(string), xml);
            if (string.IsNullOrEmpty(source))
                return true;
            // Plug-ins are asked in order. One that is not a resolver, or that answers with an
            // empty string, passes to the next; the first non-empty answer decides.
            foreach (IPlugIn plugIn in PlugInAccessor.PlugIns)
            {
                IPlugInResolveCredExternal resolver = plugIn as IPlugInResolveCredExternal;
                CredentialsProperties props = credentials.CredentialsProperties;
                string result = resolver == null ? string.Empty : resolver.GetCredentials(source, credentials.BaseItem, ref props, ref errorMessage);
                // Only "!" means success and copies the possibly changed properties back. Any
                // other non-empty answer, say "x", returns false and leaves the credential as it
                // was.
                if (result == "!")
                    credentials.CredentialsProperties = props;
                if (result != string.Empty)
                    return result == "!";
            }
            // Reached when no plug-in answered, so the reference stays unresolved.
            return false;
        }

        /// <summary>SyncSubObjects with the credential columns in one transaction: committed when the merge
        /// returns; when it throws, rolled back and reported under errorText, and false.</summary>
        public static bool SyncSubObjectsInTransaction(IWin32Window owner, IBaseItem startNode, List<CredSyncParameter> syncList, SyncOptions options, string source, string errorText)
        {
            try
            {
                // Starting inside the try means a failing start is also rolled back and reported.
                DataAccessor.StartTransaction();
                // SyncSubObjects creates the map and this wrapper discards it; callers learn only
                // success or failure.
                Dictionary<Guid, string> changedItems = null;
                // The full credential column set is always used, so every value the source gives
                // may be written.
                SyncSubObjects(owner, startNode, syncList, options, CredSyncColumns.GetSyncColumns(), ref changedItems, source);
                // Commits only after the merge and its summary returned without throwing.
                DataAccessor.EndTransaction(true);
                return true;
            }
            catch (Exception ex)
            {
                DataAccessor.EndTransaction(false);
                MessagesAccessor.Messages.AddMessage(owner, MessageTypes.Error, errorText, ex);
                return false;
            }
        }

        /// <summary>changedItems receives the external identifier of each credential created or changed.</summary>
        public static void SyncSubObjects(IWin32Window owner, IBaseItem startNode, List<CredSyncParameter> syncList, SyncOptions options, CredSyncColumns columns, ref Dictionary<Guid, string> changedItems, string source)
        {
            if (changedItems == null)
                changedItems = new Dictionary<Guid, string>();
            CommonSyncHelper.SyncCounts counts = new CommonSyncHelper.SyncCounts();
            // A null list leaves every stored child to the missing-item rules; null columns become
            // the full set.
            SyncLevel(startNode.ItemId, syncList ?? new List<CredSyncParameter>(), options, columns ?? CredSyncColumns.GetSyncColumns(), changedItems, counts, source);
            CommonSyncHelper.ReportResult(owner, startNode, options, counts);
        }

        private static void SyncLevel(Guid parentId, List<CredSyncParameter> source, SyncOptions options, CredSyncColumns columns, Dictionary<Guid, string> changedItems, CommonSyncHelper.SyncCounts counts, string sourceName)
        {
            List<IBaseItem> existing = DataAccessor.BaseItemGetChilds(parentId).FindAll(cp => cp.NodeTypeId == NodeTypeIds.Credential || cp.NodeTypeId == NodeTypeIds.FolderCredentials);
            List<IBaseItem> matched = new List<IBaseItem>();
            foreach (CredSyncParameter param in source)
            {
                IBaseItem item = CommonSyncHelper.FindItem(existing, matched, param.NodeTypeId, param.ExternalIdentifier, param.Name);
                // True only for a created or actually rewritten item, since only those reach
                // changedItems.
                bool written;
                if (item == null)
                {
                    item = CreateItem(parentId, param);
                    counts.Added++;
                    written = true;
                }
                else
                {
                    matched.Add(item);
                    // ImportOnly pairs the item without writing it.
                    written = !options.ImportOnly && UpdateItem(item, param, options, columns);
                    if (written)
                        counts.Changed++;
                }

                if (param.NodeTypeId == NodeTypeIds.FolderCredentials)
                    SyncLevel(item.ItemId, param.Childs ?? new List<CredSyncParameter>(), options, columns, changedItems, counts, sourceName);
                else
                {
                    // Only credentials are recorded, under their item id, with the source's
                    // external identifier (possibly null) as value.
                    if (written)
                        changedItems[item.ItemId] = param.ExternalIdentifier;
                    // Runs for every paired or created credential, even an unchanged one. With
                    // ResolveCredExternal the source name is stored; otherwise any stored
                    // reference is removed.
                    SetExternalSource(item.ItemId, options.ResolveCredExternal ? sourceName : null);
                }
            }

            // Under ImportOnly nothing stored is deleted or marked, unlike the connection merge.
            if (options.ImportOnly)
                return;
            foreach (IBaseItem item in existing)
            {
                // Only folders can be excluded; a credential the source lacks always goes through
                // the delete option.
                if (matched.Contains(item) || IsExcludedFolder(item, options))
                    continue;
                if (CommonSyncHelper.HandleMissing(item, options.DeleteOption))
                    counts.Removed++;
            }
        }

        private static void SetExternalSource(Guid itemId, string sourceName)
        {
            IPropertiesItemData stored = DataAccessor.PropertiesGetAll(itemId).Find(cp => cp.PropertiesId == PropertiesId_ExternalSource);
            // Writes only on a real change. A reference is removed when one exists and none is
            // wanted, saved when the stored name is absent or different, and otherwise left alone.
            if (sourceName == null && stored != null)
                DataAccessor.PropertiesRemove(stored);
            else if (sourceName != null && (stored == null || (string)SerializerFunctions.GetObjectFromXmlString(typeof(string), stored.XmlData) != sourceName))
                CommonSyncHelper.SaveProperties(itemId, PropertiesId_ExternalSource, sourceName);
        }

        private static bool IsExcludedFolder(IBaseItem item, SyncOptions options)
        {
            if (item.NodeTypeId != NodeTypeIds.FolderCredentials)
                return false;
            // Example: with PersonalFolderExternalIdentifier p1, a folder with external id p1
            // follows ExcludePersonalFolder and every other folder follows ExcludePublicFolders.
            // An empty identifier makes all folders public.
            bool personal = !string.IsNullOrEmpty(options.PersonalFolderExternalIdentifier) && item.ExternalId == options.PersonalFolderExternalIdentifier;
            return personal ? options.ExcludePersonalFolder : options.ExcludePublicFolders;
        }

        private static IBaseItem CreateItem(Guid parentId, CredSyncParameter param)
        {
            // Personal entries become private and owned by DataAccessor.UserId; others get
            // Guid.Empty as owner.
            BaseItem item = new BaseItem
            {
                ItemId = Guid.NewGuid(),
                ParentItemId = parentId,
                NodeTypeId = param.NodeTypeId,
                Text = param.Name,
                Description = param.Description,
                ExternalId = param.ExternalIdentifier,
                Private = param.Personal,
                UserId = param.Personal ? DataAccessor.UserId : Guid.Empty
            };
            DataAccessor.BaseItemSet(item);

            if (param.NodeTypeId == NodeTypeIds.Credential)
            {
                CredentialsProperties props = new CredentialsProperties();
                // New credentials take every value through the full column set; the returned
                // change flag is not needed here.
                ApplyCredentialValues(props, param, CredSyncColumns.GetSyncColumns());
                CommonSyncHelper.SaveProperties(item.ItemId, NodeRolePropertyIds.CredentialProperties, props);
            }
            return item;
        }

        private static bool UpdateItem(IBaseItem item, CredSyncParameter param, SyncOptions options, CredSyncColumns columns)
        {
            bool changed = false;
            if (columns.Name && param.Name != null && item.Text != param.Name)
            {
                item.Text = param.Name;
                changed = true;
            }
            if (columns.Description && (item.Description ?? string.Empty) != (param.Description ?? string.Empty))
            {
                item.Description = param.Description;
                changed = true;
            }
            if (!string.IsNullOrEmpty(param.ExternalIdentifier) && item.ExternalId != param.ExternalIdentifier && (options.SyncExternalId || string.IsNullOrEmpty(item.ExternalId)))
            {
                item.ExternalId = param.ExternalIdentifier;
                changed = true;
            }
            // A credential back in the source loses the deleted image, which is reset to
            // Guid.Empty rather than to a source image.
            if (item.ImageId == ImageIds.Deleted)
            {
                item.ImageId = Guid.Empty;
                changed = true;
            }
            if (changed)
                DataAccessor.BaseItemSet(item);

            // Folders return after their base fields; only credentials carry properties.
            if (item.NodeTypeId != NodeTypeIds.Credential)
                return changed;

            string xml = DataAccessor.PropertiesGet(item.ItemId, item.NodeTypeId, NodeRolePropertyIds.CredentialProperties);
            // Properties that deserialize to null start from empty ones, so any delivered value
            // then counts as a change.
            CredentialsProperties props = (CredentialsProperties)SerializerFunctions.GetObjectFromXmlString(typeof(CredentialsProperties), xml) ?? new CredentialsProperties();
            if (ApplyCredentialValues(props, param, columns))
            {
                CommonSyncHelper.SaveProperties(item.ItemId, NodeRolePropertyIds.CredentialProperties, props);
                changed = true;
            }
            return changed;
        }

        /// <summary>True when a value differed.</summary>
        private static bool ApplyCredentialValues(CredentialsProperties props, CredSyncParameter param, CredSyncColumns columns)
        {
            bool changed = false;
            // Username and domain treat null and empty as equal, so switching between them causes
            // no rewrite.
            if (columns.Username && (props.Username ?? string.Empty) != (param.Username ?? string.Empty))
            {
                props.Username = param.Username;
                changed = true;
            }
            if (columns.Domain && (props.Domain ?? string.Empty) != (param.Domain ?? string.Empty))
            {
                props.Domain = param.Domain;
                changed = true;
            }
            // Passwords compare by the clear text GetClearTextPassword returns for each side, so
            // two stored forms of the same password count as equal and nothing is rewritten.
            if (columns.Password && prileno.vSIT2.vSecureIT2.GetClearTextPassword(props.Password) != prileno.vSIT2.vSecureIT2.GetClearTextPassword(param.Password))
            {
                props.Password = param.Password;
                changed = true;
            }
            return changed;
        }
    }
}
