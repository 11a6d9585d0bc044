using System;
using System.Collections.Generic;
using System.IO;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminCommon.DataObjects;
using CommonHelper.Helper;
using CommonHelper.License;

namespace CloudAdminCommon.Access
{
    /// <summary>When the tray icon shows.</summary>
    public enum SysTrayIconNotificationTypes
    {
        Always = 0,
        OnlyMinimize = 1,
        WhenRunning = 2
    }

    /// <summary>
    /// The program's configuration: the switches of this start, the licence, and the settings
    /// objects kept in the environment as properties of the settings item (SettingsId), each under
    /// its own property id. Every read of a settings object gives a new copy (defaults when none
    /// is stored); changes are kept by assigning it back.
    /// </summary>
    public static partial class ConfigDataAccessor
    {
        /// <summary>The item the settings are stored under; it has no tree item.</summary>
        public static readonly Guid SettingsId = new Guid("5C3C0E1A-7B64-4E0D-9C2E-6E2B1F0A4D21");

        /// <summary>The program's key under HKEY_CURRENT_USER.</summary>
        public const string MainRegistryKey = @"Software\JALVOTRO\RemoteDesktop 2020";

        /// <summary>The build's release date, compared with the licence's maintenance end.</summary>
        public static readonly DateTime ReleaseDate = new DateTime(2020, 1, 1);

        private static readonly Guid UserSettings_Application = new Guid("2B0F4C51-3E8A-4B6D-A1C7-0D9E6F5A3B11");
        private static readonly Guid UserSettings_Connection = new Guid("9D7E2A64-5C1B-4F38-8E0A-3B6C2D1F4E22");
        private static readonly Guid UserSettings_Layout = new Guid("4A6C8E13-2D5F-4B7A-9C1E-8F0B3D6A2C33");
        private static readonly Guid UserSettings_QuickSearch = new Guid("7E1B3D95-6A2C-4E8F-B0D4-1C5A9E3F7B44");
        private static readonly Guid UserSettings_Media = new Guid("C3F5A728-9B4E-4D1C-8A6F-2E7D0B5C9A55");
        private static readonly Guid EnvironmentSettings_Environment = new Guid("E8A2C4F6-1D3B-4A5E-9F7C-6B0D2E4A8C66");
        private static readonly Guid EnvironmentSettings_Permissions = new Guid("1F4D6B83-7C2E-4F9A-B5D1-3A8E0C6F2D77");
        private static readonly Guid EnvironmentSettings_Log = new Guid("6B9E1D2A-4F7C-4C3B-8D5E-0A2F6C9B1E88");
        private static readonly Guid EnvironmentSettings_Icons = new Guid("A5C7E9B1-3D6F-4E2A-9C8B-4F1D7A3E5B99");
        private static readonly Guid EnvironmentSettings_CustomFields = new Guid("D2E4F6A8-5B7C-4D9E-A1F3-7C5E9B2D4FAA");
        private static readonly Guid EnvironmentSettings_WorkingProfiles = new Guid("8F1A3C5E-6D9B-4B2F-8E4A-5D7F1B3C9EBB");

        #region switches of this start

        public static bool UpgradeCheckShowError { get; set; }
        public static bool NoVideoRecording { get; set; }
        public static bool UpgradeSilent { get; set; }
        public static bool ActiveLogging { get; set; }
        public static bool OnlyOneInstance { get; set; }
        public static bool NoEnvironmentSwitch { get; set; }
        public static string TraceFile { get; set; }
        public static bool PortableVersionActive { get; set; }

        /// <summary>A command-line action runs: messages go to SilentModeOutputFile, no window opens.</summary>
        public static bool RunInSilentMode { get; set; }
        public static string SilentModeOutputFile { get; set; }

        /// <summary>Beta builds skip the evaluation screen; this is a release build.</summary>
        public static bool BetaBuild
        {
            get { return false; }
        }

        /// <summary>The update check runs unless upgrades are rolled out silently.</summary>
        public static bool UpgradeCheckPossible()
        {
            return !UpgradeSilent;
        }

        /// <summary>The current environment's data file (screenshots and videos go beside it), else the profile.</summary>
        public static string SettingsFilePath
        {
            get { return string.IsNullOrEmpty(DataAccessor.EnvironmentFile) ? ProfileAccessor.ProfileFilePath : DataAccessor.EnvironmentFile; }
        }

        #endregion

        #region licence

        /// <summary>The installed licence text (License.lic beside the profile); empty when none is installed.</summary>
        public static string LicenseText
        {
            get { return File.Exists(LicenseFile) ? File.ReadAllText(LicenseFile) : string.Empty; }
            set { File.WriteAllText(LicenseFile, value); }
        }

        /// <summary>The terms of the installed licence; throws LicenseException when it does not verify.</summary>
        public static LicenseClass License
        {
            get { return LicenseHandler.GetLicenseFromText(LicenseText); }
        }

        internal static string LicenseFile
        {
            get { return Path.Combine(ProfileAccessor.ConfigFolder, "License.lic"); }
        }

        /// <summary>A time-bombed licence has expired when its days since the install date are used up.</summary>
        public static bool CheckForExpiredLicense(TimeBomb timeBomb, DateTime now, LicenseClass license)
        {
            return now.Subtract(timeBomb.InstallDate).Days >= license.ExpireDays;
        }

        #endregion

        #region settings objects

        public static InternalSettings InternalSettings
        {
            get { return Get<InternalSettings>(NodeRolePropertyIds.UserSettings_Internal); }
            set { Set(NodeRolePropertyIds.UserSettings_Internal, value, DataAccessor.UserId); }
        }

        public static ApplicationSettings ApplicationSettings
        {
            get { return Get<ApplicationSettings>(UserSettings_Application); }
            set { Set(UserSettings_Application, value, DataAccessor.UserId); }
        }

        public static ConnectionSettings ConnectionSettings
        {
            get { return Get<ConnectionSettings>(UserSettings_Connection); }
            set { Set(UserSettings_Connection, value, DataAccessor.UserId); }
        }

        public static LayoutSettings LayoutSettings
        {
            get { return Get<LayoutSettings>(UserSettings_Layout); }
            set { Set(UserSettings_Layout, value, DataAccessor.UserId); }
        }

        public static QuickSearchSettings QuickSearchSettings
        {
            get { return Get<QuickSearchSettings>(UserSettings_QuickSearch); }
            set { Set(UserSettings_QuickSearch, value, DataAccessor.UserId); }
        }

        public static MediaSettings MediaSettings
        {
            get { return Get<MediaSettings>(UserSettings_Media); }
            set { Set(UserSettings_Media, value, DataAccessor.UserId); }
        }

        public static EnvironmentSettings EnvironmentSettings
        {
            get { return Get<EnvironmentSettings>(EnvironmentSettings_Environment); }
            set { Set(EnvironmentSettings_Environment, value, Guid.Empty); }
        }

        public static PermissionsSettings PermissionsSettings
        {
            get { return Get<PermissionsSettings>(EnvironmentSettings_Permissions); }
            set { Set(EnvironmentSettings_Permissions, value, Guid.Empty); }
        }

        public static LogSettings LogSettings
        {
            get { return Get<LogSettings>(EnvironmentSettings_Log); }
            set { Set(EnvironmentSettings_Log, value, Guid.Empty); }
        }

        public static IconSettings IconSettings
        {
            get { return Get<IconSettings>(EnvironmentSettings_Icons); }
            set { Set(EnvironmentSettings_Icons, value, Guid.Empty); }
        }

        public static ConnectionCustomFieldsSettings CustomFieldsSettings
        {
            get { return Get<ConnectionCustomFieldsSettings>(EnvironmentSettings_CustomFields); }
            set { Set(EnvironmentSettings_CustomFields, value, Guid.Empty); }
        }

        public static List<WorkingProfileSettings> WorkingProfileSettings
        {
            get { return Get<List<WorkingProfileSettings>>(EnvironmentSettings_WorkingProfiles); }
            set { Set(EnvironmentSettings_WorkingProfiles, value, Guid.Empty); }
        }

        private static T Get<T>(Guid propertiesId) where T : class, new()
        {
            T value = (T)SerializerFunctions.GetObjectFromXmlString(typeof(T), DataAccessor.PropertiesGet(SettingsId, NodeTypeIds.Settings, propertiesId));
            return value ?? new T();
        }

        private static void Set<T>(Guid propertiesId, T value, Guid userId)
        {
            DataAccessor.PropertiesSet(new PropertiesItemData
            {
                ItemId = SettingsId,
                PropertiesId = propertiesId,
                UserId = userId,
                XmlData = SerializerFunctions.GetXmlStringForObject(typeof(T), value)
            });
        }

        #endregion
    }
}
