using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;

namespace CloudAdminCommon.Helper
{
    /// <summary>Saves the session state at once (ApplicationSettings.SaveLayoutAndConnectionsImmediately).</summary>
    public static class LayoutHelper
    {
        /// <summary>
        /// Stores the open connections as the ones to restore at the next start, as closing the
        /// main window does when RestoreSessionsOnStart is set.
        /// </summary>
        public static void SaveLayoutAndConnectionSettings()
        {
            if (!ConfigDataAccessor.ConnectionSettings.RestoreSessionsOnStart)
                return;
            InternalSettings settings = ConfigDataAccessor.InternalSettings;
            settings.RestoreConnections = ConnectionManagerAccessor.ConnectionManager.GetRestoreConnectionOptions();
            ConfigDataAccessor.InternalSettings = settings;
        }
    }
}
