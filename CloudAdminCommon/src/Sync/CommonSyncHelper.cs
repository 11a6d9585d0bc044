/*
 * Reconciles a folder-and-connection tree delivered by a sync source with what is stored below a
 * start folder, one level at a time. SyncSubObjects seeds one SyncCounts and a specialParams map.
 * SyncLevel then walks the source list, pairs each entry with a stored child through FindItem,
 * creates or updates it, recurses into folders, and finally passes unpaired stored children to
 * HandleMissing. FindItem, HandleMissing, SaveProperties, ReportResult and SyncCounts also serve
 * the credential merge, so changes here affect both.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using CloudAdminAPI.Access;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CommonHelper.Helper;

namespace CloudAdminCommon.Helper
{
    /// <summary>
    /// Merges a tree of folders and connections read from a sync source into the tree under a
    /// start folder. A source entry matches an existing child of the same type by its external
    /// identifier, else (when the child has none) by name. Matched items are written only where a
    /// delivered column differs; new ones are created; children the source no longer has are
    /// deleted, marked with the deleted image or kept, as the delete option says. The caller
    /// holds the transaction.
    /// </summary>
    public static class CommonSyncHelper
    {
        /// <summary>
        /// Runs without a worker, so this walk cannot be cancelled.
        /// </summary>
        public static void SyncSubObjects(IWin32Window owner, IBaseItem startNode, List<SyncParameter> syncList, SyncOptions options, SyncColumns columns, ref Dictionary<Guid, string> specialParams)
        {
            SyncSubObjects(owner, startNode, syncList, options, columns, null, ref specialParams);
        }

        /// <summary>
        /// specialParams receives, for each synced connection, "console|host" when the source
        /// gave a console or host identifier, else its destination. A cancelled worker stops the
        /// walk; the caller rolls back.
        /// </summary>
        public static void SyncSubObjects(IWin32Window owner, IBaseItem startNode, List<SyncParameter> syncList, SyncOptions options, SyncColumns columns, BackgroundWorker bgw, ref Dictionary<Guid, string> specialParams)
        {
            // Because the map is passed by ref, the caller gets the new dictionary back.
            if (specialParams == null)
                specialParams = new Dictionary<Guid, string>();
            SyncCounts counts = new SyncCounts();
            // A null source list yields no additions, so every stored child is treated as missing.
            // A null column set has every flag false, so updates then touch no name, description
            // or connection value.
            SyncLevel(startNode.ItemId, syncList ?? new List<SyncParameter>(), options, columns ?? new SyncColumns(), bgw, specialParams, counts);
            // The summary is reported even when a cancelled worker cut the walk short.
            ReportResult(owner, startNode, options, counts);
        }

        /// <summary>Shows when the folder was last synced (stored in UTC), or that it never was.</summary>
        public static void SetLastSyncLabel(Label label, DateTime lastSync)
        {
            // DateTime.MinValue marks a folder never synced; other values are converted to local
            // time and shown in the culture's short date and time pattern.
            label.Text = lastSync == DateTime.MinValue ? "Not synchronized yet" : "Last synchronization: " + lastSync.ToLocalTime().ToString("g");
        }

        private static void SyncLevel(Guid parentId, List<SyncParameter> source, SyncOptions options, SyncColumns columns, BackgroundWorker bgw, Dictionary<Guid, string> specialParams, SyncCounts counts)
        {
            // Only connection and connection-folder children take part; children of other types
            // are neither matched nor handled as missing.
            List<IBaseItem> existing = DataAccessor.BaseItemGetChilds(parentId).FindAll(cp => cp.NodeTypeId == NodeTypeIds.Connection || cp.NodeTypeId == NodeTypeIds.FolderConnections);
            // Stored children already paired at this level, so two source entries cannot claim one
            // item and the leftovers can be found afterwards.
            List<IBaseItem> matched = new List<IBaseItem>();
            foreach (SyncParameter param in source)
            {
                // Returning here also skips this level's missing-item handling.
                if (bgw != null && bgw.CancellationPending)
                    return;

                // Example: stored A has external id x1 and stored B has none, with text Srv. An
                // entry with x2 and name Srv misses on id, then pairs with B. A second entry named
                // Srv finds B already matched and is created anew.
                IBaseItem item = FindItem(existing, matched, param.NodeTypeId, param.ExternalIdentifier, param.Name);
                if (item == null)
                {
                    item = CreateItem(parentId, param);
                    counts.Added++;
                }
                else
                {
                    matched.Add(item);
                    // ImportOnly still pairs the item, which keeps it off the missing list, but
                    // writes nothing to it.
                    if (!options.ImportOnly && UpdateItem(item, param, options, columns))
                        counts.Changed++;
                }

                // Recursion runs under the paired or new folder. A connection gets a specialParams
                // entry under its item id: console C1 with no host gives "C1|", and with neither
                // it gets the ComputerName, which may be null.
                if (param.NodeTypeId == NodeTypeIds.FolderConnections)
                    SyncLevel(item.ItemId, param.Childs ?? new List<SyncParameter>(), options, columns, bgw, specialParams, counts);
                else if (!string.IsNullOrEmpty(param.ConsoleIdentifier) || !string.IsNullOrEmpty(param.HostIdentifier))
                    specialParams[item.ItemId] = param.ConsoleIdentifier + "|" + param.HostIdentifier;
                else
                    specialParams[item.ItemId] = param.ComputerName;
            }

            // Runs after every source entry had its chance to pair, so only unclaimed stored
            // children reach HandleMissing.
            foreach (IBaseItem item in existing)
            {
                if (!matched.Contains(item) && HandleMissing(item, options.DeleteOption))
                    counts.Removed++;
            }
        }

        /// <summary>By external identifier; failing that, an unclaimed item without one and with the same name.</summary>
        internal static IBaseItem FindItem(List<IBaseItem> existing, List<IBaseItem> matched, Guid nodeTypeId, string externalId, string name)
        {
            IBaseItem item = null;
            if (!string.IsNullOrEmpty(externalId))
                item = existing.Find(cp => cp.NodeTypeId == nodeTypeId && cp.ExternalId == externalId && !matched.Contains(cp));
            // The name fallback only considers items without an external id, so an item tied to an
            // identifier is never re-paired by name.
            if (item == null)
                item = existing.Find(cp => cp.NodeTypeId == nodeTypeId && string.IsNullOrEmpty(cp.ExternalId) && cp.Text == name && !matched.Contains(cp));
            return item;
        }

        private static IBaseItem CreateItem(Guid parentId, SyncParameter param)
        {
            BaseItem item = new BaseItem
            {
                ItemId = Guid.NewGuid(),
                ParentItemId = parentId,
                NodeTypeId = param.NodeTypeId,
                Text = param.Name,
                Description = param.Description,
                ExternalId = param.ExternalIdentifier,
                ImageId = param.ImageId
            };
            DataAccessor.BaseItemSet(item);

            if (param.NodeTypeId == NodeTypeIds.Connection)
            {
                ConnectionProperties props = new ConnectionProperties();
                // Null columns take every value the source gave, and false keeps the destination
                // regardless of IgnoreDestination.
                ApplyConnectionValues(props, param, null, false);
                SaveProperties(item.ItemId, NodeRolePropertyIds.ConnectionProperties, props);
            }
            return item;
        }

        /// <summary>True when something was written.</summary>
        private static bool UpdateItem(IBaseItem item, SyncParameter param, SyncOptions options, SyncColumns columns)
        {
            bool isFolder = param.NodeTypeId == NodeTypeIds.FolderConnections;
            bool changed = false;
            if ((isFolder ? columns.FolderName : columns.ConnectionName) && param.Name != null && item.Text != param.Name)
            {
                item.Text = param.Name;
                changed = true;
            }
            // Null and empty descriptions count as equal, so switching between them writes
            // nothing.
            if ((isFolder ? columns.FolderDescription : columns.ConnectionDescription) && (item.Description ?? string.Empty) != (param.Description ?? string.Empty))
            {
                item.Description = param.Description;
                changed = true;
            }
            // The external id is filled in when missing and replaced only if SyncExternalId
            // allows; an empty source id never clears it.
            if (!string.IsNullOrEmpty(param.ExternalIdentifier) && item.ExternalId != param.ExternalIdentifier && (options.SyncExternalId || string.IsNullOrEmpty(item.ExternalId)))
            {
                item.ExternalId = param.ExternalIdentifier;
                changed = true;
            }
            // An item the source has again loses the deleted mark.
            if (item.ImageId == ImageIds.Deleted || (!isFolder && columns.ConnectionImageId && item.ImageId != param.ImageId))
            {
                item.ImageId = param.ImageId;
                changed = true;
            }
            if (changed)
                DataAccessor.BaseItemSet(item);

            if (isFolder)
                return changed;

            string xml = DataAccessor.PropertiesGet(item.ItemId, item.NodeTypeId, NodeRolePropertyIds.ConnectionProperties);
            // When the stored XML yields null, fresh properties are used, and their serialized
            // form then differs from the stored text and forces a save.
            ConnectionProperties props = (ConnectionProperties)SerializerFunctions.GetObjectFromXmlString(typeof(ConnectionProperties), xml) ?? new ConnectionProperties();
            ApplyConnectionValues(props, param, columns, options.IgnoreDestination);
            // Change is found by comparing the re-serialized XML with the stored text, so any
            // differing value causes exactly one save.
            if (SerializerFunctions.GetXmlStringForObject(typeof(ConnectionProperties), props) != xml)
            {
                SaveProperties(item.ItemId, NodeRolePropertyIds.ConnectionProperties, props);
                changed = true;
            }
            return changed;
        }

        /// <summary>Without columns (a new item) every value the source gave is taken.</summary>
        private static void ApplyConnectionValues(ConnectionProperties props, SyncParameter param, SyncColumns columns, bool ignoreDestination)
        {
            // Each value is taken only when its column is on (or columns is null) and the source
            // supplied it. A null string, a port of zero or less, or a protocol not defined in
            // ConnectionProtocols leaves the stored value.
            if ((columns == null || columns.ConnectionDestination) && !ignoreDestination && param.ComputerName != null)
                props.Destination = param.ComputerName;
            if ((columns == null || columns.ConnectionProtocol) && Enum.IsDefined(typeof(ConnectionProtocols), param.Protocol))
                props.Protocol = param.Protocol;
            if ((columns == null || columns.ConnectionUrl) && param.Url != null)
                props.Url = param.Url;
            if ((columns == null || columns.ConnectionIpAddress) && param.IPv4 != null)
                props.IpAddress = param.IPv4;
            if ((columns == null || columns.ConnectionMACAddress) && param.MACAddress != null)
                props.MACAddress = param.MACAddress;
            if ((columns == null || columns.ConnectionPort) && param.Port > 0)
                props.Port = param.Port;
            if ((columns == null || columns.ConnectionCustom1) && param.Custom1 != null)
                props.Custom1 = param.Custom1;
            if ((columns == null || columns.ConnectionCustom2) && param.Custom2 != null)
                props.Custom2 = param.Custom2;
            if ((columns == null || columns.ConnectionCustom3) && param.Custom3 != null)
                props.Custom3 = param.Custom3;
        }

        /// <summary>
        /// Serializes with the runtime type of props, so connection, credential and plain string
        /// properties share this helper.
        /// </summary>
        internal static void SaveProperties(Guid itemId, Guid propertiesId, object props)
        {
            DataAccessor.PropertiesSet(new PropertiesItemData
            {
                ItemId = itemId,
                PropertiesId = propertiesId,
                XmlData = SerializerFunctions.GetXmlStringForObject(props.GetType(), props)
            });
        }

        /// <summary>Applies the delete option to an item the source no longer has; true when it was changed.</summary>
        internal static bool HandleMissing(IBaseItem item, SyncOptions.SyncDeleteOptions deleteOption)
        {
            // Delete removes the item with its whole subtree and always counts.
            if (deleteOption == SyncOptions.SyncDeleteOptions.Delete)
            {
                RemoveWithChilds(item.ItemId);
                return true;
            }
            // An item already showing the deleted image is not written or counted again. Any other
            // option keeps the item untouched.
            if (deleteOption == SyncOptions.SyncDeleteOptions.ShowDeleteIcon && item.ImageId != ImageIds.Deleted)
            {
                item.ImageId = ImageIds.Deleted;
                DataAccessor.BaseItemSet(item);
                return true;
            }
            return false;
        }

        private static void RemoveWithChilds(Guid itemId)
        {
            // Depth first: children of every type are removed before their parent.
            foreach (IBaseItem child in DataAccessor.BaseItemGetChilds(itemId))
                RemoveWithChilds(child.ItemId);
            DataAccessor.BaseItemRemove(itemId);
        }

        internal static void ReportResult(IWin32Window owner, IBaseItem startNode, SyncOptions options, SyncCounts counts)
        {
            // Example: 3 created, 1 updated and 2 removed under ShowDeleteIcon give "Sync of
            // 'Servers': 3 new, 1 changed, 2 marked as deleted.".
            string text = string.Format("{0} '{1}': {2} new, {3} changed, {4} {5}.", options.MessageImport ? "Import into" : "Sync of",
                startNode.Text, counts.Added, counts.Changed, counts.Removed,
                options.DeleteOption == SyncOptions.SyncDeleteOptions.ShowDeleteIcon ? "marked as deleted" : "deleted");
            if (MessagesAccessor.Messages != null)
                MessagesAccessor.Messages.AddMessage(owner, MessageTypes.Info, string.Empty, text, false);
        }

        /// <summary>
        /// One instance is shared by every level of a run, so the totals cover the whole tree.
        /// </summary>
        internal class SyncCounts
        {
            public int Added;
            public int Changed;
            public int Removed;
        }
    }
}
