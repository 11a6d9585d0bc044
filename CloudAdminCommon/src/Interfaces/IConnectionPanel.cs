using System;
using System.Drawing;
using CloudAdminCommon.DataObjects;
using TD.SandDock;

namespace CloudAdminCommon.Interfaces
{
    public delegate void DocumentEventHandlerDelegate(IConnectionDocument document);

    public delegate void ExtAppEventHandlerDelegate(Guid id, IExtAppDocument document);

    /// <summary>
    /// The window that hosts connections (the main window): it creates the tab of a connection,
    /// and hosts external applications, for the ConnectionManager and the ExtAppManager.
    /// </summary>
    public interface IConnectionPanel
    {
        IConnectionDocument AddNewConnectionDocument(ConnectionParameter connectionParams);
        IExtAppDocument AddNewExtAppDocument();
        void StartExtApp(IExtAppDocument document, ExtAppParameter extappParams, bool noArgs, Guid credId);
        /// <summary>Reloads the quick connect history after a quick connect.</summary>
        void RefreshQuickConnect();
    }

    /// <summary>
    /// A connection tab. The handler properties are the tab's notifications to its container;
    /// the tab raises each once per event.
    /// </summary>
    public interface IConnectionDocument
    {
        DockControl DockControl { get; }
        ConnectionParameter ConnectionParameter { get; set; }
        IClientControl ClientControl { get; }
        string Title { get; set; }
        string UserName { get; set; }
        int DesktopWidth { get; }
        int DesktopHeight { get; }
        bool SizeAdjusted { get; }
        IntPtr WndHandle { get; }

        bool Connect(ConnectionParameter connParams);
        void Disconnect();
        void CloseDocument();
        void SelectDocument();
        void WndSelect();

        DocumentEventHandlerDelegate DocumentClosing { get; set; }
        DocumentEventHandlerDelegate DocumentActivated { get; set; }
        DocumentEventHandlerDelegate DocumentRefreshThumbnail { get; set; }
        DocumentEventHandlerDelegate OnConnected { get; set; }
        DocumentEventHandlerDelegate OnDisconnected { get; set; }
        DocumentEventHandlerDelegate OnLoginCompleted { get; set; }
    }

    /// <summary>The overview window: shows a tile of each open connection.</summary>
    public interface IOverviewDocument
    {
        void AddConnectionDocument(IConnectionDocument document);
        void RemoveConnectionDocument(IConnectionDocument document);
        /// <summary>The tab asks for its tile to be redrawn.</summary>
        void RefreshThumbnail(IConnectionDocument document);
    }

    /// <summary>The tab of an external application.</summary>
    public interface IExtAppDocument
    {
        event ExtAppEventHandlerDelegate AppStarted;
        event ExtAppEventHandlerDelegate AppStopped;
    }
}
