/*
 * Hosts one remote session as a tab that can be docked or floated. The constructor picks the tab
 * icon and colour, asks PlugInAccessor for a client control that matches the connection protocol,
 * wires that control's events and creates the timers. Events from the client control drive most of
 * the flow. OnConnected re-checks permissions and sizes the floating form. A go-fullscreen request
 * builds a FullscreenController, and a 50 ms timer then performs the switch. A disconnect starts a
 * close timer that closes the dock control on the UI thread. The container is notified only
 * through the delegate properties, which the activation, thumbnail and closing paths raise.
 * Toolbar buttons and context menu items share one set of click handlers.
 */
using CloudAdminAPI;
using CloudAdminCommon;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Helper;
using CloudAdminCommon.Interfaces;
using CloudAdminCommon.Security;
using CloudAdminResources;
using CloudAdminUI.Dialogs;
using CloudAdminUI.Helper;
using CloudAdminUI.Properties;
using CommonHelper.Helper;
using CommonUIHelper;
using CommonUIHelper.MultiMonitor;
using SharpAvi;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Timers;
using System.Windows.Forms;
using TD.SandDock;
using Timer = System.Windows.Forms.Timer;
using DataAccessor = CloudAdminCommon.Access.DataAccessor;
using PlugInAccessor = CloudAdminCommon.Access.PlugInAccessor;
using ConnectionManager = CloudAdminCommon.Access.ConnectionManager;
using MessageTypes = CloudAdminAPI.Access.MessageTypes;
using ConnectionPlace = CloudAdminAPI.DataObjects.ConnectionPlace;
using ConnectionProtocols = CloudAdminAPI.DataObjects.ConnectionProtocols;
using IBaseItem = CloudAdminAPI.Interfaces.IBaseItem;
using CloudAdminAPIIds = CloudAdminAPI.BaseIds;
using CloudAdminAPIAccess = CloudAdminAPI.Access;
using CloudAdminCommonAccess = CloudAdminCommon.Access;
using CloudAdminAPIDataObjects = CloudAdminAPI.DataObjects;
using CloudAdminAPIInterfaces = CloudAdminAPI.Interfaces;
using Resources = CloudAdminUI.Properties.Resources;

namespace CloudAdminUI.DockControls
{
    /// <summary>
    /// A tab page containing a server connection.
    /// </summary>
    public class ConnectionControl : UserControl, IConnectionDocument, IFloatExtension, IDockContextMenu
    {
        #region Private members

        /// <summary>
        /// The ClientControl.
        /// </summary>
        private IClientControl m_clientCtrl;

        /// <summary>
        /// Set true by the go-fullscreen tick and by the fullscreen button, and false by
        /// LeaveFullscreenOrSpan. The toggle handlers do not read this flag; they query
        /// m_fsController.IsFullscreen instead.
        /// </summary>
        private bool m_FullscreenActive;

        /// <summary>
        /// Latches on the first login-completed event from the client control, so the container's
        /// OnLoginCompleted is raised at most once for this control. Nothing in this class resets
        /// it.
        /// </summary>
        private bool m_OnLoginCompletedFirst;

        /// <summary>
        /// Replaced whenever Connect is called. The quick-connect branch of btnProperties_Click
        /// rewrites its BaseItem ids in place, so this tab afterwards refers to the newly saved
        /// item.
        /// </summary>
        private ConnectionParameter m_ConnectionParameter;

        /// <summary>
        /// Only stored and returned through UserName; nothing here reads it.
        /// </summary>
        private string m_UserName;

        /// <summary>
        /// A System.Timers.Timer raises Elapsed on a thread-pool thread, which is why the handler
        /// goes through CloseDockControl to reach the UI thread. It is started by
        /// clientCtrl_OnDisconnected, so the dock control closes only after that handler has
        /// returned.
        /// </summary>
        private System.Timers.Timer m_CloseTimer;

        /// <summary>
        /// A one-shot 200 ms delay used by SelectDocument for floating windows. The delay runs
        /// between restoring a minimized form and calling Activate; the tick handler stops the
        /// timer, so it fires only once.
        /// </summary>
        private Timer m_ActivateTimer;

        /// <summary>
        /// DocumentActivatedTimer.
        /// </summary>
        private Timer m_DocumentActivatedTimer;

        /// <summary>
        /// RefreshThumbnailTimer.
        /// </summary>
        private Timer m_RefreshThumbnailTimer;

        /// <summary>
        /// GoFullscreenTimer.
        /// </summary>
        private Timer m_GoFullscreenTimer;

        /// <summary>
        /// The icon shown by the floating window. It is returned through FloatWindowIcon and
        /// assigned to the floating form in m_DockControl_DockSituationChanged.
        /// </summary>
        private Icon m_Icon;
        /// <summary>
        /// A hand-driven tooltip for the screenshot and record buttons, whose AutoToolTip is
        /// switched off in InitializeComponent.
        /// </summary>
        private System.Windows.Forms.ToolTip m_tooltip;
        /// <summary>
        /// Null until the first fullscreen request. Each MakeFullscreenOrSpan call disposes the
        /// previous controller and builds a new one for the current floating form.
        /// </summary>
        private FullscreenController m_fsController;
        /// <summary>
        /// The dock control that hosts this control. The constructor adds this control to it and
        /// subscribes to its Closing, Enter, Leave and DockSituationChanged events.
        /// </summary>
        private DockControl m_DockControl;
        /// <summary>
        /// Stays Rectangle.Empty unless a multi-monitor client reports remote monitor bounds. It is
        /// handed to FullscreenController either way.
        /// </summary>
        private Rectangle m_MultiMonBounds = Rectangle.Empty;
        /// <summary>
        /// Records whether the last fullscreen request was a span. The fullscreen and span toggles
        /// use it to decide whether a click leaves the current mode or enters a new one.
        /// </summary>
        private bool m_span;
        /// <summary>
        /// Captured from ShowLocalTaskbarFullscreen when fullscreen is requested, and applied later
        /// by the go-fullscreen tick.
        /// </summary>
        private bool m_onlyWorkArea;
        /// <summary>
        /// The floating form's previous window state. FloatWindow_Resize compares against it to
        /// detect a restore from minimized.
        /// </summary>
        private FormWindowState m_lastFloatWindowState;
        /// <summary>
        /// The Win32 message sent to a window that is clicked while inactive. WndProc uses it to
        /// move focus into the session control.
        /// </summary>
        private const int WM_MOUSEACTIVATE = 0x0021;
        /// <summary>
        /// The target path of the current video. It is set when recording starts and is read again
        /// when recording stops, to show the saved file. SaveScreenshot declares its own local
        /// variable with the same name.
        /// </summary>
        private string filePath = string.Empty;
        /// <summary>
        /// Created when recording starts and disposed when recording stops or the tab closes. It
        /// should be touched only while m_IsRecording is true.
        /// </summary>
        private Recorder recorder;
        /// <summary>
        /// Chooses between the start and stop branches of btnRecord_Click, and tells the Closing
        /// handler whether a recorder must be disposed.
        /// </summary>
        private bool m_IsRecording;

        #region INI API abfrage

        /// <summary>
        /// The Win32 INI reader. It copies the value of a key into the StringBuilder, up to nSize
        /// characters, and returns lpDefault when the key or the file is missing.
        /// </summary>
        [DllImport("kernel32.dll")]
        private static extern uint GetPrivateProfileString(
            string lpAppName,
            string lpKeyName,
            string lpDefault,
            StringBuilder lpReturnedString,
            uint nSize,
            string lpFileName);

        #endregion INI API abfrage

        #region Events to communicate with ContainerControl

        /// <summary>
        /// Event implementation.
        /// </summary>
        private event DocumentEventHandlerDelegate m_DocumentClosing;

        /// <summary>
        /// Event implementation.
        /// </summary>
        private event DocumentEventHandlerDelegate m_DocumentActivated;

        /// <summary>
        /// Event implementation.
        /// </summary>
        private event DocumentEventHandlerDelegate m_DocumentRefreshThumbnail;

        /// <summary>
        /// Event implementation.
        /// </summary>
        private event DocumentEventHandlerDelegate m_OnDisconnected;

        /// <summary>
        /// Event implementation.
        /// </summary>
        private event DocumentEventHandlerDelegate m_OnConnected;

        /// <summary>
        /// Event implementation.
        /// </summary>
        private event DocumentEventHandlerDelegate m_OnLoginCompleted;

        /// <summary>
        /// The designer container that owns contextMenuStrip1.
        /// </summary>
        private IContainer components;
        #endregion Events to communicate with ContainerControl

        #region Designer controls

        /// <summary>
        /// The main toolbar. InitializeClientCtrl removes it and adds it again after the client
        /// control so that docking leaves it visible.
        /// </summary>
        private ToolStrip toolStripMain;
        private ToolStripButton btnDisconnect;
        private ToolStripButton btnReconnect;
        private ToolStripButton btnProperties;
        private ToolStripSeparator toolStripSeparator1;
        private ToolStripButton btnFullscreen;
        /// <summary>
        /// The single context menu. It is reused as the fullscreen bar's menu and returned through
        /// IDockContextMenu; plugin items are appended to it at start-up.
        /// </summary>
        private ContextMenuStrip contextMenuStrip1;
        private ToolStripMenuItem disconnectToolStripMenuItem;
        private ToolStripMenuItem reconnectToolStripMenuItem;
        private ToolStripMenuItem fullscreenToolStripMenuItem;
        private ToolStripMenuItem propertiesToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator4;
        private ToolStripMenuItem sendCtrlAltDelToolStripMenuItem;
        private ToolStripMenuItem sendCtrlEscToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator5;
        private ToolStripMenuItem openChatToolStripMenuItem;
        private ToolStripMenuItem openFileTransferToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator6;
        private ToolStripMenuItem autoSizeModeToolStripMenuItem;
        private ToolStripMenuItem switchMonitorToolStripMenuItem;
        private ToolStripMenuItem viewOnlyToolStripMenuItem;
        private ToolStripMenuItem refreshScreenToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator3;
        private ToolStripMenuItem noAutoSizeToolStripMenuItem;
        private ToolStripMenuItem aspectAutoSizeToolStripMenuItem;
        private ToolStripMenuItem freeAutoSizeToolStripMenuItem;
        private ToolStripButton btnSpan;
        private ToolStripMenuItem spanAcrossAllMonitorsToolStripMenuItem;
        private ToolStripButton btnScreenshot;
        private ToolStripMenuItem screenshotToolStripMenuItem;
        /// <summary>
        /// Its image and text are swapped by SwitchVideoRecordItems, so the same button serves as
        /// both start and stop.
        /// </summary>
        private ToolStripButton btnRecord;
        private ToolStripMenuItem startRecordingToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator7;
        private ToolStripSeparator toolStripSeparator8;
        private ToolStripSeparator toolStripSeparator9;
        private ToolStripSeparator toolStripSeparator10;
        private ToolStripSeparator toolStripSeparator11;
        /// <summary>
        /// The administration drop-down. FixAdminMenu enables it only when the administration right
        /// is granted and credentials are present.
        /// </summary>
        private ToolStripDropDownButton toolStripButtonAdministration;
        private ToolStripMenuItem toolStripMenuItemRestart;
        private ToolStripMenuItem toolStripMenuItemShutdown;
        private ToolStripSeparator toolStripSeparator2;
        private ToolStripMenuItem toolStripMenuItemLogOffAllUsers;
        private ToolStripMenuItem toolStripMenuItemSendMessageAllUsers;
        private ToolStripMenuItem administrationToolStripMenuItem;
        private ToolStripMenuItem restartToolStripMenuItem;
        private ToolStripMenuItem shutdownToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator12;
        private ToolStripMenuItem logOffAllToolStripMenuItem;
        private ToolStripMenuItem sendMessageAllToolStripMenuItem;
        /// <summary>
        /// Opens another session that uses the same ConnectionParameter instance.
        /// </summary>
        private ToolStripButton toolStripButtonDuplicate;
        private ToolStripMenuItem toolStripMenuItemDuplicate;

        #endregion Designer controls
        #endregion Private members

        /// <summary>
        /// The host dock control, exposed to callers such as the container.
        /// </summary>
        public DockControl DockControl => m_DockControl;
        /// <summary>
        /// Plain access to the fullscreen flag. Setting it from outside does not enter or leave
        /// fullscreen.
        /// </summary>
        public bool FullscreenActive
        {
            get
            {
                return m_FullscreenActive;
            }
            set
            {
                m_FullscreenActive = value;
            }
        }

        /// <summary>
        /// Setting it swaps the parameters only. The client control is not reconnected or
        /// re-created.
        /// </summary>
        public ConnectionParameter ConnectionParameter
        {
            get
            {
                return m_ConnectionParameter;
            }
            set
            {
                m_ConnectionParameter = value;
            }
        }

        #region Constructor & Initializer

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="connectionParams">Parameters for the connection.</param>
        public ConnectionControl(ConnectionParameter connectionParams, DockControl dockControl)
        {
            // Must run first, because every later step uses toolbar and menu fields created by the
            // designer code.
            InitializeComponent();

            m_ConnectionParameter = connectionParams;
            // Stored before anything else uses it, because the icon, colour and timer setup below
            // all go through the dock control.
            m_DockControl = dockControl;

            // Fills the dock control that it is about to be added to.
            Dock = DockStyle.Fill;

            // Add to docking manager
            m_DockControl.Controls.Add(this);

            #region Set Icon

            // Stays null unless a configured icon set matches the item's ImageId; the fallbacks
            // below depend on that null.
            IconParams ip = null;

            // The internal web-link and help-link items get fixed icons and skip every image
            // lookup.
            if (connectionParams.BaseItem.ItemId == ConnectionManager.ID_FOR_INTERNAL_WEBLINKS)
            {
                m_DockControl.TabImage = Images.text_rich_colored16;
                m_Icon = Icons.text_rich_colored;
            }
            else if (connectionParams.BaseItem.ItemId == ConnectionManager.ID_FOR_INTERNAL_HELPLINKS)
            {
                m_DockControl.TabImage = Images.help2_16;
                m_Icon = Icons.help2;
            }
            else
            {
                // A Guid.Empty ImageId skips the search of configured icons, and a null list from
                // the config is tolerated.
                if (!Guid.Empty.Equals(connectionParams.BaseItem.ImageId))
                {
                    var IconParamsList = CloudAdminCommon.Access.ConfigDataAccessor.IconSettings.Icons;
                    if (IconParamsList != null)
                    {
                        foreach (var itemIdp in IconParamsList)
                        {
                            // Ids are compared by their string form, and the first match ends the
                            // search.
                            if (itemIdp.Id.ToString().Equals(connectionParams.BaseItem.ImageId.ToString()))
                            {
                                ip = itemIdp;
                                break;
                            }
                        }
                    }
                }

                // A configured icon wins. Otherwise the stored image for the id is tried, and the
                // default server icon comes last.
                if (ip != null)
                {
                    m_DockControl.TabImage = ip.GetImage16();
                    m_Icon = ip.GetIcon32();
                }
                else
                {
                    // A null 16-pixel image means there is no stored image, so both the tab image
                    // and the icon fall back to the defaults.
                    var imgParentItem = CloudAdminCommon.Access.ImagesAccessor.GetImage16(connectionParams.BaseItem.ImageId);

                    if (imgParentItem != null)
                    {
                        m_DockControl.TabImage = imgParentItem;

                        // Turns the 24-pixel image into the floating-window icon, with white made
                        // transparent. Any failure keeps the 16-pixel tab image and uses the
                        // default icon.
                        try
                        {
                            var b = new Bitmap(CloudAdminCommon.Access.ImagesAccessor.GetImage24(connectionParams.BaseItem.ImageId));
                            b.MakeTransparent(Color.White);
                            Icon i;
                            var hIcon = b.GetHicon();
                            i = Icon.FromHandle(hIcon);
                            m_Icon = i;
                        }
                        catch (Exception)
                        {
                            m_Icon = Icons.server_to_client;
                        }
                    }
                    else
                    {
                        // Nothing was found for this ImageId, so both images use the server
                        // default.
                        m_DockControl.TabImage = Images.server_to_client16;
                        m_Icon = Icons.server_to_client;
                    }
                }
            }

            #endregion Set Icon

            // Must precede FixToolstrip, because TogglePropertiesAddConnectionButton overwrites
            // the properties image and text that LoadResources sets for quick-connect and link
            // items.
            LoadResources();

            FixToolstrip();

            // At this point CredentialsParameter may still be null, which leaves the
            // administration items disabled. clientCtrl_OnConnected runs this again after Connect
            // has parsed the credentials.
            FixAdminMenu();

            // The toolbar starts in the tab position. Fullscreen moves it to the window position
            // and moves it back afterwards.
            ChangeToolbarPosition(CloudAdminCommon.Access.ConfigDataAccessor.LayoutSettings.ToolbarPositionTab);

            // With coloured tabs, a new session reuses the colour of an already opened session of
            // the same item, so that related tabs match.
            if (CloudAdminCommon.Access.ConfigDataAccessor.LayoutSettings.ShowColoredTab)
            {
                ConnectionControl cc = null;

                List<IConnectionDocument> ic = null;
                bool newWindowOnly = false;
                Guid parentConnId = Guid.Empty;

                try
                {
                    // Reads the optional NewWindowOnly and ParentConnId entries. A ParentConnId
                    // that is not a GUID throws, the catch swallows it, and parentConnId stays
                    // Guid.Empty, so the lookup falls back to this item's own id.
                    if (m_ConnectionParameter.SpecialParameters != null)
                    {
                        newWindowOnly = m_ConnectionParameter.SpecialParameters.ContainsKey("NewWindowOnly");
                        if (m_ConnectionParameter.SpecialParameters.ContainsKey("ParentConnId"))
                        {
                            parentConnId = new Guid(m_ConnectionParameter.SpecialParameters["ParentConnId"].ToString());
                        }
                    }
                }
                catch (Exception)
                {
                }

                // A window opened as a child of another connection takes its colour from that
                // parent connection's open sessions.
                if (newWindowOnly && !parentConnId.Equals(Guid.Empty))
                {
                    ic = CloudAdminCommon.Access.ConnectionManagerAccessor.ConnectionManager.GetOpenedConnections(parentConnId);
                }
                else
                {
                    // Items with an empty id and quick connects skip the lookup, so each one gets
                    // a colour of its own.
                    if (!Guid.Empty.Equals(m_ConnectionParameter.BaseItem.ItemId) && !ConnectionManager.ID_FOR_QUICKCONNECT.Equals(m_ConnectionParameter.BaseItem.ItemId))
                    {
                        ic = CloudAdminCommon.Access.ConnectionManagerAccessor.ConnectionManager.GetOpenedConnections(m_ConnectionParameter.BaseItem.ItemId);
                    }
                }

                // Only the first open session is consulted; its BackColor is copied.
                if (ic != null && ic.Count > 0)
                {
                    cc = (ConnectionControl)ic[0];
                }

                if (cc != null)
                {
                    BackColor = cc.BackColor;
                }
                else
                {
                    // An empty TabColor, or the text "random" in any letter case, picks a random
                    // colour from the set. Any other text is read as a hex colour.
                    if (connectionParams.DisplayProperties.TabColor.Equals(string.Empty)
                        || connectionParams.DisplayProperties.TabColor.ToLower().Equals("random"))
                    {
                        BackColor = RandomColorGenerator.GetRandomColorFromSet();
                    }
                    else
                    {
                        BackColor = IconGenerator.ColorFromHex(connectionParams.DisplayProperties.TabColor);
                    }
                }

                // Parent is the dock control here, because the constructor added this control to
                // m_DockControl.Controls above.
                Parent.BackColor = BackColor;
            }
            // The gradient starts from BackColor. When coloured tabs are off, that is the
            // control's default colour.
            toolStripMain.Renderer = new GradientToolStripRenderer(BackColor, Color.White, Color.Black);

            m_tooltip = new System.Windows.Forms.ToolTip();

            // Runs after the toolbar setup, because it appends plugin items to toolStripMain and
            // contextMenuStrip1 and re-docks the toolbar.
            InitializeClientCtrl();

            // Picks the monitor from the configured MonitorId, or falls back to the control's own
            // screen or the primary screen.
            var s = GetScreen();

            //use desktop bounds to set the initial size and position of client control.
            //the control will take full advantage of those bounds.
            if (connectionParams.ConnPlace == ConnectionPlace.Local)
            {
                // ShowLocalTaskbarFullscreen chooses the working area, which excludes the taskbar,
                // over the full monitor bounds. For example, a 1920x1080 monitor with a 40-pixel
                // bottom taskbar gives 1920x1040 at (0,0).
                if (CloudAdminCommon.Access.ConfigDataAccessor.ConnectionSettings.ShowLocalTaskbarFullscreen)
                {
                    Size = new System.Drawing.Size(s.WorkingArea.Width, s.WorkingArea.Height);
                    Location = new System.Drawing.Point(s.WorkingArea.X, s.WorkingArea.Y);
                }
                else
                {
                    Size = new System.Drawing.Size(s.Bounds.Width, s.Bounds.Height);
                    Location = new System.Drawing.Point(s.Bounds.X, s.Bounds.Y);
                }
            }
            else if (connectionParams.ConnPlace == ConnectionPlace.Remote)
            {
                // Remote sessions take their size from the configured resolution and leave the
                // location alone. Other places keep the designer size.
                Size = new System.Drawing.Size(connectionParams.DisplayProperties.ResolutionX, connectionParams.DisplayProperties.ResolutionY);
            }

            // Started only on disconnect; the Elapsed handler stops it first thing.
            m_CloseTimer = new System.Timers.Timer();
            m_CloseTimer.Elapsed += new ElapsedEventHandler(m_CloseTimer_Elapsed);
            // With an interval of 1 ms the close happens almost at once, but still outside the
            // disconnect callback.
            this.m_CloseTimer.Interval = 1;

            m_ActivateTimer = new Timer();
            m_ActivateTimer.Tick += new EventHandler(OnActivateTimedEvent);
            // SelectDocument starts it for floating windows, and its tick stops it again.
            m_ActivateTimer.Interval = 200;

            // No interval is set here. FloatWindow_Activated and m_DockControl_Enter set it from
            // ThumbnailRefreshInterval each time they start it.
            m_RefreshThumbnailTimer = new Timer();
            m_RefreshThumbnailTimer.Tick += new EventHandler(OnRefreshThumbnailTimedEvent);

            m_DocumentActivatedTimer = new Timer();
            // Gives one delayed thumbnail refresh after activation or connection; the handler
            // stops the timer on its first tick.
            m_DocumentActivatedTimer.Tick += new EventHandler(OnDocumentActivatedTimer);

            m_GoFullscreenTimer = new Timer();
            m_GoFullscreenTimer.Tick += m_GoFullscreenTimer_Tick;
            // MakeFullscreenOrSpan only prepares the controller. The switch itself happens 50 ms
            // later in m_GoFullscreenTimer_Tick.
            m_GoFullscreenTimer.Interval = 50;

            // These handlers drive cleanup, the thumbnail timers and the set-up of the floating
            // form.
            m_DockControl.Closing += new DockControlClosingEventHandler(ConnectionDockContent_Closing);
            m_DockControl.Enter += new EventHandler(m_DockControl_Enter);
            m_DockControl.Leave += new EventHandler(m_DockControl_Leave);
            m_DockControl.DockSituationChanged += new EventHandler(m_DockControl_DockSituationChanged);

            contextMenuStrip1.Opening += contextMenuStrip1_Opening;
        }

        private void contextMenuStrip1_Opening(object sender, System.ComponentModel.CancelEventArgs e)
        {
        }

        /// <summary>
        /// Runs once for each MakeFullscreenOrSpan call. It uses the span and work-area flags
        /// captured there, but reads the pin-bar setting and the client's multi-monitor state at
        /// tick time.
        /// </summary>
        void m_GoFullscreenTimer_Tick(object sender, EventArgs e)
        {
            bool multimon = false;

            if (m_clientCtrl is IClientControlMultiMonitor)
            {
                multimon = ((IClientControlMultiMonitor)m_clientCtrl).MultiMonitor;
            }

            m_fsController.Fullscreen(m_span, m_onlyWorkArea, CloudAdminCommon.Access.ConfigDataAccessor.ConnectionSettings.PinConnectionBarInFullscreen, multimon);
            m_FullscreenActive = true;
            // Stopping here makes the tick one-shot, so fullscreen is not applied again every 50
            // ms.
            m_GoFullscreenTimer.Stop();

            //sometimes resolution change has to be done after going fullscreen
            if (m_clientCtrl is IClientControlSpan)
            {
                ((IClientControlSpan)m_clientCtrl).Span();
            }
        }

        /// <summary>
        /// Loads the images and translated texts of the toolbar and the context menu.
        /// </summary>
        private void LoadResources()
        {
            //Toolbar
            btnDisconnect.Image = CloudAdminResources.Images.navigate_cross16;
            // Toolbar buttons and context menu items share images and localized texts, so both
            // always look the same.
            disconnectToolStripMenuItem.Image = btnDisconnect.Image;

            btnReconnect.Image = CloudAdminResources.Images.replace2_16;
            reconnectToolStripMenuItem.Image = btnReconnect.Image;

            toolStripButtonDuplicate.Image = CloudAdminResources.Images.copy16;
            toolStripMenuItemDuplicate.Image = CloudAdminResources.Images.copy16;

            btnFullscreen.Image = CloudAdminResources.Images.window16;
            fullscreenToolStripMenuItem.Image = btnFullscreen.Image;

            btnSpan.Image = CloudAdminResources.Images.window_split_hor16;
            spanAcrossAllMonitorsToolStripMenuItem.Image = btnSpan.Image;

            btnScreenshot.Image = CloudAdminResources.Images.camera2_16;
            screenshotToolStripMenuItem.Image = btnScreenshot.Image;

            btnProperties.Image = CloudAdminResources.Images.preferences16;
            propertiesToolStripMenuItem.Image = btnProperties.Image;

            btnDisconnect.Text = Resources.Connection_MenuExtension_Disconnect;
            disconnectToolStripMenuItem.Text = Resources.Connection_MenuExtension_Disconnect;

            btnReconnect.Text = Resources.Connection_MenuExtension_Reconnect;
            reconnectToolStripMenuItem.Text = Resources.Connection_MenuExtension_Reconnect;

            toolStripButtonDuplicate.Text = Resources.Connection_MenuExtension_Duplicate;
            toolStripMenuItemDuplicate.Text = Resources.Connection_MenuExtension_Duplicate;

            btnFullscreen.Text = Resources.Connection_MenuExtension_Fullscreen;
            fullscreenToolStripMenuItem.Text = Resources.Connection_MenuExtension_Fullscreen;

            btnSpan.Text = Resources.Connection_MenuExtension_Span;
            spanAcrossAllMonitorsToolStripMenuItem.Text = Resources.Connection_MenuExtension_Span;

            btnProperties.Text = Resources.Connection_MenuExtension_Properties;
            propertiesToolStripMenuItem.Text = Resources.Connection_MenuExtension_Properties;

            //Administration

            toolStripMenuItemRestart.Text = Resources.Connection_MenuExtension_Restart;
            restartToolStripMenuItem.Text = Resources.Connection_MenuExtension_Restart;
            toolStripMenuItemShutdown.Text = Resources.Connection_MenuExtension_Shutdown;
            shutdownToolStripMenuItem.Text = Resources.Connection_MenuExtension_Shutdown;
            toolStripMenuItemLogOffAllUsers.Text = Resources.Connection_MenuExtension_LogOffAll;
            logOffAllToolStripMenuItem.Text = Resources.Connection_MenuExtension_LogOffAll;
            toolStripMenuItemSendMessageAllUsers.Text = Resources.Connection_MenuExtension_SendMessageAll;
            sendMessageAllToolStripMenuItem.Text = Resources.Connection_MenuExtension_SendMessageAll;

            this.administrationToolStripMenuItem.Image = CloudAdminResources.Images.user_monitor16;
            this.toolStripButtonAdministration.Image = CloudAdminResources.Images.user_monitor16;

            // Starts in the "start recording" state.
            SwitchVideoRecordItems(false);
        }

        /// <summary>
        /// Changes the main tool bar controls when capturing/not capturing video.
        /// </summary>
        private void SwitchVideoRecordItems(bool stopRecord)
        {
            // false shows the red "start" button. true means a recording is running, so the grey
            // "stop" button is shown.
            if (!stopRecord)
            {
                btnRecord.Image = CloudAdminResources.Images.bullet_ball_red16;
                btnRecord.Text = Resources.Connection_MenuExtension_StartRecordVideo;
            }
            else
            {
                btnRecord.Image = CloudAdminResources.Images.bullet_ball_grey16;
                btnRecord.Text = Resources.Connection_MenuExtension_StopRecordVideo;
            }

            // The context menu item mirrors whatever the button now shows.
            startRecordingToolStripMenuItem.Text = btnRecord.Text;
            startRecordingToolStripMenuItem.Image = btnRecord.Image;
        }

        private void LeaveMultiMon()
        {
        }

        /// <summary>
        /// Makes the window fullscreen or spans it across all screens.
        /// </summary>
        private void MakeFullscreenOrSpan(bool span)
        {
            // Works only when the dock control is floating; a docked tab returns silently. The
            // toolbar handlers call OpenFloating before they get here.
            var f = m_DockControl.GetFloatingForm();

            if (f == null) return;

            // Only one controller is attached to the form at a time; the old one is disposed
            // before a new one is built.
            if (m_fsController != null) m_fsController.Dispose();
            // A maximized form is brought back to Normal before the controller takes it over.
            f.WindowState = FormWindowState.Normal;

            //put the toolbar to the window
            ChangeToolbarPosition(CloudAdminCommon.Access.ConfigDataAccessor.LayoutSettings.ToolbarPositionWindow);

            // The bar's buttons route back into this control. Close disconnects, minimize
            // minimizes the form, and toggle and title double-click call the client's
            // LeaveFullScreen.
            m_fsController = new FullscreenController(f);
            m_fsController.Bar.IconImage = m_DockControl.TabImage;
            m_fsController.Bar.CloseClicked += Bar_CloseClicked;
            m_fsController.Bar.MinimizeClicked += Bar_MinimizeClicked;
            m_fsController.Bar.ToggleFullscreenClicked += Bar_ToggleFullscreenClicked;
            m_fsController.Bar.TitleDoubleClicked += m_fsController_TitleDoubleClicked;
            m_fsController.Bar.ContextMenuStrip = contextMenuStrip1;

            //if the client control is multimonitor -> fix the fullscreen-bounds.
            if (!(m_ConnectionParameter.ConnPlace == ConnectionPlace.Web)
                && m_clientCtrl is IClientControlMultiMonitor
                && ((IClientControlMultiMonitor)m_clientCtrl).MultiMonitor)
            {
                // For multi-monitor clients outside the Web place, the remote monitor bounds are
                // grown by one pixel each way. For example, 3840x1080 at (0,0) becomes 3841x1081.
                this.m_MultiMonBounds = ((IClientControlMultiMonitor)m_clientCtrl).RemoteMonitorBounds;
                this.m_MultiMonBounds = new Rectangle(m_MultiMonBounds.Location,
                    new Size(m_MultiMonBounds.Width + 1, m_MultiMonBounds.Height + 1));
            }

            // Passed on even when it is still Rectangle.Empty.
            m_fsController.MultiMonBounds = this.m_MultiMonBounds;
            m_span = span;
            // Captured now, so that a settings change before the tick fires has no effect on this
            // request.
            m_onlyWorkArea = CloudAdminCommon.Access.ConfigDataAccessor.ConnectionSettings.ShowLocalTaskbarFullscreen;
            // The actual switch happens in m_GoFullscreenTimer_Tick.
            m_GoFullscreenTimer.Start();
        }

        private void LeaveFullscreenOrSpan()
        {
            // Restore runs only when a controller exists and reports fullscreen. The flag, the
            // toolbar position and the button states are reset in every case.
            if (m_fsController != null && m_fsController.IsFullscreen)
            {
                //restore old state
                m_fsController.Restore();
            }

            m_FullscreenActive = false;

            //put the toolbar back to the tab
            ChangeToolbarPosition(CloudAdminCommon.Access.ConfigDataAccessor.LayoutSettings.ToolbarPositionTab);

            // Re-applies the item-type-specific properties button, because fullscreen may have
            // been left for a quick-connect or link item.
            TogglePropertiesAddConnectionButton();
        }

        private void TogglePropertiesAddConnectionButton()
        {
            // Quick connects, help links and web links are not stored connection items, so the
            // properties button turns into "add to connections".
            if (m_ConnectionParameter.BaseItem.ItemId == ConnectionManager.ID_FOR_QUICKCONNECT
                || m_ConnectionParameter.BaseItem.ItemId == ConnectionManager.ID_FOR_INTERNAL_HELPLINKS
                || m_ConnectionParameter.BaseItem.ItemId == ConnectionManager.ID_FOR_INTERNAL_WEBLINKS)
            {
                btnProperties.Image = CloudAdminResources.Images.server_add16;
                btnProperties.Text = Resources.Connection_MenuExtension_AddQCToConnections;
                propertiesToolStripMenuItem.Image = btnProperties.Image;
                propertiesToolStripMenuItem.Text = btnProperties.Text;

                // Help and web links also lose properties, recording, fullscreen and span. Quick
                // connects keep them, so that they can be saved.
                if (m_ConnectionParameter.BaseItem.ItemId != ConnectionManager.ID_FOR_QUICKCONNECT)
                {
                    btnProperties.Enabled = false;
                    propertiesToolStripMenuItem.Enabled = false;
                    btnRecord.Enabled = false;
                    startRecordingToolStripMenuItem.Enabled = false;
                    btnFullscreen.Enabled = false;
                    fullscreenToolStripMenuItem.Enabled = false;
                    btnSpan.Enabled = false;
                    spanAcrossAllMonitorsToolStripMenuItem.Enabled = false;
                }

                // Without the "_Edit_" right on the item, the add button stays disabled even for a
                // quick connect.
                if (!DataAccessor.SecurityItemIsAllowedForIdent(m_ConnectionParameter.BaseItem.ItemId, "_Edit_"))
                {
                    btnProperties.Enabled = false;
                    propertiesToolStripMenuItem.Enabled = false;
                }
            }
            else
            {
                // An empty item id disables only the toolbar button here. FixAdminMenu disables
                // the matching menu item.
                if (m_ConnectionParameter.BaseItem.ItemId.Equals(Guid.Empty))
                {
                    btnProperties.Enabled = false;
                }
                btnProperties.Image = CloudAdminResources.Images.preferences16;
                btnProperties.Text = Resources.Connection_MenuExtension_Properties;
                propertiesToolStripMenuItem.Image = btnProperties.Image;
                propertiesToolStripMenuItem.Text = btnProperties.Text;
            }

            // This step can only disable recording, for every item type. Recording is switched on
            // in FixAdminMenu.
            if (CloudAdminCommon.Access.ConfigDataAccessor.NoVideoRecording || !CloudAdminCommon.Access.DataAccessor.SecurityItemIsAllowedForIdent(SecurityIdents.RecordVideos))
            {
                btnRecord.Enabled = false;
                startRecordingToolStripMenuItem.Enabled = false;
            }
        }

        /// <summary>
        /// Asks the client to leave fullscreen rather than restoring the form here.
        /// </summary>
        void Bar_ToggleFullscreenClicked(object sender, EventArgs e)
        {
            m_clientCtrl.LeaveFullScreen();
        }

        /// <summary>
        /// Double-clicking the bar title behaves like the toggle button.
        /// </summary>
        void m_fsController_TitleDoubleClicked(object sender, EventArgs e)
        {
            m_clientCtrl.LeaveFullScreen();
        }

        /// <summary>
        /// Minimizes the floating form that the fullscreen bar belongs to.
        /// </summary>
        private void Bar_MinimizeClicked(object sender, EventArgs e)
        {
            m_DockControl.GetFloatingForm().WindowState = FormWindowState.Minimized;
        }

        /// <summary>
        /// Goes through ConnectionManager so the disconnect follows the same path as the Disconnect
        /// button.
        /// </summary>
        private void Bar_CloseClicked(object sender, EventArgs e)
        {
            CloudAdminCommon.Access.ConnectionManagerAccessor.ConnectionManager.Disconnect(this);
        }

        /// <summary>
        /// Sets the controls icon.
        /// </summary>
        /// <param name="icon">the icon to use.</param>
        private void SetIcon(Icon icon)
        {
            // The tab image comes from the icon's own bitmap.
            m_DockControl.TabImage = icon.ToBitmap();
            m_Icon = icon;
        }

        /// <summary>
        /// Sets the controls icon.
        /// </summary>
        /// <param name="icon">the icon to use.</param>
        private void SetIcon(IconParams icon)
        {
            // Uses the 16-pixel icon, while the constructor uses the 32-pixel icon from
            // IconParams.
            m_DockControl.TabImage = icon.GetImage16();
            m_Icon = icon.GetIcon16();
        }

        #endregion

        #region IFloatExtension implementation

        /// <summary>
        /// The icon that will be displayed in floating window.
        /// </summary>
        public Icon FloatWindowIcon
        {
            get
            {
                // Read by the floating-window code and set on the floating form in
                // m_DockControl_DockSituationChanged.
                return m_Icon;
            }
        }

        #endregion

        /// <summary>
        /// Brings the toolbar to the specified position (tab, window or off).
        /// </summary>
        /// <param name="toolbarPosition"></param>
        public void ChangeToolbarPosition(ToolbarPosition toolbarPosition)
        {
            // Window docks the toolbar at the bottom (used in fullscreen), Tab docks it at the
            // top, and Off hides and disables it. Any other value leaves the strip unchanged.
            switch (toolbarPosition)
            {
                case ToolbarPosition.Off:
                    {
                        toolStripMain.Dock = DockStyle.None;
                        toolStripMain.Visible = false;
                        toolStripMain.Enabled = false;
                        break;
                    }
                case ToolbarPosition.Window:
                    {
                        toolStripMain.Dock = DockStyle.Bottom;
                        toolStripMain.Visible = true;
                        toolStripMain.Enabled = true;
                        break;
                    }
                case ToolbarPosition.Tab:
                    {
                        toolStripMain.Dock = DockStyle.Top;
                        toolStripMain.Visible = true;
                        toolStripMain.Enabled = true;
                        break;
                    }
            }
        }

        private void FixToolstrip()
        {
            // Kept as a separate entry point, used by both the constructor and OnConnected.
            TogglePropertiesAddConnectionButton();
        }

        private void FixAdminMenu()
        {
            // Credentials count as present when CredentialsParameter is set. Connect fills it
            // through CredArgumentsParser, which is why OnConnected calls this method again.
            var loggedin = m_ConnectionParameter.CredentialsParameter != null;
            var menu = DataAccessor.SecurityItemIsAllowedForIdent(m_ConnectionParameter.BaseItem.ItemId, SecurityIdents.AdministrationMenu);
            // The single RebootAll right governs both restart and shutdown.
            var restart = DataAccessor.SecurityItemIsAllowedForIdent(m_ConnectionParameter.BaseItem.ItemId, SecurityIdents.RebootAll);
            var qc = m_ConnectionParameter.BaseItem.ItemId == ConnectionManager.ID_FOR_QUICKCONNECT;

            // With an empty item id there is nothing stored to show properties for.
            if (m_ConnectionParameter.BaseItem.ItemId.Equals(System.Guid.Empty))
            {
                propertiesToolStripMenuItem.Enabled = false;
            }

            // The administration menu needs both the AdministrationMenu right on the item and
            // credentials.
            toolStripButtonAdministration.Enabled = menu && loggedin;
            administrationToolStripMenuItem.Enabled = menu && loggedin;

            // Restart and shutdown also need a stored item, so quick connects never get them. For
            // example, restart=true, qc=false and loggedin=true enables them; qc=true disables
            // them whatever the rights.
            toolStripMenuItemRestart.Enabled = (restart && !qc) && loggedin;
            restartToolStripMenuItem.Enabled = (restart && !qc) && loggedin;
            toolStripMenuItemShutdown.Enabled = (restart && !qc) && loggedin;
            shutdownToolStripMenuItem.Enabled = (restart && !qc) && loggedin;

            // Log-off and send-message need no extra right, only a non-quick-connect item with
            // credentials.
            toolStripMenuItemLogOffAllUsers.Enabled = !qc && loggedin;
            logOffAllToolStripMenuItem.Enabled = !qc && loggedin;

            toolStripMenuItemSendMessageAllUsers.Enabled = !qc && loggedin;
            sendMessageAllToolStripMenuItem.Enabled = !qc && loggedin;

            // Recording needs the RecordVideos right and must not be switched off by
            // NoVideoRecording. This sets Enabled in both directions.
            var rec = CloudAdminCommon.Access.DataAccessor.SecurityItemIsAllowedForIdent(SecurityIdents.RecordVideos) && !CloudAdminCommon.Access.ConfigDataAccessor.NoVideoRecording;

            btnRecord.Enabled = rec;
            startRecordingToolStripMenuItem.Enabled = rec;
        }

        /// <summary>
        /// Returns the monitor configured for the connection or the monitor the control is on,
        /// or the primary on failure.
        /// </summary>
        /// <returns></returns>
        private System.Windows.Forms.Screen GetScreen()
        {
            // s stays null when MonitorId is negative or out of range. For example, MonitorId 2
            // with two monitors fails the check 2 > 2, so the screen containing this control is
            // used.
            Screen s = null;

            try
            {
                if (this.m_ConnectionParameter.MonitorId > -1
                    && Screen.AllScreens.Length > this.m_ConnectionParameter.MonitorId)
                {
                    s = Screen.AllScreens[this.m_ConnectionParameter.MonitorId];
                }

                if (s == null)
                {
                    s = Screen.FromControl(this);
                }
            }
            catch (Exception)
            {
                // On any exception the primary screen is used. If no screen reports Primary, null
                // is returned.
                foreach (Screen scr in Screen.AllScreens)
                {
                    if (scr.Primary)
                    {
                        s = scr;
                        break;
                    }
                }
            }

            return s;
        }

        /// <summary>
        /// Returns the monitor that the client is mainly reaching on.
        /// </summary>
        /// <returns></returns>
        private System.Windows.Forms.Screen GetCurrentScreen()
        {
            // Screen.FromControl returns the monitor that holds the largest part of this control.
            return Screen.FromControl(this);
        }

        /// <summary>
        /// Creates the client control.
        /// </summary>
        private void InitializeClientCtrl()
        {
            // The plugin for the protocol supplies the session control. It must also be a Control,
            // because it is cast for layout, focus and capture.
            m_clientCtrl = PlugInAccessor.GetConnectionControl(m_ConnectionParameter.Protocol);
            ((Control)m_clientCtrl).Dock = DockStyle.Fill;
            ((Control)m_clientCtrl).Location = new System.Drawing.Point(0, this.toolStripMain.Bottom);
            ((Control)m_clientCtrl).Size = new System.Drawing.Size(513, 471);
            ((Control)m_clientCtrl).Name = "clientCtrl";
            ((Control)m_clientCtrl).TabIndex = 0;
            // These subscriptions are what drive connect sizing, delayed close, fullscreen,
            // minimize and confirmed close.
            m_clientCtrl.OnConnected += new ClientEventHandlerDelegate(clientCtrl_OnConnected);
            m_clientCtrl.OnDisconnected += new ClientEventHandlerDelegate(clientCtrl_OnDisconnected);
            m_clientCtrl.OnRequestLeaveFullScreen += new ClientEventHandlerDelegate(clientCtrl_OnRequestLeaveFullScreen);
            m_clientCtrl.OnRequestGoFullScreen += new ClientEventHandlerDelegate(clientCtrl_OnRequestGoFullScreen);
            m_clientCtrl.OnRequestContainerMinimize += new ClientEventHandlerDelegate(clientCtrl_OnRequestContainerMinimize);
            m_clientCtrl.OnConfirmClose += new ClientEventHandlerDelegate(clientCtrl_OnConfirmClose);

            // Login completion is optional, so only clients implementing
            // IClientControlLoginCompleted raise it.
            if (m_clientCtrl is IClientControlLoginCompleted)
            {
                ((IClientControlLoginCompleted)m_clientCtrl).OnLoginCompleted += new ClientEventHandlerDelegate(clientCtrl_OnLoginCompleted);
            }

            // WinForms docks the last control in Controls first. Re-adding the toolbar after the
            // client puts the toolbar first in docking order, so the Fill client takes only the
            // remaining area.
            this.Controls.Remove(this.toolStripMain);
            this.Controls.Add(((Control)m_clientCtrl));

            //add items for the desktop toolbar
            List<ToolStripItem> tbItems = m_clientCtrl.AdministrationToolbarMenuItems;
            // Plugin toolbar items go after the designer items; a null list adds nothing.
            if (tbItems != null)
            {
                foreach (ToolStripItem tsItem in tbItems)
                {
                    toolStripMain.Items.Add(tsItem);
                }
            }

            //add items for the desktop context menu
            List<ToolStripItem> cmItems = m_clientCtrl.AdministrationContextMenuItems;
            // Plugin context items are appended the same way, after the built-in entries.
            if (cmItems != null)
            {
                foreach (ToolStripItem tsItem in cmItems)
                {
                    contextMenuStrip1.Items.Add(tsItem);
                }
            }

            this.Controls.Add(this.toolStripMain);
        }

        #region Events ConnectionControl - ContainerControl

        /// <summary>
        /// Called when the container is closing.
        /// </summary>
        private void ConnectionDockContent_Closing(object sender, DockControlClosingEventArgs e)
        {
            // The timers are stopped so that no thumbnail or activation tick reaches the container
            // after close.
            this.Leave -= new EventHandler(m_DockControl_Leave);
            m_DocumentActivatedTimer.Stop();
            m_RefreshThumbnailTimer.Stop();

            // Removes the floating-form handlers that m_DockControl_DockSituationChanged added.
            if (m_DockControl.DockSituation == DockSituation.Floating
                && m_DockControl.GetFloatingForm() != null)
            {
                m_DockControl.GetFloatingForm().Resize -= FloatWindow_Resize;
                m_DockControl.GetFloatingForm().Activated -= FloatWindow_Activated;
                m_DockControl.GetFloatingForm().Deactivate -= FloatWindow_Deactivate;
            }

            // Closing during a recording disposes the recorder without showing the save dialog.
            if (m_IsRecording)
            {
                recorder.Dispose();
                m_IsRecording = false;
            }

            // The container is notified once, then the closing and thumbnail delegates are
            // cleared, so that a later tick or a second Closing notifies nothing.
            if (m_DocumentClosing != null)
            {
                m_DocumentClosing(this);
                m_DocumentRefreshThumbnail = null;
                m_DocumentClosing = null;
            }
        }

        /// <summary>
        /// Activates the document when the floating form comes back from minimized. Minimized to
        /// Maximized or Normal activates it; Normal to Maximized does not.
        /// </summary>
        private void FloatWindow_Resize(object sender, EventArgs e)
        {
            var f = (Form)sender;

            if (m_lastFloatWindowState != f.WindowState)
            {
                if (m_lastFloatWindowState == FormWindowState.Minimized)
                {
                    if (f.WindowState == FormWindowState.Maximized || f.WindowState == FormWindowState.Normal)
                    {
                        m_DockControl.Activate();
                    }
                }
            }

            // Updated on every resize, so the comparison always looks at the state just before
            // this one.
            m_lastFloatWindowState = f.WindowState;
        }

        /// <summary>
        /// DocumentActivated is raised at once. A thumbnail refresh follows 100 ms later, and
        /// periodic refreshes start only when ThumbnailRefreshInterval is above zero.
        /// </summary>
        private void FloatWindow_Activated(object sender, EventArgs e)
        {
            if (this.m_DocumentActivated != null)
            {
                this.m_DocumentActivated(this);
            }

            m_DocumentActivatedTimer.Interval = 100;
            m_DocumentActivatedTimer.Start();

            if (CloudAdminCommon.Access.ConfigDataAccessor.ConnectionSettings.ThumbnailRefreshInterval > 0)
            {
                m_RefreshThumbnailTimer.Interval = CloudAdminCommon.Access.ConfigDataAccessor.ConnectionSettings.ThumbnailRefreshInterval;
                m_RefreshThumbnailTimer.Start();
            }
        }

        /// <summary>
        /// Stops both timers. It sends one last thumbnail only if the window is still visible,
        /// floating and not minimized, so that the preview shows the state at deactivation.
        /// </summary>
        private void FloatWindow_Deactivate(object sender, EventArgs e)
        {
            this.m_DocumentActivatedTimer.Stop();
            this.m_RefreshThumbnailTimer.Stop();

            if (m_DockControl.Visible
                && m_DockControl.DockSituation == DockSituation.Floating
                && m_DockControl.GetFloatingForm() != null
                   && m_DockControl.GetFloatingForm().WindowState != FormWindowState.Minimized
                && this.m_DocumentRefreshThumbnail != null)
            {
                this.m_DocumentRefreshThumbnail(this);
            }
        }

        /// <summary>
        /// The signature used to marshal CloseDockControl onto the UI thread.
        /// </summary>
        private delegate void CloseDockControlCB();
        private void OnCloseTimedEvent(Object myObject, EventArgs myEventArgs)
        {
            // Stops the timer and closes the dock control directly.
            m_CloseTimer.Stop();
            m_DockControl.Close();
        }

        /// <summary>
        /// Runs on a thread-pool thread. The timer is stopped first so that the 1 ms interval does
        /// not raise Elapsed again.
        /// </summary>
        void m_CloseTimer_Elapsed(object sender, ElapsedEventArgs e)
        {
            m_CloseTimer.Stop();
            CloseDockControl();
        }

        /// <summary>
        /// When called off the UI thread it invokes itself through this control and then takes the
        /// else branch on the UI thread. Exceptions from Invoke, such as a destroyed handle, are
        /// swallowed.
        /// </summary>
        private void CloseDockControl()
        {
            if (m_DockControl.InvokeRequired)
            {
                try
                {
                    this.Invoke(new CloseDockControlCB(CloseDockControl));
                }
                catch (Exception)
                {
                }
            }
            else
            {
                m_DockControl.Close();
            }
        }

        /// <summary>
        /// One-shot: it stops the timer before it activates the dock control.
        /// </summary>
        private void OnActivateTimedEvent(Object myObject, EventArgs myEventArgs)
        {
            m_ActivateTimer.Stop();
            m_DockControl.Activate();
        }

        /// <summary>
        /// The periodic refresh fires only while visible and either docked as a document whose
        /// top-level window holds focus, or floating and not minimized.
        /// </summary>
        private void OnRefreshThumbnailTimedEvent(Object myObject, EventArgs myEventArgs)
        {
            if (m_DockControl.Visible
                && ((m_DockControl.DockSituation == DockSituation.Document
                && m_DockControl.TopLevelControl.ContainsFocus) || (
                    m_DockControl.DockSituation == DockSituation.Floating
                    && m_DockControl.GetFloatingForm() != null
                    && m_DockControl.GetFloatingForm().WindowState != FormWindowState.Minimized)))
            {
                if (this.m_DocumentRefreshThumbnail != null)
                {
                    this.m_DocumentRefreshThumbnail(this);
                }
            }
        }

        /// <summary>
        /// The one-shot refresh after activation. Unlike the periodic refresh, a docked document
        /// does not need to hold focus here.
        /// </summary>
        private void OnDocumentActivatedTimer(Object myObject, EventArgs myEventArgs)
        {
            m_DocumentActivatedTimer.Stop();

            if (m_DockControl.Visible
                && (m_DockControl.DockSituation == DockSituation.Document || (
                    m_DockControl.DockSituation == DockSituation.Floating
                    && m_DockControl.GetFloatingForm() != null
                    && m_DockControl.GetFloatingForm().WindowState != FormWindowState.Minimized)))
            {
                Application.DoEvents(); //sinonst gibts einen kurzen weißen aufblitzer
                if (this.m_DocumentRefreshThumbnail != null)
                {
                    this.m_DocumentRefreshThumbnail(this);
                }
            }
        }

        /// <summary>
        /// A client that can reconnect and has CloseOnDisconnect false keeps the tab open, and the
        /// container is not told about the disconnect.
        /// </summary>
        private void clientCtrl_OnDisconnected()
        {
            if (this.m_clientCtrl is IClientControlReconnect
                && !((IClientControlReconnect)this.m_clientCtrl).CloseOnDisconnect)
            {
                return;
            }

            // The close is deferred to the close timer, so the dock control is closed outside this
            // client callback.
            this.m_CloseTimer.Start();

            if (this.m_OnDisconnected != null)
            {
                this.m_OnDisconnected(this);
            }
        }

        /// <summary>
        /// Builds a hotkey text from the Hotkey2Shift and Hotkey2Char keys of the WFClient section
        /// in an INI file under the user's application-data folder. When both keys are missing the
        /// result is " + ".
        /// </summary>
        private string GetICACloseHotkey()
        {
            string inifile = System.IO.Path.Combine(
            System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData),
                @"ICAClient\APPSRV.INI");

            StringBuilder sbCloseKey = new StringBuilder(255);
            // The buffer's capacity of 255 is passed as its size, so longer values are cut off.
            uint i = GetPrivateProfileString("WFClient", "Hotkey2Char", "", sbCloseKey, (uint)sbCloseKey.Capacity, inifile);

            StringBuilder sbShift = new StringBuilder(255);
            GetPrivateProfileString("WFClient", "Hotkey2Shift", "", sbShift, (uint)sbShift.Capacity, inifile);

            return sbShift.ToString() + " + " + sbCloseKey.ToString();
        }

        /// <summary>
        /// A client request always means plain fullscreen, never span.
        /// </summary>
        private void clientCtrl_OnRequestGoFullScreen()
        {
            MakeFullscreenOrSpan(false);
        }

        /// <summary>
        /// Restores the form, resets the toolbar and resets the button states.
        /// </summary>
        private void clientCtrl_OnRequestLeaveFullScreen()
        {
            LeaveFullscreenOrSpan();
        }

        /// <summary>
        /// Later login completions, for example after a reconnect in the same control, are ignored.
        /// </summary>
        private void clientCtrl_OnLoginCompleted()
        {
            if (!m_OnLoginCompletedFirst)
            {
                m_OnLoginCompletedFirst = true;

                if (this.m_OnLoginCompleted != null)
                {
                    this.m_OnLoginCompleted(this);
                }
            }
        }

        /// <summary>
        /// Notifies the container, re-applies permissions now that credentials are known, resizes a
        /// floating form, and finally schedules thumbnail refreshes.
        /// </summary>
        private void clientCtrl_OnConnected()
        {
            if (this.m_OnConnected != null)
            {
                this.m_OnConnected(this);
            }

            FixToolstrip();

            FixAdminMenu();

            // Only floating windows are positioned and sized; docked tabs go straight to the
            // thumbnail refresh.
            if (m_DockControl.DockSituation == DockSituation.Floating)
            {
                Screen s = GetScreen();
                IClientControlMultiMonitor clientMultMon = null;

                if (m_clientCtrl is IClientControlMultiMonitor)
                {
                    clientMultMon = (IClientControlMultiMonitor)m_clientCtrl;
                }

                bool dontSetLocation = false;

                // A reconnecting client that asks to keep its position suppresses the location and
                // size changes below. UseCustomSize still applies.
                if (m_clientCtrl is IClientControlReconnect && ((IClientControlReconnect)m_clientCtrl).ConnectUsingExistingPosition)
                {
                    dontSetLocation = true;
                }

                // An ICA multi-monitor session outside the Web place moves the form to the
                // top-left corner of the remote monitor bounds.
                if (m_ConnectionParameter.Protocol == ConnectionProtocols.ICA
                    && m_ConnectionParameter.ConnPlace != ConnectionPlace.Web
                    && clientMultMon != null
                    && clientMultMon.MultiMonitor)
                {
                    m_MultiMonBounds = ((IClientControlMultiMonitor)m_clientCtrl).RemoteMonitorBounds;

                    Form f = clientMultMon.FindForm();
                    System.Drawing.Point oldPos = new System.Drawing.Point(m_MultiMonBounds.Left, m_MultiMonBounds.Top);

                    if (!oldPos.Equals(f.Location) && !dontSetLocation) f.Location = oldPos;

                    System.Drawing.Size width = new System.Drawing.Size(Math.Abs(m_MultiMonBounds.Left) + m_MultiMonBounds.Right + 1,
                        Math.Abs(m_MultiMonBounds.Top) + m_MultiMonBounds.Bottom + 1);

                    width.Equals(f.Size);
                }

                // MonitorId -2 requests spanning all monitors. Any other value sizes the form to
                // the desktop on one monitor.
                if (m_ConnectionParameter.MonitorId != -2)
                {
                    Size NewFloatSize;

                    if (m_ConnectionParameter.Protocol == ConnectionProtocols.ICA
                        && m_ConnectionParameter.ConnPlace != ConnectionPlace.Web
                        && clientMultMon != null
                        && clientMultMon.MultiMonitor)
                    {
                        // The multi-monitor bounds gain one pixel, plus the toolbar height when
                        // the tab toolbar is not Off. For example, 3840x1080 with a 25-pixel
                        // toolbar gives a client size of 3841x1106.
                        NewFloatSize = new Size(m_MultiMonBounds.Width + 1, m_MultiMonBounds.Height + 1 +
                             (CloudAdminCommon.Access.ConfigDataAccessor.LayoutSettings.ToolbarPositionTab != ToolbarPosition.Off ? toolStripMain.Height : 0));
                    }
                    else
                    {
                        // The single-desktop size comes from the client. For example, 1280x720
                        // with a 25-pixel toolbar gives 1280x745.
                        NewFloatSize = new Size(this.m_clientCtrl.DesktopWidth, this.m_clientCtrl.DesktopHeight +
                             (CloudAdminCommon.Access.ConfigDataAccessor.LayoutSettings.ToolbarPositionTab != ToolbarPosition.Off ? toolStripMain.Height : 0));
                    }

                    // The client size is applied only when it differs and neither DoNotSetLocation
                    // nor the reconnect flag forbids moving.
                    if (!NewFloatSize.Equals(m_DockControl.GetFloatingForm().ClientSize)
                        && !this.ConnectionParameter.DoNotSetLocation
                        && !dontSetLocation)
                    {
                        m_DockControl.GetFloatingForm().ClientSize = NewFloatSize;
                    }

                    // A custom size is applied after the computed size and ignores both
                    // suppression flags.
                    if (m_ConnectionParameter.UseCustomSize)
                    {
                        m_DockControl.GetFloatingForm().ClientSize = new Size(this.m_ConnectionParameter.DisplayProperties.ResolutionX, this.m_ConnectionParameter.DisplayProperties.ResolutionY);
                    }

                    Size newSize;
                    System.Drawing.Point newLocation;

                    // Local sessions are placed at the origin of the working area or of the full
                    // bounds, and clamped to that area. For example, a 2000x1200 form on a
                    // 1920x1040 working area becomes 1920x1040.
                    if (m_ConnectionParameter.ConnPlace == ConnectionPlace.Local)
                    {
                        if (CloudAdminCommon.Access.ConfigDataAccessor.ConnectionSettings.ShowLocalTaskbarFullscreen)
                        {
                            newLocation = new System.Drawing.Point(s.WorkingArea.X, s.WorkingArea.Y);

                            if (m_ConnectionParameter.Protocol == ConnectionProtocols.ICA && clientMultMon != null
                                && clientMultMon.MultiMonitor)
                            {
                                // ICA multi-monitor sessions take the remote bounds unclamped.
                                newSize = new Size(this.m_MultiMonBounds.Width, m_MultiMonBounds.Height);
                            }
                            else
                            {
                                newSize = new Size(
                                    Math.Min(m_DockControl.GetFloatingForm().Size.Width, s.WorkingArea.Width),
                                    Math.Min(m_DockControl.GetFloatingForm().Size.Height, s.WorkingArea.Height));
                            }
                        }
                        else
                        {
                            newLocation = new System.Drawing.Point(s.Bounds.X, s.Bounds.Y);

                            if (m_ConnectionParameter.Protocol == ConnectionProtocols.ICA && clientMultMon != null
                                && clientMultMon.MultiMonitor)
                            {
                                newSize = new Size(this.m_MultiMonBounds.Width, m_MultiMonBounds.Height);
                            }
                            else
                            {
                                newSize = new Size(
                                    Math.Min(m_DockControl.GetFloatingForm().Size.Width, s.Bounds.Width),
                                    Math.Min(m_DockControl.GetFloatingForm().Size.Height, s.Bounds.Height));
                            }
                        }
                    }
                    else
                    {
                        // Every non-local place uses the working area, whatever the taskbar
                        // setting.
                        newLocation = new System.Drawing.Point(s.WorkingArea.X, s.WorkingArea.Y);
                        newSize = new Size(
                            Math.Min(m_DockControl.GetFloatingForm().Size.Width, s.WorkingArea.Width),
                            Math.Min(m_DockControl.GetFloatingForm().Size.Height, s.WorkingArea.Height));
                    }

                    // The location changes only when allowed by both flags and when it actually
                    // differs.
                    if (!(this.ConnectionParameter.DoNotSetLocation)
                        && !newLocation.Equals(m_DockControl.GetFloatingForm().Location)
                        && !dontSetLocation)
                    {
                        m_DockControl.GetFloatingForm().Location = newLocation;
                    }

                    // The size change is blocked only by the reconnect flag. DoNotSetLocation does
                    // not stop it.
                    if (!newSize.Equals(m_DockControl.GetFloatingForm().Size)
                    && !dontSetLocation)
                    {
                        m_DockControl.GetFloatingForm().Size = newSize;
                    }
                }
                else
                {
                    //span across all monitors
                    SpanAcrossScreens(m_ConnectionParameter.MonitorId);
                }
            }
            // DoNotSetLocation applies to one connect only; it is cleared here so later connects
            // place the window again.
            this.ConnectionParameter.DoNotSetLocation = false;

            //refresh thumbnail
            if (this.m_DocumentRefreshThumbnail != null)
            {
                // Docked or floating, the container gets an immediate thumbnail once connected.
                this.m_DocumentRefreshThumbnail(this);
            }

            // The delayed refresh reuses the last interval set, or the WinForms default of 100 ms
            // if none has been set.
            m_DocumentActivatedTimer.Start();
        }

        /// <summary>
        /// Only -2 with a symmetric monitor setup spans; any other value does nothing.
        /// </summary>
        private void SpanAcrossScreens(int monitorId)
        {
            //span all monitors, if setup is symetric
            if (monitorId == -2
                && MonitorTools.SymetricMonitorSetup())
            {
                // The form goes fullscreen with span set, which the fullscreen and span toggles
                // then read.
                MakeFullscreenOrSpan(true);
            }
        }

        private void clientCtrl_OnRequestContainerMinimize()
        {
            // Minimizes the floating form on the client's request.
            this.m_DockControl.GetFloatingForm().WindowState = FormWindowState.Minimized;
        }

        private void clientCtrl_OnConfirmClose()
        {
            // Closing here raises Closing, which runs the full cleanup in
            // ConnectionDockContent_Closing.
            m_DockControl.Close();
        }

        private void m_DockControl_DockSituationChanged(object sender, EventArgs e)
        {
            // Each switch to floating sets the form up as a normal taskbar window without an owner
            // and attaches the resize and activation handlers.
            if (m_DockControl.DockSituation == DockSituation.Floating)
            {
                var s = GetScreen();
                var f = m_DockControl.GetFloatingForm();

                if (f != null)
                {
                    f.Icon = this.m_Icon;
                    f.Owner = null;
                    f.WindowState = FormWindowState.Normal;
                    f.FormBorderStyle = FormBorderStyle.Sizable;
                    f.ShowInTaskbar = true;
                    f.Resize += new EventHandler(FloatWindow_Resize);
                    f.Activated += new EventHandler(FloatWindow_Activated);
                    f.Deactivate += new EventHandler(FloatWindow_Deactivate);
                }
            }
            else
            {
                // Returning to docked re-applies the properties button state.
                TogglePropertiesAddConnectionButton();
            }
        }

        /// <summary>
        /// Entering a floating or document tab starts the delayed refresh, plus the periodic
        /// refresh when its interval is above zero.
        /// </summary>
        private void m_DockControl_Enter(object sender, EventArgs e)
        {
            if (m_DockControl.DockSituation == DockSituation.Floating
                || m_DockControl.DockSituation == DockSituation.Document)
            {
                m_DocumentActivatedTimer.Interval = 100;
                m_DocumentActivatedTimer.Start();

                if (CloudAdminCommon.Access.ConfigDataAccessor.ConnectionSettings.ThumbnailRefreshInterval > 0)
                {
                    m_RefreshThumbnailTimer.Interval = CloudAdminCommon.Access.ConfigDataAccessor.ConnectionSettings.ThumbnailRefreshInterval;
                    m_RefreshThumbnailTimer.Start();
                }
            }
        }

        /// <summary>
        /// Leaving the tab stops both thumbnail timers.
        /// </summary>
        private void m_DockControl_Leave(object sender, EventArgs e)
        {
            this.m_DocumentActivatedTimer.Stop();
            this.m_RefreshThumbnailTimer.Stop();
        }

        protected override void WndProc(ref Message m)
        {
            var msg = m.Msg;

            // When a click activates this control while focus is elsewhere, focus moves to the
            // session control. The message is then passed on to base.WndProc as usual.
            if (msg == WM_MOUSEACTIVATE)
            {
                if (ContainsFocus == false)
                {
                    ((Control)m_clientCtrl).Select();
                    ((Control)m_clientCtrl).Focus();
                }
            }

            base.WndProc(ref m);
        }

        #endregion

        #region IConnectionDocument Members

        /// <summary>
        /// Closes this document.
        /// </summary>
        public void CloseDocument()
        {
            // Goes through Closing, so the timers, recording and container notification are
            // cleaned up.
            m_DockControl.Close();
        }

        /// <summary>
        /// Selects this document.
        /// <para>The document will be shown.</para>
        /// </summary>
        public void SelectDocument()
        {
            //activate only if maximized or normal
            if (m_DockControl.DockSituation == DockSituation.Floating
                && m_DockControl.GetFloatingForm().WindowState == FormWindowState.Minimized)
                m_DockControl.GetFloatingForm().WindowState = FormWindowState.Normal;

            // Floating forms are activated after the 200 ms activate timer; a docked tab is
            // activated at once.
            if (m_DockControl.DockSituation == DockSituation.Floating)
            {
                m_ActivateTimer.Start();
            }
            else m_DockControl.Activate();
        }

        /// <summary>
        /// Connects with the given parameters.
        /// </summary>
        /// <param name="connParams">the parameters for the connection.</param>
        /// <returns></returns>
        public bool Connect(ConnectionParameter connParams)
        {
            // Stores the parameters first. The parser then fills CredentialsParameter before the
            // client connects, and the client's result is returned unchanged.
            m_ConnectionParameter = connParams;
            CredArgumentsParser parser = new CredArgumentsParser();
            parser.ParseConnectionCredentials(connParams);

            return m_clientCtrl.Connect(connParams, connParams.CredentialsParameter);
        }

        /// <summary>
        /// Disconnects.
        /// </summary>
        public void Disconnect()
        {
            // Only the client disconnects here. Whether the tab closes depends on the client's
            // OnDisconnected and CloseOnDisconnect.
            this.m_clientCtrl.Disconnect();
        }

        /// <summary>
        /// Returns the width of the connection clients desktop Size.
        /// </summary>
        public int DesktopWidth
        {
            get
            {
                return m_clientCtrl.DesktopWidth;
            }
        }

        /// <summary>
        /// Returns the height of the connection clients desktop Size.
        /// </summary>
        public int DesktopHeight
        {
            get
            {
                return m_clientCtrl.DesktopHeight;
            }
        }

        /// <summary>
        /// Indicated wether the size has been adjusted during autoscale.
        /// </summary>
        public bool SizeAdjusted
        {
            get
            {
                return m_clientCtrl.SizeAdjusted;
            }
        }

        /// <summary>
        /// Indicated the handle of the active session window.
        /// </summary>
        public IntPtr WndHandle
        {
            // Reading Control.Handle creates the client's window handle if it does not exist yet.
            get { return ((Control)m_clientCtrl).Handle; }
        }

        /// <summary>
        /// Used to select this docs window.
        /// </summary>
        public void WndSelect()
        {
            ((Control)m_clientCtrl).Select();
        }

        /// <summary>
        /// Gets or sets the event handler that will be called to notify
        /// container if this tab page is closing.
        /// </summary>
        public DocumentEventHandlerDelegate DocumentClosing
        {
            // The setter replaces rather than adds handlers, so each slot holds only the last
            // delegate assigned. Closing clears this one after raising it.
            get
            {
                return m_DocumentClosing;
            }
            set
            {
                m_DocumentClosing = value;
            }
        }

        /// <summary>
        /// Gets or sets the event handler that will be called to notify
        /// container if this tab page has been activated.
        /// </summary>
        public DocumentEventHandlerDelegate DocumentActivated
        {
            get
            {
                return m_DocumentActivated;
            }
            set
            {
                m_DocumentActivated = value;
            }
        }

        /// <summary>
        /// Gets or sets the event handler that will be called to notify
        /// container about a needed thumbnail refresh.
        /// </summary>
        public DocumentEventHandlerDelegate DocumentRefreshThumbnail
        {
            get
            {
                return m_DocumentRefreshThumbnail;
            }
            set
            {
                m_DocumentRefreshThumbnail = value;
            }
        }

        /// <summary>
        /// Gets or sets the event handler that will be called to notify
        /// container if this tab page got connected.
        /// </summary>
        public DocumentEventHandlerDelegate OnConnected
        {
            get
            {
                return m_OnConnected;
            }
            set
            {
                m_OnConnected = value;
            }
        }

        /// <summary>
        /// Gets or sets the event handler that will be called to notify
        /// container if this tab page got disconnected.
        /// </summary>
        public DocumentEventHandlerDelegate OnDisconnected
        {
            get
            {
                return m_OnDisconnected;
            }
            set
            {
                m_OnDisconnected = value;
            }
        }

        /// <summary>
        /// Raised at most once for each control, guarded by m_OnLoginCompletedFirst.
        /// </summary>
        public DocumentEventHandlerDelegate OnLoginCompleted
        {
            get
            {
                return m_OnLoginCompleted;
            }
            set
            {
                m_OnLoginCompleted = value;
            }
        }

        /// <summary>
        /// Gets or sets the title text for tab page.
        /// </summary>
        public String Title
        {
            // The setter also updates the caption of the floating form while the tab is floating.
            get
            {
                return m_DockControl.TabText;
            }
            set
            {
                m_DockControl.TabText = value;

                if (m_DockControl.DockSituation == DockSituation.Floating)
                {
                    m_DockControl.GetFloatingForm().Text = value;
                }
            }
        }

        /// <summary>
        /// Stored and returned as is.
        /// </summary>
        public string UserName
        {
            get
            {
                return m_UserName;
            }
            set
            {
                m_UserName = value;
            }
        }

        /// <summary>
        /// Gets a reference to the client control.
        /// </summary>
        public IClientControl ClientControl
        {
            // Callers get the live session control, not a wrapper.
            get
            {
                return m_clientCtrl;
            }
        }

        #endregion

        #region Control Events

        /// <summary>
        /// Shared by the toolbar button and the context menu item.
        /// </summary>
        private void btnDisconnect_Click(object sender, EventArgs e)
        {
            CloudAdminCommon.Access.ConnectionManagerAccessor.ConnectionManager.Disconnect(this);
        }

        /// <summary>
        /// Reconnecting is left to ConnectionManager, which receives this document.
        /// </summary>
        private void btnReconnect_Click(object sender, EventArgs e)
        {
            CloudAdminCommon.Access.ConnectionManagerAccessor.ConnectionManager.Reconnect(this);
        }

        /// <summary>
        /// The click leaves fullscreen only when a non-span fullscreen is active. From span or
        /// docked, it floats the tab and asks the client for fullscreen.
        /// </summary>
        private void btnFullscreen_Click(object sender, EventArgs e)
        {
            //toggle
            if (m_DockControl.GetFloatingForm() != null
                && m_fsController != null
                && m_fsController.IsFullscreen == true
                && m_span == false)
            {
                m_clientCtrl.LeaveFullScreen();
                m_FullscreenActive = false;
            }
            else
            {
                m_DockControl.OpenFloating(WindowOpenMethod.OnScreenActivate);
                m_clientCtrl.FullScreen();
                m_FullscreenActive = true;
            }
        }

        /// <summary>
        /// The click leaves directly when a span is active. Otherwise it spans only with more than
        /// one monitor and a symmetric setup, and warns the user if not.
        /// </summary>
        private void btnSpan_Click(object sender, EventArgs e)
        {
            if (m_DockControl.GetFloatingForm() != null
                && m_fsController != null
                && m_fsController.IsFullscreen == true
                && m_span == true)
            {
                LeaveFullscreenOrSpan();
            }
            else
            {
                if (MonitorTools.GetMonitorCount() > 1
                    && MonitorTools.SymetricMonitorSetup())
                {
                    m_DockControl.OpenFloating(WindowOpenMethod.OnScreenActivate);
                    // SpanAcrossScreens(-2) repeats the symmetry check and then calls
                    // MakeFullscreenOrSpan(true).
                    SpanAcrossScreens(-2);
                }
                else
                {
                    CloudAdminAPIAccess.MessagesAccessor.Messages.AddMessage(this, MessageTypes.Warning, Resources.MessageBox_SpanNotPossible);
                }
            }
        }

        private void btnScreenshot_Click(object sender, EventArgs e)
        {
            SaveScreenshot();
        }

        private void SaveScreenshot()
        {
            // Any failure in capture, folder creation or saving becomes one error message.
            try
            {
                var img = ScreenCapture.CaptureWindowNoThumb((Control)this.m_clientCtrl);

                // In clipboard mode no file is written and no dialog is shown.
                if (CloudAdminCommon.Access.ConfigDataAccessor.MediaSettings.CopyScreenshotToClipboard)
                {
                    Clipboard.SetImage(img);
                }
                else
                {
                    string folderPath = string.Empty;

                    // The default folder is "screens" next to the settings file. It is used when
                    // the default is selected or the custom path is empty.
                    if (CloudAdminCommon.Access.ConfigDataAccessor.MediaSettings.DefaultLocationScreenshot
                        || string.IsNullOrEmpty(CloudAdminCommon.Access.ConfigDataAccessor.MediaSettings.CustomLocationScreenshot))
                    {
                        folderPath = Path.Combine(Files.GetDirectoryFromPath(CloudAdminCommon.Access.ConfigDataAccessor.SettingsFilePath), "screens");
                    }
                    else
                    {
                        folderPath = CloudAdminCommon.Access.ConfigDataAccessor.MediaSettings.CustomLocationScreenshot;
                    }

                    // The name is built as screen_, the item text, an underscore and the time as
                    // dd-MM-yy_HH.mm.ss, then .png, and is passed through Files.GetSafePath.
                    var fileName = Files.GetSafePath("screen_" + m_ConnectionParameter.BaseItem.Text + "_" + DateTime.Now.ToString("dd-MM-yy_HH.mm.ss") + ".png");

                    if (!Directory.Exists(folderPath))
                    {
                        Directory.CreateDirectory(folderPath);
                    }

                    var filePath = Path.Combine(folderPath, fileName);

                    img.Save(filePath, ImageFormat.Png);

                    // The optional confirmation dialog is modal and receives both the path and the
                    // image.
                    if (CloudAdminCommon.Access.ConfigDataAccessor.MediaSettings.ShowConfirmationDialog)
                    {
                        var dialog = new ScreenshotVideoSaveDialog();
                        dialog.ScreenshotVideoPath = filePath;
                        dialog.ScreenshotImage = img;
                        dialog.ShowDialog();
                    }
                }
            }
            catch (Exception ex)
            {
                CloudAdminAPIAccess.MessagesAccessor.Messages.AddMessage(this, MessageTypes.Error, Resources.MessageBox_ErrorSavingScreenshot, ex);
            }
        }

        private void btnRecord_Click(object sender, EventArgs e)
        {
            // Starting a recording picks the folder, builds the file name, maps the codec setting
            // and creates the recorder from the client control's screen area.
            if (!m_IsRecording)
            {
                string folder = string.Empty;

                if (CloudAdminCommon.Access.ConfigDataAccessor.MediaSettings.DefaultLocationVideos
                    || string.IsNullOrEmpty(CloudAdminCommon.Access.ConfigDataAccessor.MediaSettings.CustomLocationVideos))
                {
                    // The default folder is "videos" next to the settings file, chosen on the same
                    // rule as for screenshots.
                    folder = Path.Combine(Files.GetDirectoryFromPath(CloudAdminCommon.Access.ConfigDataAccessor.SettingsFilePath), "videos");
                }
                else
                {
                    folder = CloudAdminCommon.Access.ConfigDataAccessor.MediaSettings.CustomLocationVideos;
                }

                // If the folder cannot be created, an error is reported and no recording starts.
                if (!Directory.Exists(folder))
                {
                    try
                    {
                        Directory.CreateDirectory(folder);
                    }
                    catch (Exception ex)
                    {
                        CloudAdminAPIAccess.MessagesAccessor.Messages.AddMessage(this, MessageTypes.Error, Resources.MessageBox_ErrorCreatingDirectory, ex);
                        return;
                    }
                }

                // The name has the same pattern as for screenshots, with a video_ prefix and a
                // .wmv extension.
                string fileName = Files.GetSafePath("video_" + m_ConnectionParameter.BaseItem.Text + "_" + DateTime.Now.ToString("dd-MM-yy_HH.mm.ss") + ".wmv");

                filePath = Path.Combine(folder, fileName);

                FourCC codec;

                // Settings 0 to 6 pick a SharpAvi codec; any other value falls back to Motion
                // JPEG.
                switch (CloudAdminCommon.Access.ConfigDataAccessor.MediaSettings.Codec)
                {
                    case 0:    //divx
                        codec = KnownFourCCs.Codecs.DivX;
                        break;

                    case 1:    //mp42
                        codec = KnownFourCCs.Codecs.MicrosoftMpeg4V2;
                        break;

                    case 2:    //mp43
                        codec = KnownFourCCs.Codecs.MicrosoftMpeg4V3;
                        break;

                    case 3:    //mjpg
                        codec = KnownFourCCs.Codecs.MotionJpeg;
                        break;

                    case 4:    //uncomp
                        codec = KnownFourCCs.Codecs.Uncompressed;
                        break;

                    case 5:    //x264
                        codec = KnownFourCCs.Codecs.X264;
                        break;

                    case 6:    //xvid
                        codec = KnownFourCCs.Codecs.Xvid;
                        break;

                    default:    //mjpg
                        codec = KnownFourCCs.Codecs.MotionJpeg;
                        break;
                }

                RecorderParams rp;
                try
                {
                    // The capture rectangle is read once, from the client control's screen
                    // position and size at start. For example, a control at screen (100,50) sized
                    // 1280x720 gives X=100, Y=50, 1280x720.
                    rp = new RecorderParams(filePath,
                        CloudAdminCommon.Access.ConfigDataAccessor.MediaSettings.FramesPerSecond,
                        codec,
                        CloudAdminCommon.Access.ConfigDataAccessor.MediaSettings.Quality,
                        ((Control)this.m_clientCtrl).PointToScreen(Point.Empty).X,
                        ((Control)this.m_clientCtrl).PointToScreen(Point.Empty).Y,
                        ((Control)this.m_clientCtrl).Size.Width,
                        ((Control)this.m_clientCtrl).Size.Height);
                    recorder = new Recorder(rp);
                    // The state and buttons change only after the recorder was created. On failure
                    // the control stays in the not-recording state.
                    m_IsRecording = true;

                    SwitchVideoRecordItems(true);
                }
                catch (Exception exception)
                {
                    CloudAdminAPIAccess.MessagesAccessor.Messages.AddMessage(this, MessageTypes.Error, "Error recording video", exception);
                }
            }
            else
            {
                // Stopping disposes the recorder, restores the start button and opens a non-modal
                // dialog with the saved path.
                m_IsRecording = false;

                recorder.Dispose();
                SwitchVideoRecordItems(false);

                var dialog = new ScreenshotVideoSaveDialog();
                dialog.ScreenshotVideoPath = filePath;
                dialog.IsVideo = true;
                //guess screen doesn't work here
                dialog.StartPosition = FormStartPosition.CenterScreen;
                dialog.Show();
            }
        }

        private void ToggleRecord()
        {
        }

        /// <summary>
        /// For stored items, the properties dialog opens on the stored record when it can be
        /// loaded, otherwise on the connection's own BaseItem.
        /// </summary>
        private void btnProperties_Click(object sender, EventArgs e)
        {
            CloudAdminAPIInterfaces.IBaseItem item;

            if (m_ConnectionParameter.BaseItem.ItemId != CloudAdminCommon.Access.ConnectionManager.ID_FOR_QUICKCONNECT)
            {
                item = CloudAdminCommonAccess.DataAccessor.BaseItemGet(this.m_ConnectionParameter.BaseItem.ItemId);

                if (item == null)
                {
                    CloudAdminAPIAccess.DesktopAccessor.DesktopInterface.OpenPropertiesDialog(this.m_ConnectionParameter.BaseItem);
                }
                else
                {
                    CloudAdminAPIAccess.DesktopAccessor.DesktopInterface.OpenPropertiesDialog(item);
                }
            }
            else
            {
                // A quick connect is saved as a new item under the node selected in the tree.
                System.Guid selNodeId = CloudAdminAPIAccess.DesktopAccessor.DesktopInterface.SelectedNodeId;

                CloudAdminAPIInterfaces.IBaseItem iParent = CloudAdminCommonAccess.DataAccessor.BaseItemGet(selNodeId);
                // A selected node that exists but is not a connections folder aborts with a
                // warning. A node that cannot be loaded is not rejected.
                if (iParent != null && iParent.NodeTypeId != CloudAdminAPI.BaseIds.NodeTypeIds.FolderConnections)
                {
                    CloudAdminAPIAccess.MessagesAccessor.Messages.AddMessage(this, MessageTypes.Warning, "Quick Connect", Resources.MessageBox_QCConnectionNoFolderSelected);
                    return;
                }

                // The ids are rewritten in place, so this tab and its parameters now belong to the
                // saved item.
                m_ConnectionParameter.BaseItem.ItemId = Guid.NewGuid();
                m_ConnectionParameter.BaseItem.ParentItemId = selNodeId;
                m_ConnectionParameter.BaseItem.ImageId = CloudAdminAPIIds.ImageIds.Connection;
                m_ConnectionParameter.BaseItem.NodeTypeId = CloudAdminAPIIds.NodeTypeIds.Connection;

                // The base item is stored first, then each properties record is keyed by the new
                // ItemId.
                CloudAdminCommonAccess.DataAccessor.BaseItemSet(this.m_ConnectionParameter.BaseItem);

                // Display and connection properties are stored as XML serialized from the
                // session's current parameter objects.
                var pi = new CloudAdminAPIDataObjects.PropertiesItemData()
                {
                    ItemId = m_ConnectionParameter.BaseItem.ItemId,
                    PropertiesId = CloudAdminAPIIds.NodeRolePropertyIds.BaseDisplay,
                    XmlData = CommonHelper.Helper.SerializerFunctions.GetXmlStringForObject(typeof(DisplayProperties), m_ConnectionParameter.DisplayProperties)
                };
                CloudAdminCommonAccess.DataAccessor.PropertiesSet(pi);

                pi = new CloudAdminAPIDataObjects.PropertiesItemData()
                {
                    ItemId = m_ConnectionParameter.BaseItem.ItemId,
                    PropertiesId = CloudAdminAPIIds.NodeRolePropertyIds.ConnectionProperties,
                    XmlData = CommonHelper.Helper.SerializerFunctions.GetXmlStringForObject(typeof(ConnectionProperties), m_ConnectionParameter.ConnectionProperties)
                };
                CloudAdminCommonAccess.DataAccessor.PropertiesSet(pi);

                // A credential assignment is stored only when the credentials come from a stored
                // credentials item. It saves only that item's id.
                if (m_ConnectionParameter.CredentialsParameter != null
                    && m_ConnectionParameter.CredentialsParameter.BaseItem != null)
                {
                    var acProps = new AssignedCredentialsProperties();
                    acProps.CredentialsId = m_ConnectionParameter.CredentialsParameter.BaseItem.ItemId;

                    pi = new CloudAdminAPIDataObjects.PropertiesItemData()
                    {
                        ItemId = m_ConnectionParameter.BaseItem.ItemId,
                        PropertiesId = CloudAdminAPIIds.NodeRolePropertyIds.CredAssignment,
                        XmlData = CommonHelper.Helper.SerializerFunctions.GetXmlStringForObject(typeof(AssignedCredentialsProperties), acProps)
                    };
                    CloudAdminCommonAccess.DataAccessor.PropertiesSet(pi);
                }
                // The parent node's children are refreshed so the new item shows up in the tree.
                CloudAdminAPIAccess.DesktopAccessor.DesktopInterface.RefreshNodeChilds(iParent);

                CloudAdminAPIAccess.MessagesAccessor.Messages.AddMessage(this, MessageTypes.Info, "Quick Connect", Resources.MessageBox_QCConnectionAdded);
            }
        }

        /// <summary>
        /// Double-clicking the toolbar toggles between floating and docked as a document.
        /// </summary>
        private void toolStripMain_DoubleClick(object sender, EventArgs e)
        {
            if (m_DockControl.DockSituation == DockSituation.Floating)
            {
                m_DockControl.OpenDocument(WindowOpenMethod.OnScreenActivate);
            }
            else
            {
                m_DockControl.OpenFloating(WindowOpenMethod.OnScreenActivate);
            }
        }

        /// <summary>
        /// Exposes the shared context menu to the docking framework.
        /// </summary>
        ContextMenuStrip IDockContextMenu.ContextMenuStrip
        {
            get
            {
                return this.contextMenuStrip1;
            }
        }

        private void btnScreenshot_MouseEnter(object sender, EventArgs e)
        {
            // The tooltip goes 26 pixels left of the cursor and 30 pixels above the toolbar for 5
            // seconds. For example, cursor x=150 gives (124,-30).
            var p = toolStripMain.PointToClient(Cursor.Position);

            m_tooltip.Show(((ToolStripButton)sender).Text, toolStripMain, new Point(p.X - 26, -30), 5000);
        }

        private void btnScreenshot_MouseLeave(object sender, EventArgs e)
        {
            // Hides the manual tooltip when the cursor leaves the button.
            m_tooltip.Hide(toolStripMain);
        }

        private void btnRecord_MouseEnter(object sender, EventArgs e)
        {
            // Uses the same placement as the screenshot tooltip, showing whichever start or stop
            // text the button carries.
            var p = toolStripMain.PointToClient(Cursor.Position);

            m_tooltip.Show(((ToolStripButton)sender).Text, toolStripMain, new Point(p.X - 26, -30), 5000);
        }

        private void btnRecord_MouseLeave(object sender, EventArgs e)
        {
            m_tooltip.Hide(toolStripMain);
        }

        private void toolStripMenuItemRestart_Click(object sender, EventArgs e)
        {
            // The last argument is true for restart, as opposed to false for shutdown in the
            // handler below.
            WindowsShutdownRestartHelper.OnShutdownOrRestartServer(new List<Guid>() { m_ConnectionParameter.BaseItem.ItemId }, true, true);
        }

        private void toolStripMenuItemShutdown_Click(object sender, EventArgs e)
        {
            WindowsShutdownRestartHelper.OnShutdownOrRestartServer(new List<Guid>() { m_ConnectionParameter.BaseItem.ItemId }, true, false);
        }

        private void toolStripMenuItemLogOffAllUsers_Click(object sender, EventArgs e)
        {
            // The flag is false here for log-off and true in the send-message handler.
            WindowsShutdownRestartHelper.OnLogOffOrSendMessageAll(new List<IBaseItem>() { this.m_ConnectionParameter.BaseItem }, false);
        }

        private void toolStripMenuItemSendMessageAllUsers_Click(object sender, EventArgs e)
        {
            WindowsShutdownRestartHelper.OnLogOffOrSendMessageAll(new List<IBaseItem>() { this.m_ConnectionParameter.BaseItem }, true);
        }

        private void restartToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Same call as the toolbar restart entry.
            WindowsShutdownRestartHelper.OnShutdownOrRestartServer(new List<Guid>() { m_ConnectionParameter.BaseItem.ItemId }, true, true);
        }

        private void shutdownToolStripMenuItem_Click(object sender, EventArgs e)
        {
            WindowsShutdownRestartHelper.OnShutdownOrRestartServer(new List<Guid>() { m_ConnectionParameter.BaseItem.ItemId }, true, false);
        }

        private void logOffAllToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // The context-menu log-off and message entries call SessionLogOffOrSendMessage with
            // ids. The toolbar entries call OnLogOffOrSendMessageAll with items.
            WindowsShutdownRestartHelper.SessionLogOffOrSendMessage(new List<Guid>() { this.m_ConnectionParameter.BaseItem.ItemId }, false);
        }

        private void sendMessageAllToolStripMenuItem_Click(object sender, EventArgs e)
        {
            WindowsShutdownRestartHelper.SessionLogOffOrSendMessage(new List<Guid>() { this.m_ConnectionParameter.BaseItem.ItemId }, true);
        }

        private void toolStripButtonDuplicate_Click(object sender, EventArgs e)
        {
            // The same ConnectionParameter instance is passed, so both sessions share one
            // parameter object.
            CloudAdminCommonAccess.ConnectionManagerAccessor.ConnectionManager.Connect(ConnectionParameter);
        }

        private void toolStripMenuItemDuplicate_Click(object sender, EventArgs e)
        {
            // Same behaviour as the toolbar duplicate button.
            CloudAdminCommonAccess.ConnectionManagerAccessor.ConnectionManager.Connect(ConnectionParameter);
        }

        #endregion

        #region Component Designer generated code

        /// <summary>
        /// Builds the toolbar and context menu and hooks the click handlers, with toolbar and menu
        /// entries sharing handlers. LoadResources later replaces these images and texts.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ConnectionControl));
            this.toolStripMain = new System.Windows.Forms.ToolStrip();
            this.btnDisconnect = new System.Windows.Forms.ToolStripButton();
            this.btnReconnect = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator9 = new System.Windows.Forms.ToolStripSeparator();
            this.btnFullscreen = new System.Windows.Forms.ToolStripButton();
            this.btnSpan = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator10 = new System.Windows.Forms.ToolStripSeparator();
            this.btnScreenshot = new System.Windows.Forms.ToolStripButton();
            this.btnRecord = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator11 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripButtonAdministration = new System.Windows.Forms.ToolStripDropDownButton();
            this.toolStripMenuItemRestart = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItemShutdown = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripMenuItemLogOffAllUsers = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItemSendMessageAllUsers = new System.Windows.Forms.ToolStripMenuItem();
            this.btnProperties = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.contextMenuStrip1 = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.disconnectToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.reconnectToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator7 = new System.Windows.Forms.ToolStripSeparator();
            this.fullscreenToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.spanAcrossAllMonitorsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator8 = new System.Windows.Forms.ToolStripSeparator();
            this.screenshotToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.startRecordingToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
            this.administrationToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.restartToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.shutdownToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator12 = new System.Windows.Forms.ToolStripSeparator();
            this.logOffAllToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.sendMessageAllToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.propertiesToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.sendCtrlAltDelToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.sendCtrlEscToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator5 = new System.Windows.Forms.ToolStripSeparator();
            this.openChatToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.openFileTransferToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator6 = new System.Windows.Forms.ToolStripSeparator();
            this.autoSizeModeToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.noAutoSizeToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.aspectAutoSizeToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.freeAutoSizeToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.switchMonitorToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.viewOnlyToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.refreshScreenToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItemDuplicate = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripButtonDuplicate = new System.Windows.Forms.ToolStripButton();
            this.toolStripMain.SuspendLayout();
            this.contextMenuStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // toolStripMain
            // 
            this.toolStripMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStripMain.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnDisconnect,
            this.btnReconnect,
            this.toolStripButtonDuplicate,
            this.toolStripSeparator9,
            this.btnFullscreen,
            this.btnSpan,
            this.toolStripSeparator10,
            this.btnScreenshot,
            this.btnRecord,
            this.toolStripSeparator11,
            this.toolStripButtonAdministration,
            this.btnProperties,
            this.toolStripSeparator1});
            this.toolStripMain.Location = new System.Drawing.Point(0, 0);
            this.toolStripMain.Name = "toolStripMain";
            this.toolStripMain.Size = new System.Drawing.Size(996, 25);
            this.toolStripMain.Stretch = true;
            this.toolStripMain.TabIndex = 0;
            this.toolStripMain.Text = "toolStrip1";
            this.toolStripMain.DoubleClick += new System.EventHandler(this.toolStripMain_DoubleClick);
            // 
            // btnDisconnect
            // 
            this.btnDisconnect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnDisconnect.Image = ((System.Drawing.Image)(resources.GetObject("btnDisconnect.Image")));
            this.btnDisconnect.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnDisconnect.Name = "btnDisconnect";
            this.btnDisconnect.Size = new System.Drawing.Size(23, 22);
            this.btnDisconnect.Text = "Disconnect";
            this.btnDisconnect.Click += new System.EventHandler(this.btnDisconnect_Click);
            // 
            // btnReconnect
            // 
            this.btnReconnect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnReconnect.Image = ((System.Drawing.Image)(resources.GetObject("btnReconnect.Image")));
            this.btnReconnect.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnReconnect.Name = "btnReconnect";
            this.btnReconnect.Size = new System.Drawing.Size(23, 22);
            this.btnReconnect.Text = "Reconnect";
            this.btnReconnect.Click += new System.EventHandler(this.btnReconnect_Click);
            // 
            // toolStripSeparator9
            // 
            this.toolStripSeparator9.Name = "toolStripSeparator9";
            this.toolStripSeparator9.Size = new System.Drawing.Size(6, 25);
            // 
            // btnFullscreen
            // 
            this.btnFullscreen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnFullscreen.Image = ((System.Drawing.Image)(resources.GetObject("btnFullscreen.Image")));
            this.btnFullscreen.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnFullscreen.Name = "btnFullscreen";
            this.btnFullscreen.Size = new System.Drawing.Size(23, 22);
            this.btnFullscreen.Text = "Fullscreen";
            this.btnFullscreen.Click += new System.EventHandler(this.btnFullscreen_Click);
            // 
            // btnSpan
            // 
            this.btnSpan.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnSpan.Image = ((System.Drawing.Image)(resources.GetObject("btnSpan.Image")));
            this.btnSpan.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnSpan.Name = "btnSpan";
            this.btnSpan.Size = new System.Drawing.Size(23, 22);
            this.btnSpan.Text = "Span across all monitors";
            this.btnSpan.Click += new System.EventHandler(this.btnSpan_Click);
            // 
            // toolStripSeparator10
            // 
            this.toolStripSeparator10.Name = "toolStripSeparator10";
            this.toolStripSeparator10.Size = new System.Drawing.Size(6, 25);
            // 
            // btnScreenshot
            // 
            this.btnScreenshot.AutoToolTip = false;
            this.btnScreenshot.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnScreenshot.Image = ((System.Drawing.Image)(resources.GetObject("btnScreenshot.Image")));
            this.btnScreenshot.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnScreenshot.Name = "btnScreenshot";
            this.btnScreenshot.Size = new System.Drawing.Size(23, 22);
            this.btnScreenshot.Text = "Screenshot";
            this.btnScreenshot.Click += new System.EventHandler(this.btnScreenshot_Click);
            this.btnScreenshot.MouseEnter += new System.EventHandler(this.btnScreenshot_MouseEnter);
            this.btnScreenshot.MouseLeave += new System.EventHandler(this.btnScreenshot_MouseLeave);
            // 
            // btnRecord
            // 
            this.btnRecord.AutoToolTip = false;
            this.btnRecord.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnRecord.Image = ((System.Drawing.Image)(resources.GetObject("btnRecord.Image")));
            this.btnRecord.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnRecord.Name = "btnRecord";
            this.btnRecord.Size = new System.Drawing.Size(23, 22);
            this.btnRecord.Text = "Start Recording";
            this.btnRecord.Click += new System.EventHandler(this.btnRecord_Click);
            this.btnRecord.MouseEnter += new System.EventHandler(this.btnRecord_MouseEnter);
            this.btnRecord.MouseLeave += new System.EventHandler(this.btnRecord_MouseLeave);
            // 
            // toolStripSeparator11
            // 
            this.toolStripSeparator11.Name = "toolStripSeparator11";
            this.toolStripSeparator11.Size = new System.Drawing.Size(6, 25);
            // 
            // toolStripButtonAdministration
            // 
            this.toolStripButtonAdministration.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonAdministration.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripMenuItemRestart,
            this.toolStripMenuItemShutdown,
            this.toolStripSeparator2,
            this.toolStripMenuItemLogOffAllUsers,
            this.toolStripMenuItemSendMessageAllUsers});
            this.toolStripButtonAdministration.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButtonAdministration.Image")));
            this.toolStripButtonAdministration.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonAdministration.Name = "toolStripButtonAdministration";
            this.toolStripButtonAdministration.Size = new System.Drawing.Size(29, 22);
            this.toolStripButtonAdministration.Text = "Administration";
            // 
            // toolStripMenuItemRestart
            // 
            this.toolStripMenuItemRestart.Name = "toolStripMenuItemRestart";
            this.toolStripMenuItemRestart.Size = new System.Drawing.Size(157, 22);
            this.toolStripMenuItemRestart.Text = "Restart";
            this.toolStripMenuItemRestart.Click += new System.EventHandler(this.toolStripMenuItemRestart_Click);
            // 
            // toolStripMenuItemShutdown
            // 
            this.toolStripMenuItemShutdown.Name = "toolStripMenuItemShutdown";
            this.toolStripMenuItemShutdown.Size = new System.Drawing.Size(157, 22);
            this.toolStripMenuItemShutdown.Text = "Shutdown";
            this.toolStripMenuItemShutdown.Click += new System.EventHandler(this.toolStripMenuItemShutdown_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(154, 6);
            // 
            // toolStripMenuItemLogOffAllUsers
            // 
            this.toolStripMenuItemLogOffAllUsers.Name = "toolStripMenuItemLogOffAllUsers";
            this.toolStripMenuItemLogOffAllUsers.Size = new System.Drawing.Size(157, 22);
            this.toolStripMenuItemLogOffAllUsers.Text = "Log off all users";
            this.toolStripMenuItemLogOffAllUsers.Click += new System.EventHandler(this.toolStripMenuItemLogOffAllUsers_Click);
            // 
            // toolStripMenuItemSendMessageAllUsers
            // 
            this.toolStripMenuItemSendMessageAllUsers.Name = "toolStripMenuItemSendMessageAllUsers";
            this.toolStripMenuItemSendMessageAllUsers.Size = new System.Drawing.Size(157, 22);
            this.toolStripMenuItemSendMessageAllUsers.Text = "Send Message";
            this.toolStripMenuItemSendMessageAllUsers.Click += new System.EventHandler(this.toolStripMenuItemSendMessageAllUsers_Click);
            // 
            // btnProperties
            // 
            this.btnProperties.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnProperties.Image = ((System.Drawing.Image)(resources.GetObject("btnProperties.Image")));
            this.btnProperties.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnProperties.Name = "btnProperties";
            this.btnProperties.Size = new System.Drawing.Size(23, 22);
            this.btnProperties.Text = "Properties";
            this.btnProperties.Click += new System.EventHandler(this.btnProperties_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 25);
            // 
            // contextMenuStrip1
            // 
            this.contextMenuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.disconnectToolStripMenuItem,
            this.reconnectToolStripMenuItem,
            this.toolStripMenuItemDuplicate,
            this.toolStripSeparator7,
            this.fullscreenToolStripMenuItem,
            this.spanAcrossAllMonitorsToolStripMenuItem,
            this.toolStripSeparator8,
            this.screenshotToolStripMenuItem,
            this.startRecordingToolStripMenuItem,
            this.toolStripSeparator4,
            this.administrationToolStripMenuItem,
            this.propertiesToolStripMenuItem,
            this.toolStripSeparator3});
            this.contextMenuStrip1.Name = "contextMenuStrip1";
            this.contextMenuStrip1.Size = new System.Drawing.Size(203, 248);
            // 
            // disconnectToolStripMenuItem
            // 
            this.disconnectToolStripMenuItem.Name = "disconnectToolStripMenuItem";
            this.disconnectToolStripMenuItem.Size = new System.Drawing.Size(202, 22);
            this.disconnectToolStripMenuItem.Text = "Disconnect";
            this.disconnectToolStripMenuItem.Click += new System.EventHandler(this.btnDisconnect_Click);
            // 
            // reconnectToolStripMenuItem
            // 
            this.reconnectToolStripMenuItem.Name = "reconnectToolStripMenuItem";
            this.reconnectToolStripMenuItem.Size = new System.Drawing.Size(202, 22);
            this.reconnectToolStripMenuItem.Text = "Reconnect";
            this.reconnectToolStripMenuItem.Click += new System.EventHandler(this.btnReconnect_Click);
            // 
            // toolStripSeparator7
            // 
            this.toolStripSeparator7.Name = "toolStripSeparator7";
            this.toolStripSeparator7.Size = new System.Drawing.Size(199, 6);
            // 
            // fullscreenToolStripMenuItem
            // 
            this.fullscreenToolStripMenuItem.Name = "fullscreenToolStripMenuItem";
            this.fullscreenToolStripMenuItem.Size = new System.Drawing.Size(202, 22);
            this.fullscreenToolStripMenuItem.Text = "Fullscreen";
            this.fullscreenToolStripMenuItem.Click += new System.EventHandler(this.btnFullscreen_Click);
            // 
            // spanAcrossAllMonitorsToolStripMenuItem
            // 
            this.spanAcrossAllMonitorsToolStripMenuItem.Name = "spanAcrossAllMonitorsToolStripMenuItem";
            this.spanAcrossAllMonitorsToolStripMenuItem.Size = new System.Drawing.Size(202, 22);
            this.spanAcrossAllMonitorsToolStripMenuItem.Text = "Span across all monitors";
            this.spanAcrossAllMonitorsToolStripMenuItem.Click += new System.EventHandler(this.btnSpan_Click);
            // 
            // toolStripSeparator8
            // 
            this.toolStripSeparator8.Name = "toolStripSeparator8";
            this.toolStripSeparator8.Size = new System.Drawing.Size(199, 6);
            // 
            // screenshotToolStripMenuItem
            // 
            this.screenshotToolStripMenuItem.Name = "screenshotToolStripMenuItem";
            this.screenshotToolStripMenuItem.Size = new System.Drawing.Size(202, 22);
            this.screenshotToolStripMenuItem.Text = "Screenshot";
            this.screenshotToolStripMenuItem.Click += new System.EventHandler(this.btnScreenshot_Click);
            // 
            // startRecordingToolStripMenuItem
            // 
            this.startRecordingToolStripMenuItem.Name = "startRecordingToolStripMenuItem";
            this.startRecordingToolStripMenuItem.Size = new System.Drawing.Size(202, 22);
            this.startRecordingToolStripMenuItem.Text = "Start recording";
            this.startRecordingToolStripMenuItem.Click += new System.EventHandler(this.btnRecord_Click);
            // 
            // toolStripSeparator4
            // 
            this.toolStripSeparator4.Name = "toolStripSeparator4";
            this.toolStripSeparator4.Size = new System.Drawing.Size(199, 6);
            // 
            // administrationToolStripMenuItem
            // 
            this.administrationToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.restartToolStripMenuItem,
            this.shutdownToolStripMenuItem,
            this.toolStripSeparator12,
            this.logOffAllToolStripMenuItem,
            this.sendMessageAllToolStripMenuItem});
            this.administrationToolStripMenuItem.Name = "administrationToolStripMenuItem";
            this.administrationToolStripMenuItem.Size = new System.Drawing.Size(202, 22);
            this.administrationToolStripMenuItem.Text = "Administration";
            // 
            // restartToolStripMenuItem
            // 
            this.restartToolStripMenuItem.Name = "restartToolStripMenuItem";
            this.restartToolStripMenuItem.Size = new System.Drawing.Size(164, 22);
            this.restartToolStripMenuItem.Text = "Restart";
            this.restartToolStripMenuItem.Click += new System.EventHandler(this.restartToolStripMenuItem_Click);
            // 
            // shutdownToolStripMenuItem
            // 
            this.shutdownToolStripMenuItem.Name = "shutdownToolStripMenuItem";
            this.shutdownToolStripMenuItem.Size = new System.Drawing.Size(164, 22);
            this.shutdownToolStripMenuItem.Text = "Shutdown";
            this.shutdownToolStripMenuItem.Click += new System.EventHandler(this.shutdownToolStripMenuItem_Click);
            // 
            // toolStripSeparator12
            // 
            this.toolStripSeparator12.Name = "toolStripSeparator12";
            this.toolStripSeparator12.Size = new System.Drawing.Size(161, 6);
            // 
            // logOffAllToolStripMenuItem
            // 
            this.logOffAllToolStripMenuItem.Name = "logOffAllToolStripMenuItem";
            this.logOffAllToolStripMenuItem.Size = new System.Drawing.Size(164, 22);
            this.logOffAllToolStripMenuItem.Text = "Log off all";
            this.logOffAllToolStripMenuItem.Click += new System.EventHandler(this.logOffAllToolStripMenuItem_Click);
            // 
            // sendMessageAllToolStripMenuItem
            // 
            this.sendMessageAllToolStripMenuItem.Name = "sendMessageAllToolStripMenuItem";
            this.sendMessageAllToolStripMenuItem.Size = new System.Drawing.Size(164, 22);
            this.sendMessageAllToolStripMenuItem.Text = "Send Message all";
            this.sendMessageAllToolStripMenuItem.Click += new System.EventHandler(this.sendMessageAllToolStripMenuItem_Click);
            // 
            // propertiesToolStripMenuItem
            // 
            this.propertiesToolStripMenuItem.Name = "propertiesToolStripMenuItem";
            this.propertiesToolStripMenuItem.Size = new System.Drawing.Size(202, 22);
            this.propertiesToolStripMenuItem.Text = "Properties";
            this.propertiesToolStripMenuItem.Click += new System.EventHandler(this.btnProperties_Click);
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            this.toolStripSeparator3.Size = new System.Drawing.Size(199, 6);
            // 
            // sendCtrlAltDelToolStripMenuItem
            // 
            this.sendCtrlAltDelToolStripMenuItem.Name = "sendCtrlAltDelToolStripMenuItem";
            this.sendCtrlAltDelToolStripMenuItem.Size = new System.Drawing.Size(170, 22);
            this.sendCtrlAltDelToolStripMenuItem.Text = "Send Ctrl+Alt+Del";
            // 
            // sendCtrlEscToolStripMenuItem
            // 
            this.sendCtrlEscToolStripMenuItem.Name = "sendCtrlEscToolStripMenuItem";
            this.sendCtrlEscToolStripMenuItem.Size = new System.Drawing.Size(170, 22);
            this.sendCtrlEscToolStripMenuItem.Text = "Send Ctrl+Esc";
            // 
            // toolStripSeparator5
            // 
            this.toolStripSeparator5.Name = "toolStripSeparator5";
            this.toolStripSeparator5.Size = new System.Drawing.Size(167, 6);
            // 
            // openChatToolStripMenuItem
            // 
            this.openChatToolStripMenuItem.Name = "openChatToolStripMenuItem";
            this.openChatToolStripMenuItem.Size = new System.Drawing.Size(170, 22);
            this.openChatToolStripMenuItem.Text = "Open Chat";
            // 
            // openFileTransferToolStripMenuItem
            // 
            this.openFileTransferToolStripMenuItem.Name = "openFileTransferToolStripMenuItem";
            this.openFileTransferToolStripMenuItem.Size = new System.Drawing.Size(170, 22);
            this.openFileTransferToolStripMenuItem.Text = "Open File Transfer";
            // 
            // toolStripSeparator6
            // 
            this.toolStripSeparator6.Name = "toolStripSeparator6";
            this.toolStripSeparator6.Size = new System.Drawing.Size(167, 6);
            // 
            // autoSizeModeToolStripMenuItem
            // 
            this.autoSizeModeToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.noAutoSizeToolStripMenuItem,
            this.aspectAutoSizeToolStripMenuItem,
            this.freeAutoSizeToolStripMenuItem});
            this.autoSizeModeToolStripMenuItem.Name = "autoSizeModeToolStripMenuItem";
            this.autoSizeModeToolStripMenuItem.Size = new System.Drawing.Size(170, 22);
            this.autoSizeModeToolStripMenuItem.Text = "Auto Size Mode";
            // 
            // noAutoSizeToolStripMenuItem
            // 
            this.noAutoSizeToolStripMenuItem.Name = "noAutoSizeToolStripMenuItem";
            this.noAutoSizeToolStripMenuItem.Size = new System.Drawing.Size(162, 22);
            this.noAutoSizeToolStripMenuItem.Text = "No Auto Size";
            // 
            // aspectAutoSizeToolStripMenuItem
            // 
            this.aspectAutoSizeToolStripMenuItem.Name = "aspectAutoSizeToolStripMenuItem";
            this.aspectAutoSizeToolStripMenuItem.Size = new System.Drawing.Size(162, 22);
            this.aspectAutoSizeToolStripMenuItem.Text = "Aspect Auto Size";
            // 
            // freeAutoSizeToolStripMenuItem
            // 
            this.freeAutoSizeToolStripMenuItem.Name = "freeAutoSizeToolStripMenuItem";
            this.freeAutoSizeToolStripMenuItem.Size = new System.Drawing.Size(162, 22);
            this.freeAutoSizeToolStripMenuItem.Text = "Free Auto Size";
            // 
            // switchMonitorToolStripMenuItem
            // 
            this.switchMonitorToolStripMenuItem.Name = "switchMonitorToolStripMenuItem";
            this.switchMonitorToolStripMenuItem.Size = new System.Drawing.Size(170, 22);
            this.switchMonitorToolStripMenuItem.Text = "Switch Monitor";
            // 
            // viewOnlyToolStripMenuItem
            // 
            this.viewOnlyToolStripMenuItem.Name = "viewOnlyToolStripMenuItem";
            this.viewOnlyToolStripMenuItem.Size = new System.Drawing.Size(170, 22);
            this.viewOnlyToolStripMenuItem.Text = "View Only";
            // 
            // refreshScreenToolStripMenuItem
            // 
            this.refreshScreenToolStripMenuItem.Name = "refreshScreenToolStripMenuItem";
            this.refreshScreenToolStripMenuItem.Size = new System.Drawing.Size(170, 22);
            this.refreshScreenToolStripMenuItem.Text = "Refresh Screen";
            // 
            // toolStripMenuItemDuplicate
            // 
            this.toolStripMenuItemDuplicate.Name = "toolStripMenuItemDuplicate";
            this.toolStripMenuItemDuplicate.Size = new System.Drawing.Size(202, 22);
            this.toolStripMenuItemDuplicate.Text = "Duplicate";
            this.toolStripMenuItemDuplicate.Click += new System.EventHandler(this.toolStripMenuItemDuplicate_Click);
            // 
            // toolStripButtonDuplicate
            // 
            this.toolStripButtonDuplicate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButtonDuplicate.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButtonDuplicate.Image")));
            this.toolStripButtonDuplicate.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonDuplicate.Name = "toolStripButtonDuplicate";
            this.toolStripButtonDuplicate.Size = new System.Drawing.Size(23, 22);
            this.toolStripButtonDuplicate.Text = "Duplicate";
            this.toolStripButtonDuplicate.Click += new System.EventHandler(this.toolStripButtonDuplicate_Click);
            // 
            // ConnectionControl
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.Controls.Add(this.toolStripMain);
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Name = "ConnectionControl";
            this.Size = new System.Drawing.Size(996, 316);
            this.toolStripMain.ResumeLayout(false);
            this.toolStripMain.PerformLayout();
            this.contextMenuStrip1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
    }
}
