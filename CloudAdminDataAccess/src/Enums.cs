namespace CloudAdminDataAccess
{
    /// <summary>
    /// Result of comparing a data source's version with the program's. The login code spells some
    /// results two ways: SameVersion is Valid, LowerVersion and NeedUpgrade are UpdateNeeded,
    /// NotMatchingVersion is NotSupported, NoAccess is DBNotAvailable.
    /// </summary>
    public enum VersionCheck
    {
        Valid = 0,
        SameVersion = Valid,
        UpdateNeeded = 1,
        LowerVersion = UpdateNeeded,
        NeedUpgrade = UpdateNeeded,
        NotSupported = 2,
        NotMatchingVersion = NotSupported,
        DBNotAvailable = 3,
        NoAccess = DBNotAvailable,
        OlderProcs = 4,
        OfflineMode = 5
    }

    /// <summary>What an offline change did.</summary>
    public enum ChangeActionTypes
    {
        Add,
        Update,
        Remove,
        Copy
    }

    /// <summary>Which data an offline change touched.</summary>
    public enum ChangeDestinationTypes
    {
        BaseItem,
        BaseItemSequence,
        BaseItemSort,
        BaseItemRoles,
        Properties,
        PropertiesUsage,
        Logs
    }

    /// <summary>Kind of a settings file found before login.</summary>
    public enum CheckSettingsTypes
    {
        Invalid,
        Encrypted,
        Unknown
    }
}
