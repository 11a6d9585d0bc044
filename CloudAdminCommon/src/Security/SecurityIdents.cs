/*
 * Names the global rights as string constants, so every check and assignment uses one spelling per
 * right. Each value is spelled exactly like its constant, and none contains an underscore, which
 * keeps these global names apart from the underscore-wrapped item rights listed above.
 */
namespace CloudAdminCommon.Security
{
    /// <summary>
    /// The global rights a security group can hold (kept in SecurityGroupAssignments.SecurityIdents
    /// of ItemId Guid.Empty). Rights on single items use "_Read_", "_Edit_", "_EditPer_",
    /// "_Delete_", "_CreateSubItems_" and "_Private_".
    /// </summary>
    public static class SecurityIdents
    {
        /// <summary>
        /// A const is copied into each assembly that uses it when that assembly is compiled. A
        /// changed value therefore reaches other assemblies only after they are rebuilt, and the
        /// value, not the constant's name, is the text other code sees.
        /// </summary>
        public const string AdministrationMenu = "AdministrationMenu";
        public const string AllowMultiEdit = "AllowMultiEdit";
        public const string ChangeLoginType = "ChangeLoginType";
        public const string ChangeLogRead = "ChangeLogRead";
        public const string ChangeOfCreds = "ChangeOfCreds";
        public const string ChangeOfDefaultCreds = "ChangeOfDefaultCreds";
        public const string ChangeOfPersonalCreds = "ChangeOfPersonalCreds";
        public const string ChangeOfRoles = "ChangeOfRoles";
        public const string ConnectionHistoryRead = "ConnectionHistoryRead";
        public const string CopyItems = "CopyItems";
        public const string CredSyncChooseType = "CredSyncChooseType";
        public const string EditDefaultConnection = "EditDefaultConnection";
        public const string EnvironmentManagerEdit = "EnvironmentManagerEdit";
        public const string EnvironmentManagerRead = "EnvironmentManagerRead";
        public const string ErrorLogRead = "ErrorLogRead";
        public const string ExportImport = "ExportImport";
        public const string LogbookDelete = "LogbookDelete";
        public const string LogbookEdit = "LogbookEdit";
        public const string LogbookRead = "LogbookRead";
        public const string Migration2012 = "Migration2012";
        public const string MoveItems = "MoveItems";
        public const string OfflineMode = "OfflineMode";
        public const string PortableVersion = "PortableVersion";
        public const string QuickConnect = "QuickConnect";
        public const string RebootAll = "RebootAll";
        public const string RecordVideos = "RecordVideos";
        public const string SecurityGroupsAdmin = "SecurityGroupsAdmin";
        public const string SecurityItemAdmin = "SecurityItemAdmin";
        public const string SecurityLogRead = "SecurityLogRead";
        public const string SyncRun = "SyncRun";
        public const string UserAccountsAdmin = "UserAccountsAdmin";
    }
}
