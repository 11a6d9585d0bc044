/*
 * Replays the changes journaled while offline against the current environment. ApplyOfflineChange
 * rebuilds a change's NewData as the type DataType picks for its destination, then hands it to the
 * same public writers the program uses (BaseItemSet, PropertiesSet, LogsAdd and others). Those
 * writers journal a change only while Offline is set, so a replay made online is not journaled
 * again. ClearOfflineChanges then empties the journal.
 */
using System;
using System.Collections.Generic;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminDataAccess;
using CommonHelper.Helper;

namespace CloudAdminCommon.Access
{
    /// <summary>Writing the changes made while offline to the environment again (the offline sync).</summary>
    public static partial class DataAccessor
    {
        /// <summary>
        /// Makes the recorded change in the current environment: items, their order, roles,
        /// properties, property usages and logs as the change left them. A copied item gets the
        /// properties of the item it was copied from. False when the change's data cannot be read.
        /// </summary>
        public static bool ApplyOfflineChange(OfflineChangeItem change)
        {
            object data = SerializerFunctions.GetObjectFromXmlString(DataType(change.ChangeDestination), change.NewData);
            // Unreadable or empty NewData yields null, and the change is reported as failed
            // without touching the store.
            if (data == null)
                return false;
            bool remove = change.ChangeAction == ChangeActionTypes.Remove;
            switch (change.ChangeDestination)
            {
                case ChangeDestinationTypes.BaseItem:
                    BaseItem item = (BaseItem)data;
                    if (remove)
                        return BaseItemRemove(item.ItemId);
                    bool result = BaseItemSet(item);
                    // For a Copy, ItemCopy records the source item as OldData. Every property
                    // value of that source, each keeping its PropertiesId and UserId, is written
                    // onto the new item's id. Only BaseItemSet's result is returned; the property
                    // copies do not change it.
                    BaseItem source = change.ChangeAction == ChangeActionTypes.Copy ? (BaseItem)SerializerFunctions.GetObjectFromXmlString(typeof(BaseItem), change.OldData) : null;
                    if (source != null)
                    {
                        foreach (IPropertiesItemData property in PropertiesGetAll(source.ItemId))
                            PropertiesSet(new PropertiesItemData { ItemId = item.ItemId, PropertiesId = property.PropertiesId, UserId = property.UserId, XmlData = property.XmlData });
                    }
                    return result;
                case ChangeDestinationTypes.BaseItemSequence:
                case ChangeDestinationTypes.BaseItemSort:
                    return BaseItemSequenceSet((BaseItem)data);
                case ChangeDestinationTypes.BaseItemRoles:
                    BaseItemRoleAssignments roles = (BaseItemRoleAssignments)data;
                    bool ok = true;
                    // Every role id is applied even after one fails. The &= keeps ok false once
                    // any add or remove has failed.
                    foreach (Guid roleId in roles.RoleIds)
                        ok &= remove ? BaseItemRolesRemove(roles.ItemId, roleId) : BaseItemRolesAdd(roles.ItemId, roleId);
                    return ok;
                case ChangeDestinationTypes.Properties:
                    return remove ? PropertiesRemove((PropertiesItemData)data) : PropertiesSet((PropertiesItemData)data);
                case ChangeDestinationTypes.PropertiesUsage:
                    return remove ? PropertiesUsageRemove((PropertiesItemUsage)data) : PropertiesUsageSet((PropertiesItemUsage)data);
                // Any other destination, in practice Logs, arrives here as a LogItem.
                // SetTimestampByCode makes LogsAdd keep the timestamp the entry was recorded with
                // instead of stamping it now.
                default:
                    LogItem log = (LogItem)data;
                    log.SetTimestampByCode = true;
                    return LogsAdd(log);
            }
        }

        /// <summary>Empties the journal of offline changes (and its file).</summary>
        public static void ClearOfflineChanges()
        {
            OfflineChanges.ClearOfflineChanges();
            // Saving right after clearing also empties the journal file, not just the list in
            // memory.
            OfflineChanges.SaveOfflineChanges();
        }

        private static Type DataType(ChangeDestinationTypes destination)
        {
            switch (destination)
            {
                case ChangeDestinationTypes.BaseItemRoles:
                    return typeof(BaseItemRoleAssignments);
                case ChangeDestinationTypes.Properties:
                    return typeof(PropertiesItemData);
                case ChangeDestinationTypes.PropertiesUsage:
                    return typeof(PropertiesItemUsage);
                case ChangeDestinationTypes.Logs:
                    return typeof(LogItem);
                // BaseItem, BaseItemSequence and BaseItemSort all fall here and deserialize as
                // BaseItem.
                default:
                    return typeof(BaseItem);
            }
        }
    }
}
