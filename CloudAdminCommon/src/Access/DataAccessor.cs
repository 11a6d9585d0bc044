using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Threading;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminAPI.Security;
using CloudAdminCommon.DataObjects;
using CloudAdminDataAccess;
using CommonHelper.Helper;

namespace CloudAdminCommon.Access
{
    /// <summary>
    /// The program's access to the data of the current environment. Initialize opens the
    /// environment's store (FileDataAccessor for a file environment). Reads are served from the
    /// cache, which loads from the store on first use, or from the store while the cache is off;
    /// writes go to the store and the loaded cache. While Offline every write is also recorded in
    /// the offline change journal beside the offline copy.
    /// </summary>
    public static partial class DataAccessor
    {
        private static IDataAccessor m_DataAccessor;
        private static readonly CacheAccessor m_Cache = new CacheAccessor { IsActive = true };
        private static OfflineChangeAccessor m_OfflineChanges;

        public static readonly Guid ID_DEFAULT_CONNECTION = CacheAccessor.ID_DEFAULT_CONNECTION;

        /// <summary>Data file of the current file environment; set when the environment is chosen.</summary>
        public static string EnvironmentFile { get; set; }

        /// <summary>Local copy of the environment's data used while offline; the change journal lies beside it.</summary>
        public static string OfflineFile { get; set; } = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData), "CloudAdmin", "OfflineData.xml");

        public static Guid UserId { get; set; }
        public static List<Guid> AssignedGroups { get; set; } = new List<Guid>();
        public static bool Offline { get; set; }
        public static bool PerformSyncAfterProgramStart { get; set; }
        public static bool CacheActive { get { return m_Cache.IsActive; } set { m_Cache.IsActive = value; } }

        /// <summary>Set by Initialize when the password did not open the data file.</summary>
        public static bool WrongPwd { get; private set; }

        #region environment

        /// <summary>
        /// Opens the current environment's data file (the offline copy while Offline), creating it
        /// when it does not exist. False, with the previous store kept, when the file cannot be
        /// created or read, the password is wrong (WrongPwd) or the offered backup was declined.
        /// A successful read leaves a copy of the file in .bak.
        /// </summary>
        public static bool Initialize(string password = "")
        {
            if (DatabaseEnvironment) return InitializeDatabase();
            FileDataAccessor.CreateBackup = true;
            FileDataAccessor store = new FileDataAccessor(CurrentFile, password) { OfflineMode = Offline };

            Exception ex = null;
            WrongPwd = !store.InitializedSuccessfully && !store.PwdReadError && store.m_ReadXmlException == null;
            if (!store.InitializedSuccessfully || store.NoFileRead || store.m_ReadXmlException != null || !store.CheckDataSourceAvailable(ref ex))
                return false;

            m_DataAccessor = store;
            m_Cache.ClearCache();
            AssignedGroups = store.GetAssignedGroups() ?? new List<Guid>();
            return true;
        }

        /// <summary>Opens the offline copy and works offline from then on.</summary>
        public static bool InitializeOfflineData()
        {
            Offline = true;
            return Initialize(string.Empty);
        }

        /// <summary>Compares the version stored in the file's header with the program's.</summary>
        public static VersionCheck CheckDataSourceAndVersion(ref Exception ex, ref int fileVersion, ref int currentVersion)
        {
            if (m_DataAccessor == null || !m_DataAccessor.CheckDataSourceAvailable(ref ex))
                return VersionCheck.DBNotAvailable;

            fileVersion = m_DataAccessor is FileDataAccessor ? new FileDataAccessor(CurrentFile, true).EnvironmentVersion : m_DataAccessor.EnvironmentVersion;
            return m_DataAccessor.CheckVersion(fileVersion, currentVersion);
        }

        public static bool RunUpgradeForFile(int fileVersion)
        {
            return m_DataAccessor.UpgradeFile(fileVersion);
        }

        /// <summary>Sets (or with an empty text removes) the file's password and rewrites the file.</summary>
        public static void ChangeEnvPassword(string password)
        {
            m_DataAccessor.ChangeEnvironmentPassword(password);
            m_DataAccessor.EndTransaction(true);
        }

        public static DateTime GetCurrentDate()
        {
            return m_DataAccessor == null ? DateTime.Now : m_DataAccessor.GetCurrentDate();
        }

        public static void StartTransaction()
        {
            m_DataAccessor.StartTransaction();
        }

        public static void EndTransaction(bool commit)
        {
            m_DataAccessor.EndTransaction(commit);
        }

        public static void ClearCache()
        {
            m_Cache.ClearCache();
        }

        private static string CurrentFile
        {
            get { return Offline ? OfflineFile : EnvironmentFile; }
        }

        #endregion

        #region items

        public static IBaseItem BaseItemGet(Guid itemId)
        {
            LoadItems();
            return m_Cache.IsActive ? m_Cache.BaseItemGet(itemId) : m_DataAccessor.BaseItemGet(itemId, UserId);
        }

        /// <summary>All items; the first read of a file creates its four root folders.</summary>
        public static List<IBaseItem> BaseItemGetAll()
        {
            LoadItems();
            return m_Cache.IsActive ? new List<IBaseItem>(m_Cache.BaseItemGetAll()) : m_DataAccessor.BaseItemGetAll(UserId);
        }

        public static List<IBaseItem> BaseItemGetChilds(Guid parentItemId)
        {
            LoadItems();
            return m_Cache.IsActive ? m_Cache.BaseItemGetChilds(parentItemId, UserId) : m_DataAccessor.BaseItemGetChilds(parentItemId, UserId);
        }

        public static List<IBaseItem> BaseItemGetFromNodeType(Guid nodeTypeId)
        {
            LoadItems();
            return m_Cache.IsActive ? m_Cache.GetItemsFromType(nodeTypeId, UserId) : BaseItemGetAll().FindAll(cp => cp.NodeTypeId == nodeTypeId);
        }

        /// <summary>The top-level items in their fixed order (Credentials, Connections, Applications, Favorites, ...).</summary>
        public static List<IBaseItem> GetRootItems(int treeNum = 0)
        {
            LoadItems();
            List<IBaseItem> roots = m_Cache.IsActive ? m_Cache.BaseItemGetChilds(Guid.Empty, UserId, treeNum) : m_DataAccessor.BaseItemGetChilds(Guid.Empty, UserId);
            roots.Sort();
            return roots;
        }

        /// <summary>The top-level items of the tree the context names.</summary>
        public static List<IBaseItem> GetRootItems(NavigatorContext context)
        {
            return GetRootItems((int)context);
        }

        public static IBaseItem GetRootItem(Guid nodeTypeId)
        {
            return GetRootItems().Find(cp => cp.NodeTypeId == nodeTypeId);
        }

        /// <summary>Items with an ExternalId pointing at the item: the favorites links to it.</summary>
        public static List<IBaseItem> SearchFavoritesItem(Guid itemId)
        {
            LoadItems();
            return m_Cache.IsActive ? m_Cache.SearchFavoritesItem(itemId) : BaseItemGetAll().FindAll(cp => cp.ExternalId == itemId.ToString());
        }

        public static bool BaseItemSet(IBaseItem baseItem)
        {
            bool exists = BaseItemGet(baseItem.ItemId) != null;
            bool result = m_DataAccessor.BaseItemSet(baseItem);
            if (m_Cache.ItemsLoaded)
                m_Cache.BaseItemSet(baseItem);
            Record(exists ? ChangeActionTypes.Update : ChangeActionTypes.Add, ChangeDestinationTypes.BaseItem, baseItem);
            AddChangeLogItem(baseItem.ItemId, baseItem.Text, exists ? "Changed" : "Created", null);
            return result;
        }

        public static bool BaseItemSequenceSet(IBaseItem baseItem)
        {
            bool result = m_DataAccessor.BaseItemSequenceSet(baseItem, UserId);
            if (m_Cache.ItemsLoaded)
                m_Cache.BaseItemSet(baseItem);
            Record(ChangeActionTypes.Update, ChangeDestinationTypes.BaseItemSequence, baseItem);
            return result;
        }

        /// <summary>Removes the item with its properties, property usages and roles (not its children).</summary>
        public static bool BaseItemRemove(Guid itemId)
        {
            IBaseItem item = BaseItemGet(itemId);
            bool result = m_DataAccessor.BaseItemRemove(itemId);
            m_Cache.BaseItemRemove(itemId);
            m_Cache.PropertiesRemove(itemId);
            m_Cache.PropertiesUsageRemove(itemId);
            m_Cache.BaseItemRolesRemove(itemId);
            if (item != null)
            {
                Record(ChangeActionTypes.Remove, ChangeDestinationTypes.BaseItem, item);
                AddChangeLogItem(itemId, item.Text, "Removed", null);
            }
            return result;
        }

        /// <summary>
        /// Removes the given items (the caller lists children before their parents), reporting the
        /// name of each to the worker; false when the worker is cancelled.
        /// </summary>
        public static bool BaseItemRemoveList(List<Guid> ids, BackgroundWorker bgw)
        {
            for (int i = 0; i < ids.Count; i++)
            {
                if (bgw != null && bgw.CancellationPending)
                    return false;
                if (bgw != null && bgw.WorkerReportsProgress)
                {
                    IBaseItem item = BaseItemGet(ids[i]);
                    bgw.ReportProgress(i * 100 / ids.Count, item == null ? string.Empty : item.Text);
                }
                BaseItemRemove(ids[i]);
            }
            return true;
        }

        /// <summary>Copies the item (not its children) with its properties, usages and roles under another parent.</summary>
        public static IBaseItem ItemCopy(IBaseItem item, Guid destinationItemId)
        {
            Guid copyId = Guid.NewGuid();
            m_DataAccessor.ItemCopy(item, copyId, destinationItemId);
            if (m_Cache.IsActive)
                m_Cache.ItemCopy(item, copyId, destinationItemId);
            IBaseItem copy = BaseItemGet(copyId);
            Record(ChangeActionTypes.Copy, ChangeDestinationTypes.BaseItem, copy, item);
            return copy;
        }

        private static void LoadItems()
        {
            if (!m_Cache.IsActive || m_Cache.ItemsLoaded)
                return;
            m_Cache.ClearBaseItems();
            m_Cache.SetBaseItems(m_DataAccessor.BaseItemGetAll(UserId));
            m_Cache.ItemsLoaded = true;
        }

        #endregion

        #region properties and usages

        /// <summary>Loads properties, property usages and role assignments into the cache.</summary>
        public static void LoadProperties()
        {
            if (!m_Cache.IsActive)
                return;
            if (!m_Cache.PropertiesLoaded)
            {
                m_Cache.SetProperties(m_DataAccessor.PropertiesGet(UserId));
                m_Cache.PropertiesLoaded = true;
                CheckCredentialPasswords();
            }
            if (!m_Cache.PropertiesUsageLoaded)
            {
                m_Cache.PropertiesUsageSetList(m_DataAccessor.PropertiesUsageGet(UserId));
                m_Cache.PropertiesUsageLoaded = true;
            }
            if (!m_Cache.BaseItemRolesLoaded)
            {
                m_Cache.BaseItemRolesSet(m_DataAccessor.BaseItemRolesGet(Guid.Empty));
                m_Cache.BaseItemRolesLoaded = true;
            }
        }

        public static List<IPropertiesItemData> PropertiesGetAll()
        {
            LoadProperties();
            return m_Cache.IsActive ? new List<IPropertiesItemData>(m_Cache.PropertiesGetAll()) : m_DataAccessor.PropertiesGet(UserId);
        }

        public static List<IPropertiesItemData> PropertiesGetAll(Guid itemId)
        {
            LoadProperties();
            return m_Cache.IsActive ? m_Cache.GetPropertiesList(itemId) : m_DataAccessor.PropertiesGet(UserId, itemId);
        }

        public static List<IPropertiesItemData> PropertiesGetAllByType(Guid propertiesId)
        {
            LoadProperties();
            return m_Cache.IsActive ? m_Cache.PropertiesGetAllByType(propertiesId) : PropertiesGetAll().FindAll(cp => cp.PropertiesId == propertiesId);
        }

        /// <summary>The item's XML of the property set, personal when its usage says so, else shared.</summary>
        public static string PropertiesGet(Guid itemId, Guid nodeTypeId, Guid propertiesId)
        {
            IPropertiesItemUsage usage = PropertiesUsageGet(itemId, propertiesId);
            return PropertiesGet(itemId, nodeTypeId, propertiesId, usage != null && usage.UsageType == PropertiesUsageTypes.Personal ? PropertiesUsageTypes.Personal : PropertiesUsageTypes.Default);
        }

        /// <summary>
        /// The item's XML of the property set for the usage (Personal: the current user's value,
        /// otherwise the shared one), or the set's only value; null when the item has none.
        /// </summary>
        public static string PropertiesGet(Guid itemId, Guid nodeRoleId, Guid propertiesId, PropertiesUsageTypes usage)
        {
            Guid userId = usage == PropertiesUsageTypes.Personal ? UserId : Guid.Empty;
            List<IPropertiesItemData> values = PropertiesGetAll(itemId).FindAll(cp => cp.PropertiesId == propertiesId);
            IPropertiesItemData value = values.Find(cp => cp.UserId == userId) ?? (values.Count > 0 ? values[0] : null);
            return value == null ? null : value.XmlData;
        }

        public static bool PropertiesSet(IPropertiesItemData data)
        {
            bool exists = PropertiesGetAll(data.ItemId).Exists(cp => cp.PropertiesId == data.PropertiesId && cp.UserId == data.UserId);
            bool result = m_DataAccessor.PropertiesSet(data);
            if (m_Cache.PropertiesLoaded)
                m_Cache.PropertiesSet(data);
            Record(exists ? ChangeActionTypes.Update : ChangeActionTypes.Add, ChangeDestinationTypes.Properties, data);
            return result;
        }

        public static bool PropertiesRemove(IPropertiesItemData data)
        {
            bool result = m_DataAccessor.PropertiesRemove(data.ItemId, data.PropertiesId, data.UserId);
            m_Cache.PropertiesRemove(data);
            Record(ChangeActionTypes.Remove, ChangeDestinationTypes.Properties, data);
            return result;
        }

        public static List<IPropertiesItemUsage> PropertiesUsageGetAll()
        {
            LoadProperties();
            return m_Cache.IsActive ? new List<IPropertiesItemUsage>(m_Cache.PropertiesUsageGetAll()) : m_DataAccessor.PropertiesUsageGet(UserId);
        }

        public static List<IPropertiesItemUsage> PropertiesUsageGet(Guid itemId)
        {
            LoadProperties();
            return m_Cache.IsActive ? m_Cache.PropertiesUsageGet(itemId) : m_DataAccessor.PropertiesUsageGet(UserId, itemId);
        }

        public static IPropertiesItemUsage PropertiesUsageGet(Guid itemId, Guid propertiesId)
        {
            return PropertiesUsageGet(itemId).Find(cp => cp.PropertiesId == propertiesId);
        }

        public static bool PropertiesUsageSet(IPropertiesItemUsage usage)
        {
            bool result = m_DataAccessor.PropertiesUsageSet(usage);
            if (m_Cache.PropertiesUsageLoaded)
                m_Cache.PropertiesUsageSet(usage);
            Record(ChangeActionTypes.Update, ChangeDestinationTypes.PropertiesUsage, usage);
            return result;
        }

        public static bool PropertiesUsageRemove(IPropertiesItemUsage usage)
        {
            bool result = m_DataAccessor.PropertiesUsageRemove(usage);
            m_Cache.PropertiesUsageRemove(usage);
            Record(ChangeActionTypes.Remove, ChangeDestinationTypes.PropertiesUsage, usage);
            return result;
        }

        #endregion

        #region roles

        /// <summary>The ids of the roles assigned to the item, or null when it has none.</summary>
        public static List<Guid> BaseItemRolesGet(Guid itemId)
        {
            LoadProperties();
            IBaseItemRoleAssignments roles = m_Cache.IsActive ? m_Cache.BaseItemRolesGet(itemId) : m_DataAccessor.BaseItemRolesGet(itemId).Find(cp => cp.ItemId == itemId);
            return roles == null ? null : roles.RoleIds;
        }

        public static bool BaseItemRolesAdd(Guid itemId, Guid roleId)
        {
            bool result = m_DataAccessor.BaseItemRolesAdd(itemId, roleId);
            if (m_Cache.BaseItemRolesLoaded)
                m_Cache.BaseItemRolesSet(itemId, roleId);
            Record(ChangeActionTypes.Add, ChangeDestinationTypes.BaseItemRoles, new BaseItemRoleAssignments { ItemId = itemId, RoleIds = new List<Guid> { roleId } });
            return result;
        }

        public static bool BaseItemRolesRemove(Guid itemId, Guid roleId)
        {
            bool result = m_DataAccessor.BaseItemRolesRemove(itemId, roleId);
            m_Cache.BaseItemRolesRemove(itemId, roleId);
            Record(ChangeActionTypes.Remove, ChangeDestinationTypes.BaseItemRoles, new BaseItemRoleAssignments { ItemId = itemId, RoleIds = new List<Guid> { roleId } });
            return result;
        }

        public static void BaseItemRolesRemoveAllInCache(Guid itemId)
        {
            m_Cache.BaseItemRolesRemove(itemId);
        }

        #endregion

        #region security and users

        public static List<SecurityGroup> SecurityGroupGetAll()
        {
            LoadSecurity();
            return m_Cache.IsActive ? m_Cache.SecurityGroupGetAll() : m_DataAccessor.SecurityGroupGetAll();
        }

        public static SecurityGroup SecurityGroupGet(Guid groupId)
        {
            return SecurityGroupGetAll().Find(cp => cp.GroupId == groupId);
        }

        public static bool SecurityGroupSet(SecurityGroup group)
        {
            LoadSecurity();
            m_Cache.SecurityGroupSet(group);
            return m_DataAccessor.SecurityGroupSet(group);
        }

        public static bool SecurityGroupRemove(Guid groupId)
        {
            LoadSecurity();
            m_Cache.SecurityGroupRemove(groupId);
            return m_DataAccessor.SecurityGroupRemove(groupId);
        }

        /// <summary>A new member gets its own id.</summary>
        public static bool SecurityGroupUsersAdd(SecurityGroupUsers groupUser)
        {
            if (groupUser.Id == Guid.Empty)
                groupUser.Id = Guid.NewGuid();
            LoadSecurity();
            m_Cache.SecurityGroupUsersSet(groupUser);
            return m_DataAccessor.SecurityGroupUsersAdd(groupUser);
        }

        public static bool SecurityGroupUsersRemove(SecurityGroupUsers groupUser)
        {
            LoadSecurity();
            m_Cache.SecurityGroupUsersRemove(groupUser);
            return m_DataAccessor.SecurityGroupUsersRemove(groupUser);
        }

        /// <summary>Replaces the group's idents on the item; no idents removes the assignment.</summary>
        public static bool SecurityIdentsOfGroupSet(SecurityGroupAssignments assignments)
        {
            LoadSecurity();
            m_Cache.SecurityAssignmentsGroupItemSetList(assignments);
            return m_DataAccessor.SecurityIdentsOfGroupSet(assignments);
        }

        public static List<string> SecurityAssignmentsGroupItemGet(Guid groupId, Guid itemId)
        {
            LoadSecurity();
            return m_Cache.SecurityAssignmentsGroupItemGet(groupId, itemId);
        }

        public static List<SecurityGroupAssignments> SecurityAssignmentsItemGet(Guid itemId)
        {
            LoadSecurity();
            return m_Cache.SecurityAssignmentsItemGet(itemId);
        }

        public static bool SecurityAssignmentsGroupItemRemoveAll(Guid itemId)
        {
            LoadSecurity();
            m_Cache.SecurityAssignmentsGroupItemRemoveAll(itemId);
            return m_DataAccessor.SecurityAssignmentsGroupItemRemoveAll(itemId);
        }

        /// <summary>True for members of the administrators group, and for everyone while no security groups are defined.</summary>
        public static bool SecurityIsAdministrator()
        {
            return SecurityGroupGetAll().Count == 0 || AssignedGroups != null && AssignedGroups.Contains(SecurityGroup.AdminGroupId);
        }

        public static bool SecurityItemIsAllowedForIdent(string ident)
        {
            return SecurityItemIsAllowedForIdent(Guid.Empty, ident);
        }

        /// <summary>
        /// True when no security groups are defined, for administrators, and when one of the user's
        /// groups holds the ident on the item; an item without assignments takes those of its
        /// nearest parent that has some, and at the top the global ones (ItemId Guid.Empty).
        /// </summary>
        public static bool SecurityItemIsAllowedForIdent(Guid itemId, string ident)
        {
            List<SecurityGroup> groups = SecurityGroupGetAll();
            if (groups == null || groups.Count == 0 || SecurityIsAdministrator())
                return true;

            Guid id = itemId;
            while (true)
            {
                List<SecurityGroupAssignments> assignments = SecurityAssignmentsItemGet(id);
                if (assignments.Count > 0 || id == Guid.Empty)
                    return assignments.Exists(cp => AssignedGroups.Contains(cp.GroupId) && cp.SecurityIdents != null && cp.SecurityIdents.Contains(ident));
                IBaseItem item = BaseItemGet(id);
                id = item == null || item.ParentItemId == id ? Guid.Empty : item.ParentItemId;
            }
        }

        public static List<ConsoleUser> ConsoleUserGetAll()
        {
            if (!m_Cache.IsActive)
                return m_DataAccessor.ConsoleUserGetAll();
            if (!m_Cache.ConsoleUsersLoaded)
            {
                List<ConsoleUser> users = m_DataAccessor.ConsoleUserGetAll();
                m_Cache.ConsoleUserSetList(users == null ? new List<ConsoleUser>() : new List<ConsoleUser>(users));
                m_Cache.ConsoleUsersLoaded = true;
            }
            return m_Cache.ConsoleUserGetAll();
        }

        /// <summary>The cache takes copies of the store's lists: swapping in a new list empties the old one.</summary>
        private static void LoadSecurity()
        {
            if (!m_Cache.SecurityGroupsLoaded)
            {
                List<SecurityGroup> groups = m_DataAccessor.SecurityGroupGetAll();
                m_Cache.SecurityGroupSetList(groups == null ? new List<SecurityGroup>() : new List<SecurityGroup>(groups));
                m_Cache.SecurityGroupsLoaded = true;
            }
            if (!m_Cache.SecurityAssignmentsLoaded)
            {
                m_Cache.SecurityAssignmentsAddList(m_DataAccessor.SecurityAssignmentsAllGet() ?? new List<SecurityGroupAssignments>());
                m_Cache.SecurityAssignmentsLoaded = true;
            }
        }

        #endregion

        #region inherited and effective data

        /// <summary>
        /// The XML of the property set in force for the item and the item it comes from. Without a
        /// usage record the item's personal value, else its shared value, else its parent's counts;
        /// usage Inherited takes the parent's, Default the shared, Personal the personal value.
        /// Null when no item up the chain has one.
        /// </summary>
        public static ActiveDataForItemProperties GetActiveDataForItemProperties(Guid itemId, Guid propertiesId)
        {
            Guid id = itemId;
            for (int depth = 0; id != Guid.Empty && depth < 256; depth++)
            {
                IBaseItem item = BaseItemGet(id);
                if (item == null)
                    return null;
                IPropertiesItemUsage usage = PropertiesUsageGet(id, propertiesId);
                if (usage == null || usage.UsageType != PropertiesUsageTypes.Inherited)
                {
                    List<IPropertiesItemData> values = PropertiesGetAll(id).FindAll(cp => cp.PropertiesId == propertiesId);
                    IPropertiesItemData personal = values.Find(cp => cp.UserId == UserId && cp.UserId != Guid.Empty);
                    IPropertiesItemData shared = values.Find(cp => cp.UserId == Guid.Empty);
                    IPropertiesItemData value = usage == null ? personal ?? shared
                        : usage.UsageType == PropertiesUsageTypes.Personal ? personal : shared;
                    if (value != null)
                        return new ActiveDataForItemProperties { XmlData = value.XmlData, BaseItem = item };
                    if (usage != null)
                        return null;
                }
                id = item.ParentItemId == id ? Guid.Empty : item.ParentItemId;
            }
            return null;
        }

        /// <summary>
        /// The roles the item passes on: those of the nearest item up from it (itself included)
        /// that has roles, else none; BaseItem is that item, or the topmost one reached.
        /// </summary>
        public static ActiveDataForItemProperties BaseItemRolesGetInherited(Guid itemId)
        {
            IBaseItem last = null;
            Guid id = itemId;
            for (int depth = 0; id != Guid.Empty && depth < 256; depth++)
            {
                IBaseItem item = BaseItemGet(id);
                if (item == null)
                    break;
                last = item;
                List<Guid> roles = BaseItemRolesGet(id);
                if (roles != null && roles.Count > 0)
                    return new ActiveDataForItemProperties { XmlData = SerializerFunctions.GetXmlStringForObject(typeof(List<Guid>), roles), BaseItem = item };
                id = item.ParentItemId == id ? Guid.Empty : item.ParentItemId;
            }
            return new ActiveDataForItemProperties { XmlData = SerializerFunctions.GetXmlStringForObject(typeof(List<Guid>), new List<Guid>()), BaseItem = last ?? new BaseItem { ItemId = itemId } };
        }

        /// <summary>The security assignments of the nearest item up from it (itself included) that has some; null when none has.</summary>
        public static ActiveDataForItemProperties GetActiveSecurityAssignmentsForItem(Guid itemId)
        {
            Guid id = itemId;
            for (int depth = 0; id != Guid.Empty && depth < 256; depth++)
            {
                IBaseItem item = BaseItemGet(id);
                if (item == null)
                    return null;
                List<SecurityGroupAssignments> assignments = SecurityAssignmentsItemGet(id);
                if (assignments != null && assignments.Count > 0)
                    return new ActiveDataForItemProperties { XmlData = SerializerFunctions.GetXmlStringForObject(typeof(List<SecurityGroupAssignments>), assignments), BaseItem = item };
                id = item.ParentItemId == id ? Guid.Empty : item.ParentItemId;
            }
            return null;
        }

        /// <summary>
        /// The property objects of the item for the property pages of the node type: the value in
        /// force (inherited where the page allows it), else the default connection's value.
        /// </summary>
        public static List<object> PropertiesItemGet(Guid itemId, Guid nodeTypeId)
        {
            List<object> result = new List<object>();
            foreach (INodeRoleProperties role in NodeRolePropertiesAccessor.GetNodeTypeProperties(nodeTypeId))
            {
                if (role.PropertyDataType == null || NodeRolePropertiesAccessor.IsDialogManaged(role.RolePropertiesId))
                    continue;
                string xml;
                if (role.AllowedUsageType == PropertiesAllowedUsageTypes.DefaultInherited || role.AllowedUsageType == PropertiesAllowedUsageTypes.All || role.AllowedUsageType == PropertiesAllowedUsageTypes.InheritedPersonal)
                {
                    ActiveDataForItemProperties active = GetActiveDataForItemProperties(itemId, role.RolePropertiesId);
                    xml = active == null ? null : active.XmlData;
                }
                else
                    xml = PropertiesGet(itemId, nodeTypeId, role.RolePropertiesId);
                object value = SerializerFunctions.GetObjectFromXmlString(role.PropertyDataType, xml);
                if (value == null && nodeTypeId == CloudAdminAPI.BaseIds.NodeTypeIds.Connection)
                    value = GetDefaultConnectionPropertiesFromType(role.PropertyDataType);
                if (value != null)
                    result.Add(value);
            }
            return result;
        }

        private static Dictionary<Type, object> m_DefaultParameters;

        /// <summary>Reads the default connection's property objects (used where an item has no value of its own).</summary>
        public static void ReadAndCacheDefaultParameters()
        {
            Dictionary<Type, object> defaults = new Dictionary<Type, object>();
            foreach (INodeRoleProperties role in NodeRolePropertiesAccessor.GetNodeTypeProperties(CloudAdminAPI.BaseIds.NodeTypeIds.Connection))
            {
                if (role.PropertyDataType == null || NodeRolePropertiesAccessor.IsDialogManaged(role.RolePropertiesId) || defaults.ContainsKey(role.PropertyDataType))
                    continue;
                object value = SerializerFunctions.GetObjectFromXmlString(role.PropertyDataType, PropertiesGet(ID_DEFAULT_CONNECTION, CloudAdminAPI.BaseIds.NodeTypeIds.Connection, role.RolePropertiesId));
                if (value != null)
                    defaults.Add(role.PropertyDataType, value);
            }
            m_DefaultParameters = defaults;
        }

        /// <summary>A copy of the default connection's object of the type; null when it has none.</summary>
        public static object GetDefaultConnectionPropertiesFromType(Type type)
        {
            if (m_DefaultParameters == null)
                ReadAndCacheDefaultParameters();
            object value;
            if (type == null || !m_DefaultParameters.TryGetValue(type, out value))
                return null;
            return SerializerFunctions.GetObjectFromXmlString(type, SerializerFunctions.GetXmlStringForObject(type, value));
        }

        /// <summary>
        /// Credentials whose stored password cannot be opened with the current key (sealed under
        /// another protection); filled when the properties are loaded.
        /// </summary>
        public static List<Guid> InvalidCredPasswords { get; private set; }

        private static void CheckCredentialPasswords()
        {
            List<Guid> invalid = new List<Guid>();
            foreach (IPropertiesItemData data in PropertiesGetAllByType(CloudAdminAPI.BaseIds.NodeRolePropertyIds.CredentialProperties))
            {
                CredentialsProperties props = null;
                try
                {
                    props = (CredentialsProperties)SerializerFunctions.GetObjectFromXmlString(typeof(CredentialsProperties), data.XmlData);
                }
                catch (InvalidOperationException)
                {
                }
                if (props != null && props.Password != null && props.Password.Length > 0 && !invalid.Contains(data.ItemId) &&
                    prileno.vSIT2.vSecureIT2.GetClearTextPassword(props.Password).Length == 0 &&
                    prileno.vSIT2.vSecureIT2.SetClearTextPassword(string.Empty).Length != props.Password.Length)
                    invalid.Add(data.ItemId);
            }
            InvalidCredPasswords = invalid;
        }

        #endregion

        #region logs

        /// <summary>Stores the entry with a new LogId, stamped now unless SetTimestampByCode.</summary>
        public static bool LogsAdd(LogItem item)
        {
            bool result = m_DataAccessor.LogsAdd(item);
            Record(ChangeActionTypes.Add, ChangeDestinationTypes.Logs, item);
            return result;
        }

        /// <summary>While set, changes are not written to the change log (bulk repairs).</summary>
        public static bool TurnOffChangeLog { get; set; }

        /// <summary>Writes a change log entry for the item (the action, with the data object's XML when given).</summary>
        public static bool AddChangeLogItem(Guid itemId, string itemName, string action, object data)
        {
            if (TurnOffChangeLog || m_DataAccessor == null)
                return false;
            // Written to the store only: the offline journal replays the change itself.
            return m_DataAccessor.LogsAdd(NewLogItem(LogTypes.Change, itemId, itemName,
                data == null ? action : action + ": " + SerializerFunctions.GetXmlStringForObject(data.GetType(), data)));
        }

        /// <summary>Writes a reported error to the Error log while an environment is open; a failing store is not reported again.</summary>
        public static bool AddErrorLogItem(string type, string message)
        {
            try
            {
                return m_DataAccessor != null && LogsAdd(NewLogItem(LogTypes.Error, Guid.Empty, type, message));
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>Writes the opened connection to the connection history.</summary>
        public static bool AddConnectionHistoryItem(ConnectionParameter connection)
        {
            string destination = connection.ConnectionProperties == null ? string.Empty : connection.ConnectionProperties.Destination;
            return LogsAdd(NewLogItem(LogTypes.ConnectionHistory, connection.BaseItem.ItemId, connection.BaseItem.Text, connection.Protocol + " " + destination));
        }

        /// <summary>Writes the started application to the connection history.</summary>
        public static bool AddConnectionHistoryItem(ExtAppParameter extApp)
        {
            string file = extApp.ExtAppProperties == null ? string.Empty : extApp.ExtAppProperties.Filename;
            return LogsAdd(NewLogItem(LogTypes.ConnectionHistory, extApp.BaseItem == null ? Guid.Empty : extApp.BaseItem.ItemId, extApp.BaseItem == null ? file : extApp.BaseItem.Text, file));
        }

        private static LogItem NewLogItem(LogTypes type, Guid itemId, string itemName, string details)
        {
            string user = Thread.CurrentPrincipal == null ? null : Thread.CurrentPrincipal.Identity.Name;
            return new LogItem
            {
                LogType = type,
                ItemId = itemId,
                ItemName = itemName ?? string.Empty,
                Username = string.IsNullOrEmpty(user) ? System.Environment.UserName : user,
                Computername = System.Environment.MachineName,
                Details = details
            };
        }

        /// <summary>Adds an entry to the item's logbook, written by the current user on this computer.</summary>
        public static bool AddLogbookItem(Guid itemId, string text)
        {
            IBaseItem item = BaseItemGet(itemId);
            return LogsAdd(NewLogItem(LogTypes.Computer, itemId, item == null ? string.Empty : item.Text, text));
        }

        /// <summary>
        /// Entries of the type; Guid.Empty means every item, DateTime.MaxValue no date bound (bounds
        /// exclusive), the texts filter by substring.
        /// </summary>
        public static List<LogItem> LogsGet(LogTypes logType, Guid itemId, DateTime startDate, DateTime endDate, string itemName = null, string username = null, string computer = null)
        {
            return m_DataAccessor.LogsGet(logType, itemId, startDate, endDate, itemName, username, computer);
        }

        /// <summary>Removes the listed entries (null: all) of the item (Guid.Empty: of every item).</summary>
        public static bool LogsRemove(LogTypes logType, Guid itemId, List<Guid> logIds)
        {
            return m_DataAccessor.LogsRemove(logType, itemId, logIds);
        }

        public static void LogsRemoveByDays(LogTypes logType, int days)
        {
            m_DataAccessor.LogsRemoveByDays(logType, days);
        }

        /// <summary>Keeps the count newest entries of the type.</summary>
        public static void LogsRemoveByCount(LogTypes logType, int count)
        {
            m_DataAccessor.LogsRemoveByCount(logType, count);
        }

        #endregion

        #region offline

        /// <summary>Reads the journal of changes made while offline (the last session's, after an offline exit).</summary>
        public static bool ReadOfflineChanges()
        {
            m_OfflineChanges = new OfflineChangeAccessor(OfflineFile + ".changes");
            return m_OfflineChanges.ReadOfflineChanges();
        }

        public static bool SaveOfflineChanges()
        {
            return OfflineChanges.SaveOfflineChanges();
        }

        public static bool OfflineChangesExists()
        {
            return OfflineChanges.OfflineChangeCount() > 0;
        }

        /// <summary>The recorded changes, newest first.</summary>
        public static List<OfflineChangeItem> OfflineChangesGet()
        {
            List<OfflineChangeItem> changes = OfflineChanges.GetOfflineChangesList() ?? new List<OfflineChangeItem>();
            changes.Sort();
            return changes;
        }

        /// <summary>Writes the current data (through the cache) as the offline copy.</summary>
        public static void SaveCurrentDataToOfflineFile()
        {
            LoadItems();
            LoadProperties();
            LoadSecurity();
            ConsoleUserGetAll();
            XmlDataStruct data = m_Cache.ExportDataFromCacheInXml();

            DeleteOfflineFile();
            FileDataAccessor offline = new FileDataAccessor(OfflineFile);
            offline.SetXmlData(data);
            offline._SaveXml();
        }

        public static bool ExistOfflineFile()
        {
            return File.Exists(OfflineFile);
        }

        public static void DeleteOfflineFile()
        {
            if (File.Exists(OfflineFile))
                File.Delete(OfflineFile);
        }

        private static OfflineChangeAccessor OfflineChanges
        {
            get { return m_OfflineChanges ?? (m_OfflineChanges = new OfflineChangeAccessor(OfflineFile + ".changes")); }
        }

        private static void Record(ChangeActionTypes action, ChangeDestinationTypes destination, object newData, object oldData = null)
        {
            if (!Offline)
                return;
            OfflineChanges.AddChange(action, destination,
                SerializerFunctions.GetXmlStringForObject(newData.GetType(), newData),
                oldData == null ? string.Empty : SerializerFunctions.GetXmlStringForObject(oldData.GetType(), oldData));
        }

        #endregion
    }
}
