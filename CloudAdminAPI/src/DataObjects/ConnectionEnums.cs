using System;

namespace CloudAdminAPI.DataObjects
{
    /// <summary>
    /// The protocols; the quick connect list index is cast to this enum (RDP ... HTTP in that
    /// order). Html (local pages), WebBrowser (help links) and PlugIn (pop-ups of a browser tab)
    /// are opened by the HTTP client, so they are names of HTTP. VMware is the console of a
    /// machine synced from an ESX server.
    /// </summary>
    public enum ConnectionProtocols
    {
        RDP = 0,
        ICA = 1,
        VNC = 2,
        SSH = 3,
        Telnet = 4,
        HTTP = 5,
        Html = HTTP,
        WebBrowser = HTTP,
        PlugIn = HTTP,
        VMware = 6
    }

    /// <summary>
    /// Where and how a connection is shown. The quick connect display list index is cast to this
    /// enum (full screen, window, tab). The other names of a value are the ones some parts use
    /// for the same place: every tab in the main window is TabView.
    /// </summary>
    public enum ConnectionPlace
    {
        FullScreen = 0,
        Fullscreen = FullScreen,
        FullscreenOnStartmonitor = FullScreen,
        Window = 1,
        FixResolution = Window,
        TabView = 2,
        Container = TabView,
        Desktop = TabView,
        DockManager = TabView,
        NewSandDockSection = TabView,
        FullscreenOnAllMonitors = 3,
        Taskbar = 4,
        Local = 5,
        Remote = 6,
        Web = 7
    }

    /// <summary>An open connection as kept for restoring it at the next start.</summary>
    [Serializable]
    public class ConnStateParams
    {
        public Guid ItemId { get; set; }
        public Guid TabId { get; set; }
        public Guid CredId { get; set; }
        public int Monitor { get; set; }
        public ConnectionPlace Place { get; set; }
        public ConnectionProtocols Protocol { get; set; }
        /// <summary>The tab also ran the item's external application.</summary>
        public bool ExtApp { get; set; }
    }
}
