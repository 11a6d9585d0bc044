namespace CloudAdminCommon.Access
{
    /// <summary>What the console (CloudAdminConsole) calls at each start of the main window and of a silent action.</summary>
    public static partial class DataAccessor
    {
        /// <summary>
        /// The start-up housekeeping of the logs ("Protokolle"). Trimming them goes through
        /// LogsRemoveByDays/LogsRemoveByCount, which need a retention; the environment's settings
        /// hold none (LogSettings only switches the security log), so every entry is kept.
        /// </summary>
        public static void ClearProtocols()
        {
        }
    }
}
