using System;

namespace CloudAdminCommon.Config
{
    /// <summary>
    /// Kinds of environment. The parts spell them several ways: a local data file is File, Local,
    /// Settings or Offline (the main window's name for it); a central database is Database, DB,
    /// Central, ConfigfileSQL, Application or Custom (a database connection string given on the
    /// command line).
    /// </summary>
    public enum EnvironmentTypes
    {
        File = 0,
        Local = File,
        Settings = File,
        Database = 1,
        DB = Database,
        Central = Database,
        ConfigfileSQL = Database,
        Application = Database,
        Custom = Database,
        Offline = File
    }

    /// <summary>
    /// How an environment's data is protected. The parts spell them several ways: CustomPwd is
    /// the environment password, UserAccount the Windows account, UserPassword a username and
    /// password, StandardPwd the built-in standard password. SQL_WinAuth and Windows are the
    /// database logons that sign in with the Windows account.
    /// </summary>
    public enum EnvironmentProtectionTypes
    {
        StandardPwd = 0,
        StandardPassword = StandardPwd,
        CustomPwd = 1,
        EnvironmentPassword = CustomPwd,
        UserPassword = 2,
        WelrolixWebPassword = UserPassword,
        UserAccount = 3,
        WindowsAccount = UserAccount,
        SQL_WinAuth = 4,
        Windows = 5
    }

    /// <summary>
    /// One environment of the list. ConnectionString is the data file's path for a file
    /// environment and the connection string for a database.
    /// </summary>
    [Serializable]
    public class EnvironmentData
    {
        public string EnvironmentName { get; set; }
        public EnvironmentTypes EnvironmentType { get; set; }
        public EnvironmentProtectionTypes EnvironmentProtection { get; set; }
        public string ConnectionString { get; set; }
    }
}
