using CloudAdminAPI.Access;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;

namespace CloudAdminCommon.Helper
{
    /// <summary>Saves the session state at once (ApplicationSettings.SaveLayoutAndConnectionsImmediately).</summary>
    public static class LayoutHelper
    {
        /// <summary>
        /// Stores the main window's layouts, and the open connections as the ones to restore at the
        /// next start when RestoreSessionsOnStart is set, as closing the main window does.
        /// </summary>
        public static void SaveLayoutAndConnectionSettings()
        {
            InternalSettings settings = ConfigDataAccessor.InternalSettings;
            if (DesktopAccessor.DesktopInterface != null)
            {
                settings.DockingLayout = DesktopAccessor.DesktopInterface.GetDockingLayout();
                settings.DotNetBarLayout = DesktopAccessor.DesktopInterface.GetDotNetBarLayout();
            }
            if (ConfigDataAccessor.ConnectionSettings.RestoreSessionsOnStart)
                settings.RestoreConnections = ConnectionManagerAccessor.ConnectionManager.GetRestoreConnectionOptions();
            ConfigDataAccessor.InternalSettings = settings;
        }
    }
}
