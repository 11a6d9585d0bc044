/*
 * Declares what the facade calls on one environment's store, in groups: version checks with
 * upgrade and password change, transactions, base items with their sequence, roles and copies,
 * per-user property data and usage, console users and security groups, and logs. Reads that take a
 * userId return that user's view of items or properties, and most writes report their outcome as a
 * bool.
 */
using System;
using System.Collections.Generic;
using CloudAdminAPI.Interfaces;
using CloudAdminAPI.Security;

namespace CloudAdminDataAccess
{
    /// <summary>
    /// The data store of one environment, as the DataAccessor facade uses it. FileDataAccessor is
    /// the store of a file environment.
    /// </summary>
    public interface IDataAccessor
    {
        int EnvironmentVersion { get; }
        void ChangeEnvironmentPassword(string password);
        bool UpgradeFile(int currentVersion);
        /// <summary>
        /// Because the VersionCheck aliases share values, a result compared with Valid also matches
        /// SameVersion, and one compared with UpdateNeeded also matches LowerVersion and
        /// NeedUpgrade.
        /// </summary>
        VersionCheck CheckVersion(int version, int storedProcVersion);
        /// <summary>
        /// DatabaseWizard passes a null exception and reads ex.Message after a false result, so an
        /// implementation must fill ex whenever it returns false.
        /// </summary>
        bool CheckDataSourceAvailable(ref Exception ex);
        DateTime GetCurrentDate();

        /// <summary>
        /// Calls made between StartTransaction and EndTransaction belong to one transaction, and
        /// the flag passed at the end says whether to commit it.
        /// </summary>
        void StartTransaction();
        void EndTransaction(bool commit);

        bool BaseItemRemove(Guid itemId);
        bool BaseItemSet(IBaseItem baseItem);
        bool BaseItemSequenceSet(IBaseItem baseItem, Guid userId);
        IBaseItem BaseItemGet(Guid itemId, Guid userId);
        List<IBaseItem> BaseItemGetAll(Guid userId);
        List<IBaseItem> BaseItemGetChilds(Guid parentId, Guid userId);
        bool ItemCopy(IBaseItem item, Guid copyItemId, Guid parentCopyItemId);

        List<IBaseItemRoleAssignments> BaseItemRolesGet(Guid itemId);
        bool BaseItemRolesAdd(Guid itemId, Guid roleId);
        bool BaseItemRolesRemove(Guid itemId, Guid roleId);

        bool PropertiesRemove(Guid itemId, Guid rolePropertyId, Guid userId);
        bool PropertiesSet(IPropertiesItemData data);
        /// <summary>
        /// The three PropertiesGet overloads narrow the same data step by step: all of one user's
        /// property data, then that user's data for one item, then the single entry for one role
        /// property of that item.
        /// </summary>
        List<IPropertiesItemData> PropertiesGet(Guid userId);
        List<IPropertiesItemData> PropertiesGet(Guid userId, Guid itemId);
        IPropertiesItemData PropertiesGet(Guid userId, Guid itemId, Guid rolePropertyId);
        bool PropertiesUsageSet(IPropertiesItemUsage data);
        bool PropertiesUsageRemove(IPropertiesItemUsage data);
        List<IPropertiesItemUsage> PropertiesUsageGet(Guid userId);
        List<IPropertiesItemUsage> PropertiesUsageGet(Guid userId, Guid itemId);

        List<ConsoleUser> ConsoleUserGetAll();
        Guid InitializeUser(string username, string domain, string sid, int type);
        List<SecurityGroup> SecurityGroupGetAll();
        bool SecurityGroupRemove(Guid groupId);
        bool SecurityGroupSet(SecurityGroup group);
        bool SecurityGroupUsersRemove(SecurityGroupUsers groupUsers);
        bool SecurityGroupUsersAdd(SecurityGroupUsers groupUsers);
        bool SecurityIdentsOfGroupSet(SecurityGroupAssignments assignments);
        List<SecurityGroupAssignments> SecurityAssignmentsAllGet();
        bool SecurityAssignmentsGroupItemRemoveAll(Guid itemId);
        List<Guid> GetAssignedGroups();

        bool LogsAdd(LogItem item);
        bool LogsRemove(LogTypes logType, Guid itemId, List<Guid> logIds);
        void LogsRemoveByDays(LogTypes logType, int days);
        void LogsRemoveByCount(LogTypes logType, int count);
        List<LogItem> LogsGet(LogTypes logType, Guid itemId, DateTime startDate, DateTime endDate, string itemName, string username, string computer);
    }
}
