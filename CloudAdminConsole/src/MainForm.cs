/*
 * Implements the console's main window: it restores the saved window placement and culture from
 * the user profile, builds the designer controls, wires the background workers, publishes itself
 * as the desktop, and loads the current environment. Most of that happens in the constructor,
 * whose order matters: saved properties go on before InitializeComponent, and the screen check
 * runs after it. Two background workers carry slow work off the UI thread. Their ProgressChanged
 * handlers post results back to the status bar and the tree tooltips, and the tooltip worker's
 * completion re-enables menus and toolbars. Navigation-tree selection resolves the node's type and
 * can bring the matching connection tab forward. The SandDock handlers keep the "goto connection"
 * drop-down in step with the open dockable windows: one button per non-standard window, tagged
 * with the window Guid, sorted by text, renamed when the window's text changes, and removed when
 * it closes.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows;
using System.Linq;
using System.Windows.Forms;

using DevComponents.DotNetBar;
using TD.SandDock;
using DevComponents.AdvTree;
using CloudAdminCommon;
using CloudAdminCommon.Access;
using CloudAdminCommon.Dialogs;
using CloudAdminCommon.Helper;
using CloudAdminCommon.Interfaces;
using CloudAdminUI.DockControls;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminAPI.Access;
using CloudAdminAPI;
using CloudAdminConsole.Properties;
using System.Net;
using System.Security.Cryptography.X509Certificates;
using CloudAdminUI.Helper;

namespace CloudAdminConsole
{
    [Guid("4184DC1F-23AD-4C0D-AA9D-B4EE9A7D2BEF")]
    public partial class MainForm : Form, IConnectionPanel, IDesktop
    {
        #region Private Variables

        private Guid firstPastedGuid = Guid.Empty;

        private bool CurrentEnvironmentLoaded = false;
        private bool m_SaveLayoutData = true;
        private Guid m_LastSelectedComputerId = Guid.Empty;
        private String m_LastSelectedComputerName = String.Empty;
        /// <summary>
        /// Value of the Win32 WM_ACTIVATEAPP message, which Windows sends when activation moves
        /// between windows of different applications.
        /// </summary>
        internal const int WM_ACTIVATEAPP = 0x1C;
        /// <summary>
        /// Captured at the end of construction from the state restored out of the profile, so later
        /// code can compare against the previous window state.
        /// </summary>
        private FormWindowState m_LastWindowState = FormWindowState.Normal;
        private DockControl m_ActiveDockControl = null; // activated dockcontrol (tabpage !!)
        private System.Windows.Forms.Control m_ActiveDockControlContent = null; // dockcontrol content
        private DockControl m_LastUsedNavigation = null;
        /// <summary>
        /// While this list is non-empty, DockControl_TextChanged leaves the goto-connection menu
        /// untouched, so windows reopened during a restore do not each add a button.
        /// </summary>
        private List<ConnStateParams> m_RestoreConnections = null;
        /// <summary>
        /// Cleared together with m_CreatingTooltips when the tooltip worker completes, so the
        /// tooltip pass counts as the final step of building the navigation tree.
        /// </summary>
        private bool m_BuildNavigationTreeActive = false;
        private ComputerLogControl m_ComputerLogControl = null;
        private OverviewControl m_OverviewControl = null;
        private ComponentsCheckControl m_ComponentCheckControl = null;
        private FindControl m_FindControl = null;
        private NavigationControl m_NavigationControl = null;
        private LayoutsViewsControl m_LayoutsViewsControl = null;
        private MessagesControl m_MessagesControl = null;
        private QuickConnectControl m_QuickConnectControl = null;
        private HistoryControl m_HistoryControl = null;
        private ErrorLogControl m_ErrorLogControl = null;
        private ChangeLogControl m_ChangeLogControl = null;
        private SecurityLogControl m_SecurityLogControl = null;

        // standard windows
        List<Guid> STANDARD_WINDOWS_GUID = new List<Guid>() { GUID_COMPONENTS_WINDOW
                                                            , GUID_LOGBOOK_WINDOW
                                                            , GUID_FIND_WINDOW
                                                            , GUID_MESSAGES_WINDOW
                                                            , GUID_QUICKCONNECT_WINDOW
                                                            , GUID_HISTORY_WINDOW
                                                            , GUID_OVERVIEW_WINDOW
                                                            , GUID_NAVIGATION_WINDOW
                                                            , GUID_LAYOUTSVIEWS_WINDOW
                                                            , GUID_ERRORLOG_WINDOW
                                                            , GUID_CHANGELOG_WINDOW
                                                            , GUID_SECURITYLOG_WINDOW};

        private ExtendedDockWIndow dockWinLogbook;
        private ExtendedDockWIndow dockWinOverview;
        private ExtendedDockWIndow dockWinFind;
        private ExtendedDockWIndow dockWinMessages;
        private ExtendedDockWIndow dockWinComponents;
        private ExtendedDockWIndow dockWinHistory;
        private ExtendedDockWIndow dockWinQuickConnect;
        private ExtendedDockWIndow dockWinNavigation;
        private ExtendedDockWIndow dockWinLayoutsViews;
        private ExtendedDockWIndow dockWinErrorLog;
        private ExtendedDockWIndow dockWinChangeLog;
        private ExtendedDockWIndow dockWinSecurityLog;
        private DialogProgress progressWindow = null;

        private DevComponents.AdvTree.Node m_LastNodeOver = null;

        private bool m_AddEventsForMainForm = true;
        private bool m_AddEventsForDocking = true;
        private bool m_DoNotCheckTreeSelectionChanged = false;
        /// <summary>
        /// Guard for backgroundWorkerCreateTooltips: set on the worker thread when a pass starts
        /// and cleared in RunWorkerCompleted. A second DoWork call during a pass returns at once.
        /// </summary>
        private bool m_CreatingTooltips = false;

        #endregion

        #region Controls

        private System.ComponentModel.IContainer components;
        private DevComponents.DotNetBar.DockSite dockSite7;
        private DevComponents.DotNetBar.DotNetBarManager dotNetBarManager1;
        private DevComponents.DotNetBar.DockSite barBottomDockSite;
        private DevComponents.DotNetBar.DockSite barLeftDockSite;
        private DevComponents.DotNetBar.DockSite barTopDockSite;
        private DevComponents.DotNetBar.DockSite barRightDockSite;
        private DevComponents.DotNetBar.DockSite dockSite1;
        private DevComponents.DotNetBar.DockSite dockSite2;
        private DevComponents.DotNetBar.DockSite dockSite3;
        private DevComponents.DotNetBar.DockSite dockSite4;
        private DevComponents.DotNetBar.DockSite dockSite5;
        private DevComponents.DotNetBar.StyleManager styleManager1;
        private DevComponents.DotNetBar.Command commandRefresh;
        private DevComponents.DotNetBar.Command commandExit;
        private DevComponents.DotNetBar.Command commandNew;
        private DevComponents.DotNetBar.Command commandRename;
        private DevComponents.DotNetBar.Command commandDelete;
        private DevComponents.DotNetBar.Command commandCut;
        private DevComponents.DotNetBar.Command commandCopy;
        private DevComponents.DotNetBar.Command commandPaste;
        private DevComponents.DotNetBar.Command commandImport;
        private DevComponents.DotNetBar.Command commandExport;
        private DevComponents.DotNetBar.Command commandEnvironments;
        private DevComponents.DotNetBar.Command commandHelp;
        private DevComponents.DotNetBar.Command commandProperties;
        private DevComponents.DotNetBar.Bar barToolbar;
        private DevComponents.DotNetBar.ButtonItem buttonItemFile;
        private DevComponents.DotNetBar.ButtonItem buttonItemEnvironments;
        private DevComponents.DotNetBar.ButtonItem buttonItemExit;
        private DevComponents.DotNetBar.ButtonItem buttonItemObject;
        private DevComponents.DotNetBar.ButtonItem buttonItemNew2;
        private DevComponents.DotNetBar.ButtonItem buttonItemRename;
        private DevComponents.DotNetBar.ButtonItem buttonItemDelete;
        private DevComponents.DotNetBar.ButtonItem buttonItemCut;
        private DevComponents.DotNetBar.ButtonItem buttonItemCopy;
        private DevComponents.DotNetBar.ButtonItem buttonItemPaste;
        private DevComponents.DotNetBar.ButtonItem buttonItemImport;
        private DevComponents.DotNetBar.ButtonItem buttonItemExport;
        private DevComponents.DotNetBar.ButtonItem buttonItemRefreshAll;
        private DevComponents.DotNetBar.ButtonItem buttonItemProperties;
        private DevComponents.DotNetBar.ButtonItem buttonItemWindows;
        private DevComponents.DotNetBar.ButtonItem buttonItemTools;
        private DevComponents.DotNetBar.ButtonItem buttonItemSettings;
        private DevComponents.DotNetBar.ButtonItem buttonItemHelp;
        private DevComponents.DotNetBar.ButtonItem buttonItemOnlineHelp;
        private DevComponents.DotNetBar.ButtonItem buttonItemSupport;
        private DevComponents.DotNetBar.ButtonItem buttonItemCheckForUpdates;
        private DevComponents.DotNetBar.ButtonItem buttonItemAbout;
        private DevComponents.DotNetBar.CustomizeItem customizeItem2;
        private DevComponents.DotNetBar.ButtonItem buttonItemBarNew;
        private DevComponents.DotNetBar.ButtonItem buttonItemBarDelete;
        private DevComponents.DotNetBar.ButtonItem buttonItemBarEdit;
        private DevComponents.DotNetBar.ButtonItem buttonItemBarCut;
        private DevComponents.DotNetBar.ButtonItem buttonItemBarCopy;
        private DevComponents.DotNetBar.ButtonItem buttonItemBarPaste;
        private DevComponents.DotNetBar.ButtonItem buttonItemBarExport;
        private DevComponents.DotNetBar.ButtonItem buttonItemBarImport;
        private DevComponents.DotNetBar.ButtonItem buttonItemBarRefresh;
        private DevComponents.DotNetBar.ButtonItem buttonItemBarHelp;
        private DevComponents.DotNetBar.CustomizeItem customizeItem1;
        private DevComponents.DotNetBar.ButtonItem buttonItemResetLayout;
        private DevComponents.DotNetBar.ButtonItem buttonItemWindowNavigation;
        private DevComponents.DotNetBar.ButtonItem buttonItemWindowLayoutsViews;
        private DevComponents.DotNetBar.ButtonItem buttonItemWindowOverview;
        private DevComponents.DotNetBar.ButtonItem buttonItemLogs;
        private DevComponents.DotNetBar.ButtonItem buttonItemWindowMessages;
        private DevComponents.DotNetBar.ButtonItem buttonItemWindowConnectionHistory;
        private DevComponents.DotNetBar.ButtonItem buttonItemWindowLogbook;
        private DevComponents.DotNetBar.NavigationPane navigationPane1;
        private TD.SandDock.DockContainer dockContainer1;
        private DevComponents.AdvTree.AdvTree advTreeNavigation;
        private DevComponents.AdvTree.AdvTree advTreeLayoutsViews;
        private DevComponents.DotNetBar.ContextMenuBar contextMenuBar1;
        private DevComponents.DotNetBar.ContextMenuBar contextMenuBar2;
        private DevComponents.DotNetBar.ButtonItem buttonItemStandardEdit;
        private DevComponents.DotNetBar.ButtonItem buttonItemContextNew;
        private DevComponents.DotNetBar.ButtonItem buttonItemContextRename;
        private DevComponents.DotNetBar.ButtonItem buttonItemContextDelete;
        private DevComponents.DotNetBar.ButtonItem buttonItemContextCut;
        private DevComponents.DotNetBar.ButtonItem buttonItemContextCopy;
        private DevComponents.DotNetBar.ButtonItem buttonItemContextPaste;
        private DevComponents.DotNetBar.ButtonItem buttonItemContextExport;
        private DevComponents.DotNetBar.ButtonItem buttonItemContextImport;
        private DevComponents.DotNetBar.ButtonItem buttonItemContextProperties;
        private DevComponents.DotNetBar.ButtonItem buttonItemContextMultiEdit;
        private DevComponents.AdvTree.NodeConnector nodeConnector1;
        private DevComponents.DotNetBar.ElementStyle elementStyle1;
        private TD.SandDock.SandDockManager sandDockManager1;
        private DevComponents.DotNetBar.Command commandMessagesWindow;
        private DevComponents.DotNetBar.ButtonItem buttonItemSecurity;
        private DevComponents.DotNetBar.ButtonItem buttonItemUsers;
        private DevComponents.DotNetBar.ButtonItem buttonItemQuickConnect;
        private System.Windows.Forms.NotifyIcon notifyIcon1;
        private System.Windows.Forms.ContextMenuStrip contextMenuStripConnections;
        private System.Windows.Forms.ToolStripMenuItem toolStripMenuItemQuickConnect;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripMenuItem toolStripMenuItemExApp;
        private System.Windows.Forms.ToolStripMenuItem toolStripMenuItemConnections;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator5;
        private System.Windows.Forms.ToolStripMenuItem toolStripMenuItemExit;
        private DevComponents.DotNetBar.ButtonItem buttonItemComponentsCheck;
        private System.Windows.Forms.StatusStrip statusStrip1;
        private System.Windows.Forms.ToolStripStatusLabel toolStripStatusLabelUser;
        private DevComponents.DotNetBar.ButtonItem buttonItemErrorLog;
        private DevComponents.DotNetBar.ButtonItem buttonItemChangeLog;
        private DevComponents.DotNetBar.ButtonItem buttonItemSecurityLog;
        private DevComponents.DotNetBar.ButtonItem buttonItemPortableVersion;
        private DevComponents.DotNetBar.ButtonItem buttonItemUpgrade;
        private DevComponents.DotNetBar.ButtonItem buttonItemFind;
        private DevComponents.DotNetBar.Command commandFind;
        private DevComponents.DotNetBar.ButtonItem buttonItemProtectionMode;
        private DevComponents.DotNetBar.ButtonItem buttonItemProtModeEnvironmentPwd;
        private DevComponents.DotNetBar.ButtonItem buttonItemProtModeWindowsAccount;
        private DevComponents.DotNetBar.ButtonItem buttonItemProtModeUsernamePwd;
        private System.Windows.Forms.ToolStripDropDownButton toolStripDropDownButtonOffline;
        private System.Windows.Forms.ToolStripMenuItem toolStripMenuItemOfflineConfigure;
        /// <summary>
        /// Wired in the constructor together with timeOfflineReconnect, whose Tick handler drives
        /// it; its DoWork and RunWorkerCompleted handlers carry out the reconnect attempt.
        /// </summary>
        private System.ComponentModel.BackgroundWorker backgroundWorkerOfflineReconnect;
        private System.Windows.Forms.Timer timeOfflineReconnect;
        private System.Windows.Forms.Timer timerRotateWindows;
        private DevComponents.DotNetBar.Bar barMenu;
        private DevComponents.DotNetBar.ButtonItem buttonItem2;
        private DevComponents.DotNetBar.Bar barAdministration;
        private DevComponents.DotNetBar.ButtonItem buttonItemToolbarOverview;
        private DevComponents.DotNetBar.ButtonItem buttonItemToolbarNavigation;
        private DevComponents.DotNetBar.ButtonItem buttonItemToolbarQuickConnect;
        private DevComponents.DotNetBar.ButtonItem buttonItemToolbarFind;
        private DevComponents.DotNetBar.ButtonItem buttonItemToolbarLogs;
        private DevComponents.DotNetBar.ButtonItem buttonItemToolbarStatusMessages;
        private DevComponents.DotNetBar.ButtonItem buttonItemToolbarConnectionHistory;
        private DevComponents.DotNetBar.ButtonItem buttonItemToolbarLogbook;
        private DevComponents.DotNetBar.ButtonItem buttonItemToolbarComponentsCheck;
        private DevComponents.DotNetBar.ButtonItem buttonItemToolbarErrorLog;
        private DevComponents.DotNetBar.ButtonItem buttonItemToolbarChangeLog;
        private DevComponents.DotNetBar.ButtonItem buttonItemToolbarSecurityLog;
        private DevComponents.DotNetBar.ButtonItem buttonItem26;
        private DevComponents.DotNetBar.CustomizeItem customizeItem3;
        private DevComponents.DotNetBar.Bar barWindows;
        private DevComponents.DotNetBar.CustomizeItem customizeItem4;
        private DevComponents.DotNetBar.ButtonItem buttonItemOffline;
        private System.Windows.Forms.Timer timerTooltip;
        /// <summary>
        /// Exposed through the SuperTooltip property. The constructor configures it, and
        /// backgroundWorkerCreateTooltips_ProgressChanged attaches per-node tooltips to it.
        /// </summary>
        private DevComponents.DotNetBar.SuperTooltip superTooltip1;
        private DevComponents.DotNetBar.ButtonItem buttonItemLoginType;
        private DevComponents.DotNetBar.ButtonItem buttonItemLoginTypeInternalUser;
        private DevComponents.DotNetBar.ButtonItem buttonItemLoginTypeWindowsAccount;
        /// <summary>
        /// Event handlers for this worker are attached in the constructor, not the designer; its
        /// ProgressChanged writes string progress into toolStripStatusLabelUser.
        /// </summary>
        private System.ComponentModel.BackgroundWorker backgroundWorkerInitEnvironment;
        private System.ComponentModel.BackgroundWorker backgroundWorkerCreateTooltips;
        private DevComponents.DotNetBar.Command commandConnectionHistory;
        private DevComponents.DotNetBar.Command commandChangeLog;
        private DevComponents.DotNetBar.Command commandErrorLog;
        private DevComponents.DotNetBar.Command commandSecurityLog;
        private DevComponents.DotNetBar.Command commandQuickConnect;
        private DevComponents.DotNetBar.Command commandLogbook;
        private DevComponents.DotNetBar.ButtonItem buttonItemProtModeStandardPwd;
        private DevComponents.DotNetBar.ButtonItem buttonItemResetQuickConnect;
        private DevComponents.DotNetBar.ButtonItem buttonItemOffline2;
        private DevComponents.DotNetBar.Command commandOffline;
        private DevComponents.DotNetBar.ButtonItem buttonItemOrderLicense;
        private DevComponents.DotNetBar.ButtonItem buttonItemDefaultProperties;
        private System.Windows.Forms.ToolStripMenuItem toolStripMenuItemOpen;
        private DevComponents.DotNetBar.ButtonItem buttonItemAssignedSecurityGroups;
        private DevComponents.DotNetBar.ButtonItem buttonItemReleaseNotes;
        private DevComponents.DotNetBar.ButtonItem buttonItemMultiEdit;
        private DevComponents.DotNetBar.ButtonItem buttonItemToolbarFavorites;
        private DevComponents.DotNetBar.ButtonItem buttonItem3;
        private System.Windows.Forms.ToolStripMenuItem toolStripMenuItemFavorites;
        private DevComponents.DotNetBar.ButtonItem buttonItemReleaseNotesHistory;
        private DevComponents.DotNetBar.ButtonItem buttonItemCheckDuplicateSettings;
        private DevComponents.DotNetBar.ButtonItem buttonItemToolbarGotoConnection;
        private DevComponents.DotNetBar.ButtonItem buttonItemToolbarRotateWindows;
        private DevComponents.DotNetBar.ButtonItem buttonItemRotate1Sec;
        private DevComponents.DotNetBar.ButtonItem buttonItemRotate2Sec;
        private DevComponents.DotNetBar.ButtonItem buttonItemRotate5Sec;
        private DevComponents.DotNetBar.ButtonItem buttonItemRotate10Sec;

        #endregion

        #region Native Methods

        /// <summary>
        /// Standard user32 call that returns the thread id owning hWnd and writes the owning
        /// process id to lpdwProcessId; SetLastError lets Marshal.GetLastWin32Error report a
        /// failure.
        /// </summary>
        [DllImport("user32.dll", SetLastError = true)]
        private static extern uint GetWindowThreadProcessId(IntPtr hWnd, out int lpdwProcessId);

        /// <summary>
        /// Standard user32 call returning the handle of the window the user is currently working
        /// in; the handle can be zero, for example while activation is changing.
        /// </summary>
        [DllImport("user32.dll")]
        private static extern IntPtr GetForegroundWindow();

        #endregion

        #region Properties

        /// <summary>
        /// Hands out the single tooltip component so other code attaches tooltips to the same
        /// instance the constructor has configured (not positioned below the control, position
        /// check off).
        /// </summary>
        public DevComponents.DotNetBar.SuperTooltip SuperTooltip
        {
            get
            {
                return superTooltip1;
            }
        }

        #endregion

        #region Initialize

        /// <summary>
        /// Builds the window from the profile before anything is shown. Window properties are
        /// loaded first so InitializeComponent runs with them in place. The UI culture is set
        /// before LocalizeControls, so localized texts follow the profile's LCID. Environment
        /// initialization runs inside a try, so a failure is reported as a message rather than
        /// stopping the form from opening.
        /// </summary>
        public MainForm()
        {
            // load main window settings
            if (ProfileAccessor.Profile.MainWindow != null)
            {
                // Applied before InitializeComponent. The screen-validity check on the same
                // profile data runs later, once the controls exist.
                WindowsFormPropertiesHelper.LoadWindowProperties(this, ProfileAccessor.Profile.MainWindow);
            }

            // this call is required by the Windows Form Designer.
            InitializeComponent();

            // Must follow InitializeComponent because the tree is created there; the timeout comes
            // from the quick-search configuration and controls how long typed characters
            // accumulate for the tree's type-ahead search.
            this.advTreeNavigation.SearchBufferExpireTimeout = ConfigDataAccessor.QuickSearchSettings.SearchBufferExpireTimeout;

            // Culture - one workstation with multiple clients - use preffered language 
            Thread.CurrentThread.CurrentUICulture = new System.Globalization.CultureInfo(ProfileAccessor.Profile.LCID);

            // Handlers are attached here before InitializeCurrentEnvironment runs further down, so
            // a worker started during initialization already has its progress and completion
            // handlers.
            this.backgroundWorkerInitEnvironment.DoWork += new DoWorkEventHandler(this.backgroundWorkerInitEnvironment_DoWork);
            this.backgroundWorkerInitEnvironment.ProgressChanged += new ProgressChangedEventHandler(backgroundWorkerInitEnvironment_ProgressChanged);
            this.backgroundWorkerInitEnvironment.RunWorkerCompleted += new RunWorkerCompletedEventHandler(backgroundWorkerInitEnvironment_RunWorkerCompleted);

            this.backgroundWorkerCreateTooltips.DoWork += new DoWorkEventHandler(this.backgroundWorkerCreateTooltips_DoWork);
            this.backgroundWorkerCreateTooltips.ProgressChanged += new ProgressChangedEventHandler(backgroundWorkerCreateTooltips_ProgressChanged);
            this.backgroundWorkerCreateTooltips.RunWorkerCompleted += new RunWorkerCompletedEventHandler(backgroundWorkerCreateTooltips_RunWorkerCompleted);

            // set localized string on controls
            LocalizeControls();

            // create super tooltip
            superTooltip1.PositionBelowControl = false;
            // With both positioning options off, the component neither places tooltips below the
            // control nor adjusts their position.
            superTooltip1.CheckTooltipPosition = false;
            // With AutoExpandOnClick, a click on these toolbar buttons opens their drop-down of
            // sub items directly, which the goto-connection button relies on, since it has only
            // the dynamically added sub items.
            this.buttonItemToolbarGotoConnection.AutoExpandOnClick = true;
            this.buttonItemToolbarFavorites.AutoExpandOnClick = true;
            this.buttonItemToolbarNavigation.AutoExpandOnClick = true;
            this.buttonItemToolbarLogs.AutoExpandOnClick = true;

            // validate server certificates
            try
            {
                // Adds a process-wide callback on ServicePointManager that accepts a server
                // certificate only when SslPolicyErrors is None. Because it is added with +=, each
                // construction of this form appends another delegate. Any exception from the
                // assignment is swallowed.
                ServicePointManager.ServerCertificateValidationCallback += delegate(System.Object obj, X509Certificate certificate, X509Chain chain, System.Net.Security.SslPolicyErrors errors) { return errors == System.Net.Security.SslPolicyErrors.None; };
            }
            catch (Exception) { }

            // Order inside this block: the desktop accessor and the message handler are assigned
            // before anything that may report messages, the tab renderer is set next, then the
            // saved position is validated against the current screens, and only then is the
            // current environment initialized.
            try
            {
            	// set access to main desktop
            	DesktopAccessor.DesktopInterface = this;

            	// messages
            	MessagesAccessor.Messages = new CloudAdminCommon.Access.MessageHandler();

            	// set correct tab renderer since too high contrast between background color and tab color (Office2007 Black theme)
                sandDockManager1.Renderer = new CloudAdminUI.Helper.ColoredTabsRenderer();

                // check whether the saved position if valid
                if (ProfileAccessor.Profile.MainWindow != null)
                {
                    // Runs after InitializeComponent so the form's bounds are final; it compares
                    // the restored position with the available screens.
                    WindowsFormPropertiesHelper.CheckForValidScreen(this, ProfileAccessor.Profile.MainWindow);
                }

                // Read after the profile and the screen check have had their effect, so it holds
                // the restored state, not the designer default.
                m_LastWindowState = this.WindowState;

                InitializeCurrentEnvironment();
            }
            catch (Exception eMess)
            {
                // Any exception from the steps above ends up here as an error message with the
                // exception attached; the constructor then continues to register its event
                // handlers.
                MessagesAccessor.Messages.AddMessage(this, MessageTypes.Error, Resources.Error_Initialize_Desktop, eMess);
            }
            
            // main window events
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.MainForm_FormClosing);

            // session - shutdown or logoff
           Microsoft.Win32.SystemEvents.SessionEnding += new Microsoft.Win32.SessionEndingEventHandler(SystemEvents_SessionEnding);

           // Timer and reconnect worker are wired last, after the environment has been
           // initialized.
           timeOfflineReconnect.Tick += new EventHandler(this.timeOfflineReconnect_Tick);
           backgroundWorkerOfflineReconnect.DoWork += new DoWorkEventHandler(backgroundWorkerOfflineReconnect_DoWork);
           backgroundWorkerOfflineReconnect.RunWorkerCompleted += new RunWorkerCompletedEventHandler(backgroundWorkerOfflineReconnect_RunWorkerCompleted);

        }

        /// <summary>
        /// The form of a later instance (Program): it only hands its command line on to the running
        /// instance, so no environment is loaded.
        /// </summary>
        public MainForm(bool nextInstance)
        {
        }

        /// <summary>
        /// Runs the first argument of a later instance's command line here (Program.NewInstanceHandler):
        /// "/instance:&lt;name&gt;" switches to that environment as the Environments command does.
        /// </summary>
        public void StartActionCommand(string command)
        {
            // Only the single command string is parsed, wrapped into a one-element array as if it
            // were the whole command line.
            CmdLineArguments cmdArgs = new CmdLineArguments();

            // The short-circuit order matters: nothing is closed when parsing fails, when no
            // instance is named, or when the named instance equals the current environment's name.
            // CloseCurrentEnvironment runs only when all those checks pass, and a false result
            // from it also aborts. Example: "/instance:Test" while "Prod" is loaded closes "Prod"
            // and continues; "/instance:Prod" returns at once.
            if (!cmdArgs.ReadArguments(new string[] { command }) || string.IsNullOrEmpty(cmdArgs.StartInstance) ||
                cmdArgs.StartInstance == EnvironmentAccessor.CurrentEnvironment.EnvironmentName || !CloseCurrentEnvironment())
            {
                return;
            }

            // The login helper picks the target environment up from DataAccessor.StartEnvironment,
            // so it has to be set before Login is called.
            DataAccessor.StartEnvironment = cmdArgs.StartInstance;

            if (CloudAdminConsole.Helper.EnvironmentLogin.Login(false, cmdArgs))
            {
                // Cleared after a successful login so the switch target does not linger for later
                // logins, then the newly logged-in environment is loaded into this window.
                DataAccessor.StartEnvironment = string.Empty;
                InitializeCurrentEnvironment();
            }
            else
            {
                // The current environment is already closed at this point, so a failed or
                // cancelled login leaves nothing to show and the application exits.
                ExitApp();
            }
        }

        /// <summary>
        /// A BackgroundWorker raises ProgressChanged on the UI thread in a WinForms app, so the
        /// status label can be written directly. Progress states that are not strings are ignored.
        /// </summary>
        void backgroundWorkerInitEnvironment_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            if (e.UserState is String)
            {
                this.toolStripStatusLabelUser.Text = (String)e.UserState;
            }
        }

        /// <summary>
        /// Each progress report from the tooltip worker carries one ToolTipArguments. Items with
        /// empty tooltip text are skipped. Otherwise the tooltip goes onto the tree node
        /// GetAssignedNode returns for the item, titled with the item's text, in yellow.
        /// </summary>
        void backgroundWorkerCreateTooltips_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            if (e.UserState is ToolTipArguments)
            {
                ToolTipArguments args = (ToolTipArguments)e.UserState;

                if (superTooltip1 != null && !String.IsNullOrEmpty(args.ToolTipText))
                {
                    superTooltip1.SetSuperTooltip(args.BaseItem.GetAssignedNode(), new SuperTooltipInfo(args.BaseItem.Text, String.Empty, args.ToolTipText, null, null, eTooltipColor.Yellow));
                }
            }
        }

        /// <summary>
        /// Runs on the UI thread when the tooltip pass ends and clears both the tooltip and
        /// tree-building flags. It then re-enables menus and toolbars and restores the default
        /// cursor.
        /// </summary>
        private void backgroundWorkerCreateTooltips_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            m_CreatingTooltips = false;
            m_BuildNavigationTreeActive = false;

            SetMenuAndToolbarsEnabled(true);
            Cursor = Cursors.Default;
        }

        /// <summary>
        /// Runs on a worker thread, which does not inherit the UI thread's CurrentUICulture. The
        /// caller passes a CultureInfo as the argument so tooltip texts are built in the profile
        /// language; any other argument leaves the thread's culture as it is.
        /// </summary>
        private void backgroundWorkerCreateTooltips_DoWork(object sender, DoWorkEventArgs e)
        {            
            // Another pass is already under way; returning lets this run complete without touching
            // the tree.
            if (this.m_CreatingTooltips)
            {                
                return;
            }

            if (e.Argument is System.Globalization.CultureInfo)
            {
                Thread.CurrentThread.CurrentUICulture = (System.Globalization.CultureInfo)e.Argument;
            }
            
            this.m_CreatingTooltips = true;
           
            // Tooltip texts are assigned through the worker's progress reports, not from here, so
            // the UI is updated only on its own thread.
            TreeBuilder.CreateTooltips(this.advTreeNavigation.Nodes, superTooltip1);
        }

        #endregion

        #region Events - AdvTree

        /// <summary>
        /// Reacts only to selections made by the user. Code-driven selections, an empty selection
        /// and multi-selection return early. Any exception in the lookup, such as a DataKey or Tag
        /// that is not a Guid, is swallowed.
        /// </summary>
        private void advTree1_AfterNodeSelect(object sender, AdvTreeNodeEventArgs e)
        {
            // selection changed by code
            if (e.Action == eTreeAction.Code)
            {
                return;
            }

            if (this.SelectedNode == null)
            {                
                return;
            }

            // multi select
            if (this.SelectedNodes.Count > 1)
            {
                return;
            }

            try
            {
                INodeType nt;

                // Session nodes are recognised by the image id held in DataKey and map to the
                // Session node type; every other node is resolved through the base item whose id
                // is in the node's Tag.
                if ((Guid)SelectedNode.DataKey == CloudAdminAPI.BaseIds.ImageIds.Session)
                {
                    nt = NodeTypesAccessor.GetNodeType(BaseIds.NodeTypeIds.Session);
                }
                else
                {
                    nt = NodeTypesAccessor.GetNodeType(DataAccessor.BaseItemGet((Guid)this.SelectedNode.Tag).NodeTypeId);

                    // Properties is enabled only on this branch; on the session branch it keeps
                    // whatever state it had.
                    commandProperties.Enabled = true;
                }

                // Only connection and application nodes can switch tabs, and only when the
                // configuration asks for the connected tab to follow the tree selection.
                if (nt.NodeTypeId == BaseIds.NodeTypeIds.Connection || nt.NodeTypeId == BaseIds.NodeTypeIds.Application)
                {
                    if (ConfigDataAccessor.ConnectionSettings.SelectConnectedTabWhenSelectTreeView)
                    {
                        // load connection manager 
                        ConnectionManagerAccessor.ConnectionManager.Select((Guid)SelectedNode.Tag);
                    }
                }
            }
            catch (Exception) { }
        }

        #endregion       
    
        #region Events - Sand Dock

        /// <summary>
        /// Right clicks on the tab strip return early without showing a menu here. Elsewhere, the
        /// menu shown is the one supplied by the active content, provided it implements
        /// IDockContextMenu.
        /// </summary>
        private void sandDockManager1_ShowControlContextMenu(object sender, ShowControlContextMenuEventArgs e)
        {
            if (e.Context == ContextMenuContext.DockControlTabStrip)
            {
                return;
            }

            if (m_ActiveDockControlContent != null && m_ActiveDockControlContent is IDockContextMenu)
            {
                IDockContextMenu content = (IDockContextMenu)m_ActiveDockControlContent;

                // e.Position is interpreted relative to the content's parent control, so the menu
                // appears where the user clicked inside the dock window.
                content.ContextMenuStrip.Show(((UserControl)content).Parent, e.Position);
            }
        }

        /// <summary>
        /// Removes the goto-connection button whose Tag matches the closing window's Guid; windows
        /// without a button, such as the standard windows, change nothing.
        /// </summary>
        private void sandDockManager1_DockControlClosing(object sender, DockControlClosingEventArgs e)
        {
            // manage goto connection tab menu
            if (e.DockControl is DockableWindow)
            {
                DockableWindow dockWindow = (DockableWindow)e.DockControl;

                ButtonItem button = GetButtonItemFromWindow(dockWindow);

                if (button != null)
                {
                    buttonItemToolbarGotoConnection.SubItems.Remove(button);
                }
            }
        }

        /// <summary>
        /// Both handlers are attached per added dock control. The goto-connection button is created
        /// on the window's first text change, not here, and later text changes rename it.
        /// </summary>
        private void sandDockManager1_DockControlAdded(object sender, DockControlEventArgs e)
        {
            e.DockControl.DockSituationChanged += new EventHandler(DockControl_DockSituationChanged);
            e.DockControl.TextChanged += new EventHandler(DockControl_TextChanged);
        }

        /// <summary>
        /// Linear search over the drop-down items for the one tagged with the window's Guid;
        /// returns null when none matches.
        /// </summary>
        private ButtonItem GetButtonItemFromWindow(DockableWindow dockWindow)
        {
            foreach (ButtonItem item in buttonItemToolbarGotoConnection.SubItems)
            {                
                if (item.Tag is Guid && (Guid)item.Tag == dockWindow.Guid)
                {
                    return item;
                }
            }

            return null;
        }        

        /// <summary>
        /// Keeps the goto-connection menu in sync: one button per non-standard, non-disposed
        /// dockable window, renamed when its text changes and created on first sight.
        /// </summary>
        private void DockControl_TextChanged(object sender, EventArgs e)
        {
            // restore connections in work
            if (m_RestoreConnections != null && m_RestoreConnections.Count > 0)
            {
                return;
            }

            // manage goto connection tab menu
            if (sender is DockableWindow)
            {
                DockableWindow dockWindow = (DockableWindow)sender;

                // The fixed tool windows listed in STANDARD_WINDOWS_GUID never get a
                // goto-connection entry.
                if (STANDARD_WINDOWS_GUID.Contains(dockWindow.Guid))
                {
                    return;
                }

                if (dockWindow.IsDisposed == false)
                {
                    // existing item or new item?
                    ButtonItem button = GetButtonItemFromWindow(dockWindow);

                    if (button != null)
                    {
                        button.Text = dockWindow.Text;
                    }
                    else
                    {
                        // The button's Tag holds the window Guid; GetButtonItemFromWindow, the
                        // closing handler and the click handler all find the window through it.
                        ButtonItem bButton = new ButtonItem("GotoConnection" + dockWindow.Text, dockWindow.Text);
                        bButton.Tag = dockWindow.Guid;
                        bButton.Click += new EventHandler(buttonItemGotoConnection_Click);
                        bButton.ImageSmall = dockWindow.TabImage;

                        AddGotoConnectionItem(bButton);
                    }
                }
            }
        }

        /// <summary>
        /// Inserts the button before the first item whose text compares greater, using the
        /// culture-sensitive String.Compare. Example: with "Alpha" and "Gamma", "Beta" goes in at
        /// index 1; "Zeta" matches nothing and is added at the end.
        /// </summary>
        private void AddGotoConnectionItem(ButtonItem bItem)
        {
            // sort alphabetically
            for (int i = 0; i < buttonItemToolbarGotoConnection.SubItems.Count; i++)
            {
                if (String.Compare(buttonItemToolbarGotoConnection.SubItems[i].Text, bItem.Text) > 0)
                {
                    buttonItemToolbarGotoConnection.SubItems.Insert(i, bItem);
                    buttonItemToolbarGotoConnection.Refresh();
                    return;
                }
                else if (i + 1 >= buttonItemToolbarGotoConnection.SubItems.Count)
                {
                    buttonItemToolbarGotoConnection.SubItems.Add(bItem);
                    buttonItemToolbarGotoConnection.Refresh();
                    return;
                }
            }

            // Reached only when the menu is empty, since the loop body returns on its last item.
            buttonItemToolbarGotoConnection.SubItems.Add(bItem);
            buttonItemToolbarGotoConnection.Refresh();
        }

        /// <summary>
        /// The Tag is the Guid stored when the button was created; the first dock control with that
        /// Guid is activated, and nothing happens when none matches.
        /// </summary>
        private void buttonItemGotoConnection_Click(object sender, EventArgs e)
        {
            Guid guid = (Guid)((ButtonItem)sender).Tag;

            foreach (DockControl dControl in sandDockManager1.GetDockControls())
            {
                if (dControl.Guid== guid)
                {
                    // activate connection
                    dControl.Activate();
                    return;
                }
            }
        }      

        #endregion #region Events - Sand Dock
    }
}
