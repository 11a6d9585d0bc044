using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.DataObjects;

namespace CloudAdminCommon.Interfaces
{
    public delegate void ClientEventHandlerDelegate();

    /// <summary>
    /// The control of a protocol client that a connection tab hosts (it is a Windows Forms
    /// Control). The tab subscribes the events, adds the menu items and calls Connect.
    /// </summary>
    public interface IClientControl
    {
        event ClientEventHandlerDelegate OnConnected;
        event ClientEventHandlerDelegate OnDisconnected;
        event ClientEventHandlerDelegate OnRequestLeaveFullScreen;
        event ClientEventHandlerDelegate OnRequestGoFullScreen;
        event ClientEventHandlerDelegate OnRequestContainerMinimize;
        event ClientEventHandlerDelegate OnConfirmClose;

        bool Connect(ConnectionParameter connParams, CredentialsParameter credParams);
        void Disconnect();
        void FullScreen();
        void LeaveFullScreen();
        int DesktopWidth { get; }
        int DesktopHeight { get; }
        bool SizeAdjusted { get; }
        List<ToolStripItem> AdministrationToolbarMenuItems { get; }
        List<ToolStripItem> AdministrationContextMenuItems { get; }
    }

    public interface IClientControlLoginCompleted
    {
        event ClientEventHandlerDelegate OnLoginCompleted;
    }

    public interface IClientControlMultiMonitor
    {
        bool MultiMonitor { get; }
        Rectangle RemoteMonitorBounds { get; }
        Form FindForm();
    }

    public interface IClientControlReconnect
    {
        bool Reconnect();
        bool CloseOnDisconnect { get; }
        bool ConnectUsingExistingPosition { get; set; }
    }

    public interface IClientControlSpan
    {
        void Span();
    }

    /// <summary>Receives the main window's messages the client needs (forwarded by the main window).</summary>
    public interface IClientControlHandleWindowMessages
    {
        void HandleWindowMessages(ref Message m);
    }

    /// <summary>Told when its tab becomes the active document.</summary>
    public interface IClientControlActivated
    {
        void ClientControlActivated();
    }

    /// <summary>Marks a client whose connection settings are kept with the item.</summary>
    public interface IClientControlSaveProperties
    {
    }

    /// <summary>A plug-in that gives the client control of a protocol (null for protocols it does not serve).</summary>
    public interface IPlugInConnectionControl
    {
        IClientControl GetClientControl(ConnectionProtocols protocol);
    }

    /// <summary>
    /// A plug-in that reads the credentials of an item synced from an external password source
    /// on demand. Returns "!" when it filled credProps, "?" when it failed, empty when the system
    /// is not its own.
    /// </summary>
    public interface IPlugInResolveCredExternal
    {
        string GetCredentials(string externalSystem, IBaseItem baseItem, ref CredentialsProperties credProps, ref string errorMessage);
    }

    /// <summary>A property page that edits data of the item it is shown for.</summary>
    public interface INodeRolePropertiesBaseItemAccess
    {
        IBaseItem BaseItem { get; set; }
    }

    /// <summary>Same as the API's IFloatExtension; dock contents implement either.</summary>
    public interface IFloatExtension : CloudAdminAPI.Interfaces.IFloatExtension
    {
    }

    /// <summary>A dock content told when its window closes.</summary>
    public interface IDockControlClose
    {
        void DockControlClosing();
    }
}

namespace CloudAdminCommon.Interfaces
{
    /// <summary>A plug-in that adds entries to the context menu of items (for example actions on the item's host).</summary>
    public interface IPlugInExtensionMenu
    {
        List<DevComponents.DotNetBar.ButtonItem> GetExtensionMenuItemsForNode(IBaseItem baseItem, Control owner, IBaseItem linkItem);
    }
}
