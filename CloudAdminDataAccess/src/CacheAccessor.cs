/*
 * Holds an in-memory copy of items, their property data and usage rows, role assignments, security
 * groups with their members, group-to-item assignments, console users and logs, all in plain lists
 * searched linearly by Guid keys. Many reads and writes first check IsActive: while it is false,
 * those reads return null and those writes do nothing, but the group, assignment, whole-list and
 * several usage methods skip that check. Single-entry writers mostly upsert by finding an entry by
 * its key, removing it and adding the new one at the end, while the bulk setters append without
 * checking for duplicates. ItemCopy combines the item, property, usage and role lookups to
 * duplicate one item under new ids. ClearCache empties everything and resets the loaded flags, and
 * ExportDataFromCacheInXml gathers every list into one XmlDataStruct.
 */
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Desktop;
using CloudAdminAPI.Interfaces;
using CloudAdminAPI.Security;
using System;
using System.Collections.Generic;
using System.Linq;

namespace CloudAdminDataAccess
{
    /// <summary>
    /// One instance holds every cached list. The lists are changed in place, so a list reference
    /// handed out by a GetAll method sees later changes.
    /// </summary>
    public class CacheAccessor
    {
        #region member variables

        /// <summary>
        /// The upsert methods treat ItemId as the key, but SetBaseItems and ItemCopy append without
        /// that check. Duplicates are therefore possible, and Find then returns the earliest.
        /// </summary>
        private List<IBaseItem> m_Items = new List<IBaseItem>();
        private List<IPropertiesItemData> m_Properties = new List<IPropertiesItemData>();
        private List<IPropertiesItemUsage> m_PropertiesUsage = new List<IPropertiesItemUsage>();
        private List<IBaseItemRoleAssignments> m_BaseItemRoles = new List<IBaseItemRoleAssignments>();
        private List<SecurityGroup> m_SecurityGroups = new List<SecurityGroup>();
        private List<SecurityGroupAssignments> m_SecurityGroupAssignments = new List<SecurityGroupAssignments>();
        /// <summary>
        /// Unlike the other lists, this one can become null through ConsoleUserSetList(null).
        /// ClearCache recreates it, while ConsoleUserGetAll returns it as it is.
        /// </summary>
        private List<ConsoleUser> m_ConsoleUsers = new List<ConsoleUser>();
        private List<LogItem> m_Logs = new List<LogItem>();

        /// <summary>
        /// Starts false, so every IsActive-gated read returns null and every gated write is ignored
        /// until a caller sets IsActive to true. ClearCache does not change it.
        /// </summary>
        private bool m_IsActive = false;
        /// <summary>
        /// Nothing in this class reads these flags. Callers set them through the properties below,
        /// and only ClearCache resets them to false.
        /// </summary>
        private bool m_ItemsLoaded = false;
        private bool m_BaseItemRolesLoaded = false;
        private bool m_PropertiesLoaded = false;
        private bool m_PropertiesUsageLoaded = false;
        private bool m_SecurityGroupsLoaded = false;
        private bool m_SecurityAssignmentsLoaded = false;
        private bool m_ConsoleUsersLoaded = false;

        /// <summary>
        /// Item id that BaseItemGetChilds leaves out of the top-level listing.
        /// </summary>
        static public Guid ID_DEFAULT_CONNECTION = new Guid("00000000-0000-0000-0000-000000000001");

        #endregion member variables

        #region public

        public bool IsActive { get => m_IsActive; set => m_IsActive = value; }
        public bool ItemsLoaded { get => m_ItemsLoaded; set => m_ItemsLoaded = value; }
        public bool BaseItemRolesLoaded { get => m_BaseItemRolesLoaded; set => m_BaseItemRolesLoaded = value; }
        public bool PropertiesLoaded { get => m_PropertiesLoaded; set => m_PropertiesLoaded = value; }
        public bool PropertiesUsageLoaded { get => m_PropertiesUsageLoaded; set => m_PropertiesUsageLoaded = value; }
        public bool SecurityGroupsLoaded { get => m_SecurityGroupsLoaded; set => m_SecurityGroupsLoaded = value; }
        public bool SecurityAssignmentsLoaded { get => m_SecurityAssignmentsLoaded; set => m_SecurityAssignmentsLoaded = value; }
        public bool ConsoleUsersLoaded { get => m_ConsoleUsersLoaded; set => m_ConsoleUsersLoaded = value; }

        /// <summary>
        /// Empties each list in place rather than replacing it, so lists returned earlier by the
        /// GetAll methods become empty too.
        /// </summary>
        public void ClearCache()
        {
            m_ItemsLoaded = false;
            m_BaseItemRolesLoaded = false;
            m_PropertiesLoaded = false;
            m_PropertiesUsageLoaded = false;
            m_SecurityGroupsLoaded = false;
            m_SecurityAssignmentsLoaded = false;
            m_ConsoleUsersLoaded = false;

            if (m_Items != null)
            {
                m_Items.Clear();
            }
            if (m_BaseItemRoles != null)
            {
                m_BaseItemRoles.Clear();
            }
            if (m_Properties != null)
            {
                m_Properties.Clear();
            }
            if (m_PropertiesUsage != null)
            {
                m_PropertiesUsage.Clear();
            }
            if (m_SecurityGroups != null)
            {
                m_SecurityGroups.Clear();
            }
            if (m_SecurityGroupAssignments != null)
            {
                m_SecurityGroupAssignments.Clear();
            }
            // ConsoleUserSetList can leave this list null, so it is rebuilt here. m_SecurityGroups
            // gets no such rebuild and stays null if it was set to null.
            if (m_ConsoleUsers == null)
            {
                m_ConsoleUsers = new List<ConsoleUser>();
            }
            m_ConsoleUsers.Clear();
            if (m_Logs != null)
            {
                m_Logs.Clear();
            }
        }
        /// <summary>
        /// Copies one item under copyItemId with parent parentCopyItemId, then clones the source's
        /// property data rows, usage rows and role assignment and points each at the new id. Only
        /// this item is copied; its children are not visited. item must be a BaseItem, or the cast
        /// throws InvalidCastException.
        /// </summary>
        public void ItemCopy(IBaseItem item, Guid copyItemId, Guid parentCopyItemId)
        {
            // The source id is captured first so that the lookups below still find the source's
            // rows rather than the copy's.
            Guid copyId = item.ItemId;
            BaseItem copyItem = (BaseItem)((BaseItem)item).Clone();
            copyItem.ItemId = copyItemId;
            copyItem.ParentItemId = parentCopyItemId;
            m_Items.Add(copyItem);

            // GetPropertiesList and BaseItemRolesGet return null while inactive, but
            // PropertiesUsageGet has no such check. An inactive cache therefore copies the item
            // and its usage rows but no property data or roles.
            List<IPropertiesItemData> copyPropertiesData = GetPropertiesList(copyId);
            if (copyPropertiesData != null)
            {
                foreach (IPropertiesItemData propsItemData in copyPropertiesData)
                {
                    // The clone keeps the source's UserId and PropertiesId and changes only
                    // ItemId. The copied rows thus carry the same PropertiesSet key apart from the
                    // item.
                    PropertiesItemData pid = (PropertiesItemData)((PropertiesItemData)propsItemData).Clone();
                    pid.ItemId = copyItemId;
                    m_Properties.Add(pid);
                }
            }
            List<IPropertiesItemUsage> copyPropertiesUsage = PropertiesUsageGet(copyId);
            if (copyPropertiesUsage != null)
            {
                foreach (IPropertiesItemUsage propsItemUsage in copyPropertiesUsage)
                {
                    PropertiesItemUsage pid = (PropertiesItemUsage)((PropertiesItemUsage)propsItemUsage).Clone();
                    pid.ItemId = copyItemId;
                    m_PropertiesUsage.Add(pid);
                }
            }
            IBaseItemRoleAssignments baseItemRole = BaseItemRolesGet(copyId);
            if (baseItemRole != null)
            {
                BaseItemRoleAssignments bira = (BaseItemRoleAssignments)((BaseItemRoleAssignments)baseItemRole).Clone();
                bira.ItemId = copyItemId;
                m_BaseItemRoles.Add(bira);
            }
        }

        /// <summary>
        /// Compares ExternalId exactly with Guid.ToString(), which gives the lowercase hyphenated
        /// form. A differently cased or braced string never matches. There is no IsActive check.
        /// </summary>
        public List<IBaseItem> SearchFavoritesItem(Guid itemId)
        {
            return m_Items.FindAll(cp => cp.ExternalId == itemId.ToString());
        }

        #region BaseItemRoles

        public IBaseItemRoleAssignments BaseItemRolesGet(Guid itemId)
        {
            if (m_IsActive == false)
            {
                return null;
            }
            // Returns the first entry for the item. BaseItemRolesSet removes any existing entry
            // before adding, so normally there is only one.
            return m_BaseItemRoles.Find(cp => cp.ItemId == itemId);
        }

        public List<IBaseItemRoleAssignments> BaseItemRolesGetByList(List<Guid> ids)
        {
            if (m_IsActive == false)
            {
                return null;
            }
            // ids.Contains is a linear scan, so the cost grows as cached entries times ids. A null
            // ids throws as soon as there is any cached entry to test.
            return m_BaseItemRoles.FindAll(cp => ids.Contains(cp.ItemId));
        }

        /// <summary>
        /// Replaces whole assignment entries by ItemId, one after another. If the list holds two
        /// entries for the same item, the second removes the first, so the last one wins. A null
        /// list changes nothing.
        /// </summary>
        public void BaseItemRolesSet(List<IBaseItemRoleAssignments> list)
        {
            if (m_IsActive == false)
            {
                return;
            }
            if (list == null)
            {
                list = new List<IBaseItemRoleAssignments>();
            }
            foreach (IBaseItemRoleAssignments item in list)
            {
                IBaseItemRoleAssignments bi = m_BaseItemRoles.Find(cp => cp.ItemId == item.ItemId);
                if (bi != null)
                {
                    m_BaseItemRoles.Remove(bi);
                }
                m_BaseItemRoles.Add(item);
            }
        }
        /// <summary>
        /// Removes one role from the item's set. The entry stays even when its RoleIds becomes
        /// empty, and List.Remove drops only the first occurrence.
        /// </summary>
        public void BaseItemRolesRemove(Guid itemId, Guid nodeRoleId)
        {
            if (m_IsActive == false)
            {
                return;
            }
            IBaseItemRoleAssignments baseItemRole = m_BaseItemRoles.Find(cp => cp.ItemId == itemId);
            if (baseItemRole != null)
            {
                if (baseItemRole.RoleIds.Contains(nodeRoleId))
                {
                    baseItemRole.RoleIds.Remove(nodeRoleId);
                }
            }
        }
        public void BaseItemRolesRemove(Guid itemId)
        {
            if (m_IsActive == false)
            {
                return;
            }
            // Drops every assignment entry for the item, whereas the overload above removes a
            // single role id.
            m_BaseItemRoles.RemoveAll(cp => cp.ItemId == itemId);
        }
        /// <summary>
        /// Adds a role to an item, creating the assignment if none exists. Removing before adding
        /// keeps the role id at most once and moves it to the end: RoleIds [A, B] plus A gives [B,
        /// A].
        /// </summary>
        public void BaseItemRolesSet(Guid itemId, Guid nodeRoleId)
        {
            if (m_IsActive == false)
            {
                return;
            }
            IBaseItemRoleAssignments baseItemRole = m_BaseItemRoles.Find(cp => cp.ItemId == itemId);
            if (baseItemRole != null)
            {
                if (baseItemRole.RoleIds.Contains(nodeRoleId))
                {
                    baseItemRole.RoleIds.Remove(nodeRoleId);
                }
                baseItemRole.RoleIds.Add(nodeRoleId);
            }
            else
            {
                BaseItemRoleAssignments bira = new BaseItemRoleAssignments();
                bira.ItemId = itemId;
                bira.RoleIds = new List<Guid>();
                bira.RoleIds.Add(nodeRoleId);
                m_BaseItemRoles.Add(bira);
            }
        }
        #endregion BaseItemRoles

        #region BaseItems

        public IBaseItem BaseItemGet(Guid itemId)
        {
            if (m_IsActive == false)
            {
                return null;
            }
            return m_Items.Find(cp => cp.ItemId == itemId);
        }
        public List<IBaseItem> BaseItemGetAll()
        {
            return m_Items;
        }
        /// <summary>
        /// Items whose UserId is Guid.Empty are shared and returned for any user. Other items are
        /// returned only when their UserId equals userId.
        /// </summary>
        public List<IBaseItem> BaseItemGetChilds(Guid parentItemId, Guid userId, int treeNum = 0)
        {
            if (m_IsActive == false)
            {
                return null;
            }
            // Without this we end up in an endless loop, since Default ItemId is equal to its ParentItemId...
            if (parentItemId.Equals(Guid.Empty))
            {
                // At the top level, the default-connection entry is filtered out by its id even
                // when its ParentItemId is Guid.Empty.
                return m_Items.FindAll(cp => cp.ParentItemId.Equals(parentItemId) && 
                    !cp.ItemId.Equals(ID_DEFAULT_CONNECTION) && 
                    (cp.UserId.Equals(Guid.Empty) || cp.UserId.Equals(userId)));
            }
            else
            {
                // Below the top level no id is excluded, so an item whose ParentItemId equals its
                // own ItemId is returned as its own child.
                return m_Items.FindAll(cp => cp.ParentItemId.Equals(parentItemId) && 
                    (cp.UserId.Equals(Guid.Empty) || cp.UserId.Equals(userId)));
            }
        }
        public List<IBaseItem> BaseItemGetByList(List<Guid> ids)
        {
            if (m_IsActive == false)
            {
                return null;
            }
            return m_Items.FindAll(cp => ids.Contains(cp.ItemId));
        }

        public List<IBaseItem> GetItemsFromType(Guid nodeTypeId, Guid userId)
        {
            if (m_IsActive == false)
            {
                return null;
            }
            // Uses the same sharing rule as BaseItemGetChilds: items owned by Guid.Empty are
            // visible to every user.
            return m_Items.FindAll(cp => cp.NodeTypeId == nodeTypeId && (cp.UserId == Guid.Empty || cp.UserId == userId));
        }
        /// <summary>
        /// Unlike SetBaseItems, this works while inactive, and it leaves ItemsLoaded unchanged.
        /// </summary>
        public void ClearBaseItems()
        {
            if (m_Items != null)
            {
                m_Items.Clear();
            }
        }
        /// <summary>
        /// Appends without checking ids, so loading the same list twice stores each item twice.
        /// BaseItemGet then finds the earlier copy, and BaseItemRemove removes only one of them.
        /// </summary>
        public void SetBaseItems(List<IBaseItem> list)
        {
            if (list == null || m_IsActive == false)
            {
                return;
            }
            m_Items.AddRange(list);
        }
        public void BaseItemRemove(Guid itemId)
        {
            if (m_IsActive == false)
            {
                return;
            }
            IBaseItem item = m_Items.Find(cp => cp.ItemId == itemId);
            if (item != null)
            {
                m_Items.Remove(item);
            }
        }
        /// <summary>
        /// Upserts by ItemId. The caller's object itself is stored, not a copy, so later changes to
        /// it show in the cache.
        /// </summary>
        public void BaseItemSet(IBaseItem item)
        {
            if (item == null || m_IsActive == false)
            {
                return;
            }
            IBaseItem foundItem = m_Items.Find(cp => cp.ItemId == item.ItemId);
            if (foundItem != null)
            {
                m_Items.Remove(foundItem);
            }
            m_Items.Add(item);
        }

        #endregion BaseItems

        #region Properties

        public List<IPropertiesItemUsage> GetPropertiesUsageList(List<Guid> ids)
        {
            if (m_IsActive == false)
            {
                return null;
            }
            return m_PropertiesUsage.FindAll(cp => ids.Contains(cp.ItemId));
        }

        public List<IPropertiesItemData> GetPropertiesList(List<Guid> ids)
        {
            if (m_IsActive == false)
            {
                return null;
            }
            return m_Properties.FindAll(cp => ids.Contains(cp.ItemId));
        }
        public List<IPropertiesItemData> PropertiesGetAll()
        {
            return m_Properties;
        }
        /// <summary>
        /// No IsActive check. Returns every user's rows for one property type, across all items.
        /// </summary>
        public List<IPropertiesItemData> PropertiesGetAllByType(Guid propertiesId)
        {
            return m_Properties.FindAll(cp => cp.PropertiesId == propertiesId);
        }
        public List<IPropertiesItemUsage> PropertiesUsageGetAll()
        {
            return m_PropertiesUsage;
        }
        public List<IPropertiesItemData> GetPropertiesList(Guid itemId)
        {
            if (m_IsActive == false)
            {
                return null;
            }
            return m_Properties.FindAll(cp => cp.ItemId == itemId);
        }
        /// <summary>
        /// Appends without looking for existing rows with the same (ItemId, PropertiesId, UserId),
        /// unlike PropertiesSet.
        /// </summary>
        public void SetProperties(List<IPropertiesItemData> properties)
        {
            if (m_IsActive == false)
            {
                return;
            }
            if (properties == null)
            {
                return;
            }
            m_Properties.AddRange(properties);
        }
        /// <summary>
        /// The key is (ItemId, PropertiesId, UserId). Matching rows are removed, and a new
        /// PropertiesItemData holding the four fields is added, so the caller's object is not the
        /// one kept. props must not be null.
        /// </summary>
        public void PropertiesSet(IPropertiesItemData props)
        {
            if (m_IsActive == false)
            {
                return;
            }
            PropertiesRemove(props);
            PropertiesItemData newProps = new PropertiesItemData();
            newProps.ItemId = props.ItemId;
            newProps.UserId = props.UserId;
            newProps.PropertiesId = props.PropertiesId;
            newProps.XmlData = props.XmlData;
            m_Properties.Add(newProps);
        }
        public void PropertiesRemove(IPropertiesItemData props)
        {
            if (m_IsActive == false)
            {
                return;
            }
            // Enumerates the separate list that FindAll returns, so removing from m_Properties
            // inside the loop does not throw. Enumerating m_Properties itself would raise
            // InvalidOperationException.
            foreach (IPropertiesItemData p in m_Properties.FindAll(cp => cp.ItemId == props.ItemId && cp.PropertiesId == props.PropertiesId && cp.UserId == props.UserId))
            {
                m_Properties.Remove(p);
            }
        }
        public void PropertiesRemove(Guid itemId)
        {
            if (m_IsActive == false)
            {
                return;
            }
            foreach (IPropertiesItemData p in m_Properties.FindAll(cp => cp.ItemId == itemId))
            {
                m_Properties.Remove(p);
            }
        }

        #endregion Properties
        #region PropertiesUsage

        public List<IPropertiesItemUsage> GetPropertiesUsageList(Guid itemId)
        {
            if (m_IsActive == false)
            {
                return null;
            }
            return m_PropertiesUsage.FindAll(cp => cp.ItemId == itemId);
        }
        /// <summary>
        /// Gives the same rows as GetPropertiesUsageList(Guid) but without the IsActive check, so
        /// it never returns null. ItemCopy uses this form.
        /// </summary>
        public List<IPropertiesItemUsage> PropertiesUsageGet(Guid itemId)
        {
            return m_PropertiesUsage.FindAll(cp => cp.ItemId == itemId);
        }
        public IPropertiesItemUsage PropertiesUsageGet(Guid itemId, Guid propertiesId)
        {
            return m_PropertiesUsage.Find(cp => cp.ItemId == itemId && cp.PropertiesId == propertiesId);
        }
        /// <summary>
        /// Appends without de-duplication and works even while inactive.
        /// </summary>
        public void PropertiesUsageSetList(List<IPropertiesItemUsage> usages)
        {
            if (usages == null)
            {
                return;
            }
            m_PropertiesUsage.AddRange(usages);
        }
        /// <summary>
        /// The key here is (ItemId, PropertiesId) without UserId. The caller's object itself is
        /// stored.
        /// </summary>
        public void PropertiesUsageSet(IPropertiesItemUsage props)
        {
            if (m_IsActive == false)
            {
                return;
            }
            PropertiesUsageRemove(props);
            m_PropertiesUsage.Add(props);
        }
        public void PropertiesUsageRemove(IPropertiesItemUsage props)
        {
            if (m_IsActive == false)
            {
                return;
            }
            // Removes only the first match, so a duplicate added by PropertiesUsageSetList
            // survives one call.
            IPropertiesItemUsage p = m_PropertiesUsage.Find(cp => cp.ItemId == props.ItemId && cp.PropertiesId == props.PropertiesId);
            if (p != null)
            {
                m_PropertiesUsage.Remove(p);
            }

        }
        public void PropertiesUsageRemove(Guid itemId)
        {
            if (m_IsActive == false)
            {
                return;
            }
            foreach (IPropertiesItemUsage p in m_PropertiesUsage.FindAll(cp => cp.ItemId == itemId))
            {
                m_PropertiesUsage.Remove(p);
            }
        }

        #endregion PropertiesUsage

        #region ConsoleUsers

        /// <summary>
        /// Returns the live list, which may be null after ConsoleUserSetList(null). Changes the
        /// caller makes to it change the cache.
        /// </summary>
        public List<ConsoleUser> ConsoleUserGetAll()
        {
            if (m_IsActive == false)
            {
                return null;
            }
            return m_ConsoleUsers;
        }
        public void ConsoleUserDelete(Guid userId)
        {
            if (m_IsActive == false)
            {
                return;
            }
            ConsoleUser c = m_ConsoleUsers.Find(cp => cp.Id == userId);
            if (c != null)
            {
                m_ConsoleUsers.Remove(c);
            }
        }
        /// <summary>
        /// Empties the old list before swapping in the new one, unless the same list is passed
        /// back. Any other list handed out earlier by ConsoleUserGetAll therefore becomes empty,
        /// and a null argument leaves the cache holding null.
        /// </summary>
        public void ConsoleUserSetList(List<ConsoleUser> users)
        {
            if (m_ConsoleUsers != null && !ReferenceEquals(m_ConsoleUsers, users))
            {
                m_ConsoleUsers.Clear();
            }
            m_ConsoleUsers = users;
        }

        #endregion ConsoleUsers

        #region Groups

        public List<SecurityGroup> SecurityGroupGetAll()
        {
            if (m_IsActive == false)
            {
                return null;
            }
            return m_SecurityGroups;
        }

        public SecurityGroup SecurityGroupGet(Guid groupId)
        {
            if (m_IsActive == false)
            {
                return null;
            }
            return m_SecurityGroups.Find(cp => cp.GroupId == groupId);
        }
        /// <summary>
        /// Uses the same swap rule as ConsoleUserSetList: the previous list is emptied unless it is
        /// the one passed in.
        /// </summary>
        public void SecurityGroupSetList(List<SecurityGroup> groups)
        {
            if (m_SecurityGroups != null && !ReferenceEquals(m_SecurityGroups, groups))
            {
                m_SecurityGroups.Clear();
            }
            m_SecurityGroups = groups;
        }
        /// <summary>
        /// Removing a group also removes every assignment that names it, so no assignment for the
        /// removed group remains.
        /// </summary>
        public void SecurityGroupRemove(Guid groupId)
        {
            SecurityGroup sg = m_SecurityGroups.Find(cp => cp.GroupId == groupId);
            if (sg != null)
            {
                m_SecurityGroups.Remove(sg);
            }
            List<SecurityGroupAssignments> sas = m_SecurityGroupAssignments.FindAll(cp => cp.GroupId == groupId);
            if (sas != null)
            {
                foreach (SecurityGroupAssignments sa in sas)
                {
                    m_SecurityGroupAssignments.Remove(sa);
                }
            }
        }
        /// <summary>
        /// Upserts by GroupId without an IsActive check. The new object brings its own GroupUsers,
        /// and the old entry's members go with the old entry.
        /// </summary>
        public void SecurityGroupSet(SecurityGroup group)
        {
            SecurityGroup sg = m_SecurityGroups.Find(cp => cp.GroupId == group.GroupId);
            if (sg != null)
            {
                m_SecurityGroups.Remove(sg);
            }
            m_SecurityGroups.Add(group);
        }

        /// <summary>
        /// Does nothing if the group is not cached. Otherwise it creates GroupUsers on first use
        /// and replaces any member with the same Id.
        /// </summary>
        public void SecurityGroupUsersSet(SecurityGroupUsers groupUsers)
        {
            SecurityGroup sg = m_SecurityGroups.Find(cp => cp.GroupId == groupUsers.GroupId);
            if (sg != null)
            {
                if (sg.GroupUsers == null)
                {
                    sg.GroupUsers = new List<SecurityGroupUsers>();
                }
                SecurityGroupUsers sa = sg.GroupUsers.Find(cp2 => cp2.Id == groupUsers.Id);
                if (sa != null)
                {
                    sg.GroupUsers.Remove(sa);
                }
                sg.GroupUsers.Add(groupUsers);
            }
        }

        public void SecurityGroupUsersRemove(SecurityGroupUsers groupUsers)
        {
            SecurityGroup sg = m_SecurityGroups.Find(cp => cp.GroupId == groupUsers.GroupId);
            if (sg == null || sg.GroupUsers == null)
            {
                return;
            }
            SecurityGroupUsers sa = sg.GroupUsers.Find(cp2 => cp2.Id == groupUsers.Id);
            if (sa != null)
            {
                sg.GroupUsers.Remove(sa);
            }
        }
        #endregion Groups

        #region Assignments

        /// <summary>
        /// When an entry exists, returns its stored SecurityIdents list itself, so changing that
        /// list changes the cache. Otherwise it returns a new empty list.
        /// </summary>
        public List<string> SecurityAssignmentsGroupItemGet(Guid groupId, Guid itemId)
        {
            SecurityGroupAssignments ass = m_SecurityGroupAssignments.Find(cp => cp.ItemId == itemId && cp.GroupId == groupId);
            if (ass != null)
            {
                return ass.SecurityIdents;
            }
            return new List<string>();
        }

        public List<SecurityGroupAssignments> SecurityAssignmentsItemGet(Guid itemId)
        {
            return m_SecurityGroupAssignments.FindAll(cp => cp.ItemId == itemId);
        }
        public void SecurityAssignmentsGroupItemSetList(SecurityGroupAssignments assignments)
        {
            SecurityGroupAssignments ass = m_SecurityGroupAssignments.Find(cp => cp.ItemId == assignments.ItemId && cp.GroupId == assignments.GroupId);

            if (ass != null)
            {
                m_SecurityGroupAssignments.Remove(ass);
            }
            if (assignments.SecurityIdents != null && assignments.SecurityIdents.Count > 0)
            {
                m_SecurityGroupAssignments.Add(assignments);
            }
        }
        /// <summary>
        /// Appends without checking keys. A null list makes AddRange throw ArgumentNullException.
        /// </summary>
        public void SecurityAssignmentsAddList(List<SecurityGroupAssignments> assignments)
        {
            m_SecurityGroupAssignments.AddRange(assignments);
        }
        /// <summary>
        /// Drops every group's assignment for the item. The group entries themselves are kept.
        /// </summary>
        public void SecurityAssignmentsGroupItemRemoveAll(Guid itemId)
        {
            List<SecurityGroupAssignments> assignments = m_SecurityGroupAssignments.FindAll(cp => cp.ItemId == itemId);
            if (assignments != null)
            {
                foreach (SecurityGroupAssignments ass in assignments)
                {
                    m_SecurityGroupAssignments.Remove(ass);
                }
            }
        }


        public void SecurityAssignmentsGroupItemRemove(Guid groupId, Guid itemId)
        {
            SecurityGroupAssignments group = m_SecurityGroupAssignments.Find(cp => cp.ItemId == itemId && cp.GroupId == groupId);
            if (group != null)
            {
                m_SecurityGroupAssignments.Remove(group);
            }
        }
        #endregion Assignments

        #region Import Export

        /// <summary>
        /// Fills a new XmlDataStruct from every list, with no IsActive check. Items, properties,
        /// usage rows and roles pass through ExportHelper conversions, while logs, groups,
        /// assignments and console users are added as the same objects. Null group or console user
        /// lists are skipped.
        /// </summary>
        public XmlDataStruct ExportDataFromCacheInXml()
        {
            XmlDataStruct ds = new XmlDataStruct();

            ds.Logs.AddRange(m_Logs);
            ds.BaseItems.AddRange(ExportHelper.ConvertIBaseItemList(m_Items));
            ds.Properties.AddRange(ExportHelper.ConvertIPropertiesItemDataList(m_Properties));
            ds.PropertiesUsage.AddRange(ExportHelper.ConvertIPropertiesItemUsageList(m_PropertiesUsage));
            ds.Roles.AddRange(ExportHelper.ConvertIBaseItemRoleAssignmentsList(m_BaseItemRoles));
            if (m_SecurityGroups != null)
            {
                ds.SecurityGroups.AddRange(m_SecurityGroups);
            }
            ds.SecurityGroupAssignments.AddRange(m_SecurityGroupAssignments);
            if (m_ConsoleUsers != null)
            {
                ds.ConsoleUsers.AddRange(m_ConsoleUsers);
            }
            try
            {
                // Any exception from the desktop interface is caught, so the export is still
                // returned, just without AssignedGroups set by this method.
                ds.AssignedGroups = CloudAdminAPI.Access.DesktopAccessor.DesktopInterface.GetAssignedGroupsForCurrentUser();
            }
            catch (Exception)
            {
                
            }
            return ds;
        }


        #endregion Import Export
        #endregion public

    }
}
