using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Interfaces;
using DevComponents.AdvTree;
using DevComponents.DotNetBar;
using TD.SandDock;

namespace CloudAdminConsole
{
    public partial class MainForm : Form, IConnectionPanel, IDesktop
    {
        /// <summary>
        /// Designer-built layout; bars start disabled, dock sites hold the menu and toolbars, and
        /// commands share handlers across menu, toolbar and context items.
        /// </summary>
        private void InitializeComponent()
        {
            components = new Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(MainForm));
            this.dockSite7 = new DockSite();
            this.dotNetBarManager1 = new DotNetBarManager(components);
            this.barBottomDockSite = new DockSite();
            this.barLeftDockSite = new DockSite();
            this.barRightDockSite = new DockSite();
            this.dockSite4 = new DockSite();
            this.dockSite1 = new DockSite();
            this.dockSite2 = new DockSite();
            this.dockSite3 = new DockSite();
            this.barMenu = new Bar();
            this.buttonItemFile = new ButtonItem();
            this.buttonItemEnvironments = new ButtonItem();
            this.commandEnvironments = new Command(components);
            this.buttonItemProtectionMode = new ButtonItem();
            this.buttonItemProtModeEnvironmentPwd = new ButtonItem();
            this.buttonItemProtModeWindowsAccount = new ButtonItem();
            this.buttonItemProtModeUsernamePwd = new ButtonItem();
            this.buttonItemProtModeStandardPwd = new ButtonItem();
            this.buttonItemLoginType = new ButtonItem();
            this.buttonItemLoginTypeInternalUser = new ButtonItem();
            this.buttonItemLoginTypeWindowsAccount = new ButtonItem();
            this.buttonItemImport = new ButtonItem();
            this.commandImport = new Command(components);
            this.buttonItemExport = new ButtonItem();
            this.commandExport = new Command(components);
            this.buttonItemPortableVersion = new ButtonItem();
            this.buttonItemOffline = new ButtonItem();
            this.commandOffline = new Command(components);
            this.buttonItemUpgrade = new ButtonItem();
            this.buttonItemExit = new ButtonItem();
            this.commandExit = new Command(components);
            this.buttonItemObject = new ButtonItem();
            this.buttonItemNew2 = new ButtonItem();
            this.commandNew = new Command(components);
            this.buttonItemRename = new ButtonItem();
            this.commandRename = new Command(components);
            this.buttonItemDelete = new ButtonItem();
            this.commandDelete = new Command(components);
            this.buttonItemCut = new ButtonItem();
            this.commandCut = new Command(components);
            this.buttonItemCopy = new ButtonItem();
            this.commandCopy = new Command(components);
            this.buttonItemPaste = new ButtonItem();
            this.commandPaste = new Command(components);
            this.buttonItemRefreshAll = new ButtonItem();
            this.commandRefresh = new Command(components);
            this.buttonItemProperties = new ButtonItem();
            this.commandProperties = new Command(components);
            this.buttonItemMultiEdit = new ButtonItem();
            this.buttonItemWindows = new ButtonItem();
            this.buttonItemDefaultProperties = new ButtonItem();
            this.buttonItemWindowNavigation = new ButtonItem();
            this.buttonItemWindowLayoutsViews = new ButtonItem();
            this.buttonItemWindowOverview = new ButtonItem();
            this.buttonItemQuickConnect = new ButtonItem();
            this.commandQuickConnect = new Command(components);
            this.buttonItemFind = new ButtonItem();
            this.commandFind = new Command(components);
            this.buttonItemLogs = new ButtonItem();
            this.buttonItemWindowConnectionHistory = new ButtonItem();
            this.commandConnectionHistory = new Command(components);
            this.buttonItemWindowLogbook = new ButtonItem();
            this.commandLogbook = new Command(components);
            this.buttonItemWindowMessages = new ButtonItem();
            this.buttonItemErrorLog = new ButtonItem();
            this.commandErrorLog = new Command(components);
            this.buttonItemChangeLog = new ButtonItem();
            this.commandChangeLog = new Command(components);
            this.buttonItemSecurityLog = new ButtonItem();
            this.commandSecurityLog = new Command(components);
            this.buttonItemComponentsCheck = new ButtonItem();
            this.buttonItemCheckDuplicateSettings = new ButtonItem();
            this.buttonItemTools = new ButtonItem();
            this.buttonItemSettings = new ButtonItem();
            this.buttonItemSecurity = new ButtonItem();
            this.buttonItemAssignedSecurityGroups = new ButtonItem();
            this.buttonItemUsers = new ButtonItem();
            this.buttonItemResetLayout = new ButtonItem();
            this.buttonItemResetQuickConnect = new ButtonItem();
            this.buttonItemHelp = new ButtonItem();
            this.buttonItemOnlineHelp = new ButtonItem();
            this.commandHelp = new Command(components);
            this.buttonItemSupport = new ButtonItem();
            this.buttonItemOrderLicense = new ButtonItem();
            this.buttonItemCheckForUpdates = new ButtonItem();
            this.buttonItemReleaseNotes = new ButtonItem();
            this.buttonItemReleaseNotesHistory = new ButtonItem();
            this.buttonItemAbout = new ButtonItem();
            this.customizeItem2 = new CustomizeItem();
            this.barToolbar = new Bar();
            this.buttonItemBarNew = new ButtonItem();
            this.buttonItemBarDelete = new ButtonItem();
            this.buttonItemBarEdit = new ButtonItem();
            this.buttonItemBarCut = new ButtonItem();
            this.buttonItemBarCopy = new ButtonItem();
            this.buttonItemBarPaste = new ButtonItem();
            this.buttonItemBarExport = new ButtonItem();
            this.buttonItemBarImport = new ButtonItem();
            this.buttonItemBarRefresh = new ButtonItem();
            this.buttonItemBarHelp = new ButtonItem();
            this.customizeItem1 = new CustomizeItem();
            this.barAdministration = new Bar();
            this.buttonItemToolbarOverview = new ButtonItem();
            this.buttonItemToolbarNavigation = new ButtonItem();
            this.buttonItem26 = new ButtonItem();
            this.buttonItemToolbarFavorites = new ButtonItem();
            this.buttonItem3 = new ButtonItem();
            this.buttonItemOffline2 = new ButtonItem();
            this.buttonItemToolbarQuickConnect = new ButtonItem();
            this.buttonItemToolbarFind = new ButtonItem();
            this.buttonItemToolbarLogs = new ButtonItem();
            this.buttonItemToolbarStatusMessages = new ButtonItem();
            this.buttonItemToolbarConnectionHistory = new ButtonItem();
            this.buttonItemToolbarLogbook = new ButtonItem();
            this.buttonItemToolbarErrorLog = new ButtonItem();
            this.buttonItemToolbarChangeLog = new ButtonItem();
            this.buttonItemToolbarSecurityLog = new ButtonItem();
            this.buttonItemToolbarComponentsCheck = new ButtonItem();
            this.customizeItem3 = new CustomizeItem();
            this.barWindows = new Bar();
            this.buttonItemToolbarGotoConnection = new ButtonItem();
            this.buttonItemToolbarRotateWindows = new ButtonItem();
            this.buttonItemRotate1Sec = new ButtonItem();
            this.buttonItemRotate2Sec = new ButtonItem();
            this.buttonItemRotate5Sec = new ButtonItem();
            this.buttonItemRotate10Sec = new ButtonItem();
            this.customizeItem4 = new CustomizeItem();
            this.barTopDockSite = new DockSite();
            this.dockSite5 = new DockSite();
            this.styleManager1 = new StyleManager(components);
            this.dockContainer1 = new DockContainer();
            this.sandDockManager1 = new SandDockManager();
            this.buttonItemStandardEdit = new ButtonItem();
            this.buttonItemContextNew = new ButtonItem();
            this.buttonItemContextRename = new ButtonItem();
            this.buttonItemContextDelete = new ButtonItem();
            this.buttonItemContextCut = new ButtonItem();
            this.buttonItemContextCopy = new ButtonItem();
            this.buttonItemContextPaste = new ButtonItem();
            this.buttonItemContextExport = new ButtonItem();
            this.buttonItemContextImport = new ButtonItem();
            this.buttonItemContextProperties = new ButtonItem();
            this.buttonItemContextMultiEdit = new ButtonItem();
            this.commandMessagesWindow = new Command(components);
            this.notifyIcon1 = new NotifyIcon(components);
            this.contextMenuStripConnections = new ContextMenuStrip(components);
            this.toolStripMenuItemQuickConnect = new ToolStripMenuItem();
            this.toolStripSeparator1 = new ToolStripSeparator();
            this.toolStripMenuItemExApp = new ToolStripMenuItem();
            this.toolStripMenuItemConnections = new ToolStripMenuItem();
            this.toolStripMenuItemFavorites = new ToolStripMenuItem();
            this.toolStripSeparator5 = new ToolStripSeparator();
            this.toolStripMenuItemOpen = new ToolStripMenuItem();
            this.toolStripMenuItemExit = new ToolStripMenuItem();
            this.navigationPane1 = new NavigationPane();
            this.statusStrip1 = new StatusStrip();
            this.toolStripStatusLabelUser = new ToolStripStatusLabel();
            this.toolStripDropDownButtonOffline = new ToolStripDropDownButton();
            this.toolStripMenuItemOfflineConfigure = new ToolStripMenuItem();
            this.backgroundWorkerOfflineReconnect = new BackgroundWorker();
            this.timeOfflineReconnect = new Timer(components);
            this.timerRotateWindows = new Timer(components);
            this.buttonItem2 = new ButtonItem();
            this.timerTooltip = new Timer(components);
            this.superTooltip1 = new SuperTooltip();
            this.advTreeNavigation = new AdvTree();
            this.contextMenuBar1 = new ContextMenuBar();
            this.advTreeLayoutsViews = new AdvTree();
            this.nodeConnector1 = new NodeConnector();
            this.elementStyle1 = new ElementStyle();
            this.contextMenuBar2 = new ContextMenuBar();
            this.backgroundWorkerInitEnvironment = new BackgroundWorker();
            this.backgroundWorkerCreateTooltips = new BackgroundWorker();
            this.dockSite3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.barMenu)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.barToolbar)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.barAdministration)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.barWindows)).BeginInit();
            this.contextMenuStripConnections.SuspendLayout();
            this.statusStrip1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.advTreeNavigation)).BeginInit();
            this.advTreeNavigation.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.contextMenuBar1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.advTreeLayoutsViews)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.contextMenuBar2)).BeginInit();
            this.SuspendLayout();
            // 
            // dockSite7
            // 
            this.dockSite7.AccessibleRole = AccessibleRole.Window;
            this.dockSite7.Dock = DockStyle.Top;
            this.dockSite7.Location = new Point(0, 50);
            this.dockSite7.Name = "dockSite7";
            this.dockSite7.Size = new Size(927, 0);
            this.dockSite7.TabIndex = 7;
            this.dockSite7.TabStop = false;
            // 
            // dotNetBarManager1
            // 
            this.dotNetBarManager1.BottomDockSite = this.barBottomDockSite;
            this.dotNetBarManager1.LeftDockSite = this.barLeftDockSite;
            this.dotNetBarManager1.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
            this.dotNetBarManager1.ParentForm = this;
            this.dotNetBarManager1.RightDockSite = this.barRightDockSite;
            this.dotNetBarManager1.Style = eDotNetBarStyle.Office2007;
            this.dotNetBarManager1.ToolbarBottomDockSite = this.dockSite4;
            this.dotNetBarManager1.ToolbarLeftDockSite = this.dockSite1;
            this.dotNetBarManager1.ToolbarRightDockSite = this.dockSite2;
            this.dotNetBarManager1.ToolbarTopDockSite = this.dockSite3;
            this.dotNetBarManager1.TopDockSite = this.barTopDockSite;
            // 
            // barBottomDockSite
            // 
            this.barBottomDockSite.AccessibleRole = AccessibleRole.Window;
            this.barBottomDockSite.Dock = DockStyle.Bottom;
            this.barBottomDockSite.DocumentDockContainer = new DocumentDockContainer();
            this.barBottomDockSite.Location = new Point(0, 535);
            this.barBottomDockSite.Name = "barBottomDockSite";
            this.barBottomDockSite.Size = new Size(927, 0);
            this.barBottomDockSite.TabIndex = 13;
            this.barBottomDockSite.TabStop = false;
            // 
            // barLeftDockSite
            // 
            this.barLeftDockSite.AccessibleRole = AccessibleRole.Window;
            this.barLeftDockSite.Dock = DockStyle.Left;
            this.barLeftDockSite.DocumentDockContainer = new DocumentDockContainer();
            this.barLeftDockSite.Location = new Point(0, 50);
            this.barLeftDockSite.Name = "barLeftDockSite";
            this.barLeftDockSite.Size = new Size(0, 485);
            this.barLeftDockSite.TabIndex = 10;
            this.barLeftDockSite.TabStop = false;
            // 
            // barRightDockSite
            // 
            this.barRightDockSite.AccessibleRole = AccessibleRole.Window;
            this.barRightDockSite.Dock = DockStyle.Right;
            this.barRightDockSite.DocumentDockContainer = new DocumentDockContainer();
            this.barRightDockSite.Location = new Point(927, 50);
            this.barRightDockSite.Name = "barRightDockSite";
            this.barRightDockSite.Size = new Size(0, 485);
            this.barRightDockSite.TabIndex = 11;
            this.barRightDockSite.TabStop = false;
            // 
            // dockSite4
            // 
            this.dockSite4.AccessibleRole = AccessibleRole.Window;
            this.dockSite4.Dock = DockStyle.Bottom;
            this.dockSite4.Location = new Point(0, 535);
            this.dockSite4.Name = "dockSite4";
            this.dockSite4.Size = new Size(927, 0);
            this.dockSite4.TabIndex = 17;
            this.dockSite4.TabStop = false;
            // 
            // dockSite1
            // 
            this.dockSite1.AccessibleRole = AccessibleRole.Window;
            this.dockSite1.Dock = DockStyle.Left;
            this.dockSite1.Location = new Point(0, 50);
            this.dockSite1.Name = "dockSite1";
            this.dockSite1.Size = new Size(0, 485);
            this.dockSite1.TabIndex = 14;
            this.dockSite1.TabStop = false;
            // 
            // dockSite2
            // 
            this.dockSite2.AccessibleRole = AccessibleRole.Window;
            this.dockSite2.Dock = DockStyle.Right;
            this.dockSite2.Location = new Point(927, 50);
            this.dockSite2.Name = "dockSite2";
            this.dockSite2.Size = new Size(0, 485);
            this.dockSite2.TabIndex = 15;
            this.dockSite2.TabStop = false;
            // 
            // dockSite3
            // 
            this.dockSite3.AccessibleRole = AccessibleRole.Window;
            this.dockSite3.Controls.Add(this.barMenu);
            this.dockSite3.Controls.Add(this.barToolbar);
            this.dockSite3.Controls.Add(this.barAdministration);
            this.dockSite3.Controls.Add(this.barWindows);
            this.dockSite3.Dock = DockStyle.Top;
            this.dockSite3.Location = new Point(0, 0);
            this.dockSite3.Name = "dockSite3";
            this.dockSite3.Size = new Size(927, 50);
            this.dockSite3.TabIndex = 16;
            this.dockSite3.TabStop = false;
            // 
            // barMenu
            // 
            this.barMenu.AccessibleDescription = "DotNetBar Bar (barMenu)";
            this.barMenu.AccessibleName = "DotNetBar Bar";
            this.barMenu.AccessibleRole = AccessibleRole.MenuBar;
            this.barMenu.CanAutoHide = false;
            this.barMenu.DockSide = eDockSide.Top;
            this.barMenu.Enabled = false;
            this.barMenu.GrabHandleStyle = eGrabHandleStyle.ResizeHandle;
            this.barMenu.Items.AddRange(new BaseItem[] {
            this.buttonItemFile,
            this.buttonItemObject,
            this.buttonItemWindows,
            this.buttonItemTools,
            this.buttonItemHelp,
            this.customizeItem2});
            this.barMenu.Location = new Point(0, 0);
            this.barMenu.MenuBar = true;
            this.barMenu.Name = "barMenu";
            this.barMenu.Size = new Size(269, 24);
            this.barMenu.Style = eDotNetBarStyle.Office2007;
            this.barMenu.TabIndex = 2;
            this.barMenu.TabStop = false;
            this.barMenu.Text = "Menu";
            // 
            // buttonItemFile
            // 
            this.buttonItemFile.Name = "buttonItemFile";
            this.buttonItemFile.SubItems.AddRange(new BaseItem[] {
            this.buttonItemEnvironments,
            this.buttonItemProtectionMode,
            this.buttonItemLoginType,
            this.buttonItemImport,
            this.buttonItemExport,
            this.buttonItemPortableVersion,
            this.buttonItemOffline,
            this.buttonItemUpgrade,
            this.buttonItemExit});
            this.buttonItemFile.Text = "Environment";
            // 
            // buttonItemEnvironments
            // 
            this.buttonItemEnvironments.Command = this.commandEnvironments;
            this.buttonItemEnvironments.Image = ((Image)(Properties.Resources.environments16));
            this.buttonItemEnvironments.Name = "buttonItemEnvironments";
            this.buttonItemEnvironments.Text = "Environments";
            // 
            // commandEnvironments
            // 
            this.commandEnvironments.Image = ((Image)(Properties.Resources.environments16));
            this.commandEnvironments.Name = "commandEnvironments";
            this.commandEnvironments.Executed += new EventHandler(this.commandEnvironments_Executed);
            // 
            // buttonItemProtectionMode
            // 
            this.buttonItemProtectionMode.Name = "buttonItemProtectionMode";
            this.buttonItemProtectionMode.SubItems.AddRange(new BaseItem[] {
            this.buttonItemProtModeEnvironmentPwd,
            this.buttonItemProtModeWindowsAccount,
            this.buttonItemProtModeUsernamePwd,
            this.buttonItemProtModeStandardPwd});
            this.buttonItemProtectionMode.Text = "Protection Mode";
            // 
            // buttonItemProtModeEnvironmentPwd
            // 
            this.buttonItemProtModeEnvironmentPwd.Name = "buttonItemProtModeEnvironmentPwd";
            this.buttonItemProtModeEnvironmentPwd.Text = "Environment Pwd";
            this.buttonItemProtModeEnvironmentPwd.Click += new EventHandler(this.buttonItemProtModeEnvironmentPwd_Click);
            // 
            // buttonItemProtModeWindowsAccount
            // 
            this.buttonItemProtModeWindowsAccount.Name = "buttonItemProtModeWindowsAccount";
            this.buttonItemProtModeWindowsAccount.Text = "Windows Account";
            this.buttonItemProtModeWindowsAccount.Click += new EventHandler(this.buttonItemProtModeWindowsAccount_Click);
            // 
            // buttonItemProtModeUsernamePwd
            // 
            this.buttonItemProtModeUsernamePwd.Name = "buttonItemProtModeUsernamePwd";
            this.buttonItemProtModeUsernamePwd.Text = "Username/Pwd";
            this.buttonItemProtModeUsernamePwd.Click += new EventHandler(this.buttonItemProtModeUsernamePwd_Click);
            // 
            // buttonItemProtModeStandardPwd
            // 
            this.buttonItemProtModeStandardPwd.Name = "buttonItemProtModeStandardPwd";
            this.buttonItemProtModeStandardPwd.Text = "Standard Pwd";
            this.buttonItemProtModeStandardPwd.Click += new EventHandler(this.buttonItemProtModeStandardPwd_Click);
            // 
            // buttonItemLoginType
            // 
            this.buttonItemLoginType.Name = "buttonItemLoginType";
            this.buttonItemLoginType.SubItems.AddRange(new BaseItem[] {
            this.buttonItemLoginTypeInternalUser,
            this.buttonItemLoginTypeWindowsAccount});
            this.buttonItemLoginType.Text = "Login Type";
            // 
            // buttonItemLoginTypeInternalUser
            // 
            this.buttonItemLoginTypeInternalUser.Name = "buttonItemLoginTypeInternalUser";
            this.buttonItemLoginTypeInternalUser.Text = "Username/Pwd";
            this.buttonItemLoginTypeInternalUser.Click += new EventHandler(this.buttonItemLoginTypeUsernamePwd_Click);
            // 
            // buttonItemLoginTypeWindowsAccount
            // 
            this.buttonItemLoginTypeWindowsAccount.Name = "buttonItemLoginTypeWindowsAccount";
            this.buttonItemLoginTypeWindowsAccount.Text = "Windows Account";
            this.buttonItemLoginTypeWindowsAccount.Click += new EventHandler(this.buttonItemLoginTypeWindowsAccount_Click);
            // 
            // buttonItemImport
            // 
            this.buttonItemImport.BeginGroup = true;
            this.buttonItemImport.Command = this.commandImport;
            this.buttonItemImport.Image = ((Image)(Properties.Resources.import16));
            this.buttonItemImport.Name = "buttonItemImport";
            this.buttonItemImport.Shortcuts.Add(eShortcut.CtrlI);
            this.buttonItemImport.Text = "Import";
            this.buttonItemImport.Click += new EventHandler(this.buttonItemImport_Click);
            // 
            // commandImport
            // 
            this.commandImport.Image = ((Image)(Properties.Resources.import16));
            this.commandImport.Name = "commandImport";
            // 
            // buttonItemExport
            // 
            this.buttonItemExport.Command = this.commandExport;
            this.buttonItemExport.Image = ((Image)(Properties.Resources.export16));
            this.buttonItemExport.Name = "buttonItemExport";
            this.buttonItemExport.Shortcuts.Add(eShortcut.CtrlE);
            this.buttonItemExport.Text = "Export";
            this.buttonItemExport.Click += new EventHandler(this.buttonItemExport_Click);
            // 
            // commandExport
            // 
            this.commandExport.Image = ((Image)(Properties.Resources.export16));
            this.commandExport.Name = "commandExport";
            // 
            // buttonItemPortableVersion
            // 
            this.buttonItemPortableVersion.BeginGroup = true;
            this.buttonItemPortableVersion.Name = "buttonItemPortableVersion";
            this.buttonItemPortableVersion.Text = "Portable Version";
            this.buttonItemPortableVersion.Click += new EventHandler(this.buttonItemPortableVersion_Click);
            // 
            // buttonItemOffline
            // 
            this.buttonItemOffline.Command = this.commandOffline;
            this.buttonItemOffline.Name = "buttonItemOffline";
            this.buttonItemOffline.Text = "Offline";
            this.buttonItemOffline.Click += new EventHandler(this.buttonItemOffline_Click);
            // 
            // commandOffline
            // 
            this.commandOffline.Name = "commandOffline";
            // 
            // buttonItemUpgrade
            // 
            this.buttonItemUpgrade.BeginGroup = true;
            this.buttonItemUpgrade.Name = "buttonItemUpgrade";
            this.buttonItemUpgrade.Text = "Upgrade...";
            this.buttonItemUpgrade.Click += new EventHandler(this.buttonItemUpgrade_Click);
            // 
            // buttonItemExit
            // 
            this.buttonItemExit.BeginGroup = true;
            this.buttonItemExit.Command = this.commandExit;
            this.buttonItemExit.Image = ((Image)(Properties.Resources.exit16));
            this.buttonItemExit.Name = "buttonItemExit";
            this.buttonItemExit.Text = "Exit";
            // 
            // commandExit
            // 
            this.commandExit.Image = ((Image)(Properties.Resources.exit16));
            this.commandExit.Name = "commandExit";
            this.commandExit.Visible = true;
            this.commandExit.Executed += new EventHandler(this.commandExit_Executed);
            // 
            // buttonItemObject
            // 
            this.buttonItemObject.Name = "buttonItemObject";
            this.buttonItemObject.SubItems.AddRange(new BaseItem[] {
            this.buttonItemNew2,
            this.buttonItemRename,
            this.buttonItemDelete,
            this.buttonItemCut,
            this.buttonItemCopy,
            this.buttonItemPaste,
            this.buttonItemRefreshAll,
            this.buttonItemProperties,
            this.buttonItemMultiEdit});
            this.buttonItemObject.Text = "Object";
            // 
            // buttonItemNew2
            // 
            this.buttonItemNew2.Command = this.commandNew;
            this.buttonItemNew2.Image = ((Image)(Properties.Resources.document16));
            this.buttonItemNew2.Name = "buttonItemNew2";
            this.buttonItemNew2.Text = "New";
            // 
            // commandNew
            // 
            this.commandNew.Image = ((Image)(Properties.Resources.document16));
            this.commandNew.Name = "commandNew";
            // 
            // buttonItemRename
            // 
            this.buttonItemRename.Command = this.commandRename;
            this.buttonItemRename.Name = "buttonItemRename";
            this.buttonItemRename.Shortcuts.Add(eShortcut.F2);
            this.buttonItemRename.Text = "Rename";
            // 
            // commandRename
            // 
            this.commandRename.Name = "commandRename";
            this.commandRename.Executed += new EventHandler(this.commandRename_Executed);
            // 
            // buttonItemDelete
            // 
            this.buttonItemDelete.Command = this.commandDelete;
            this.buttonItemDelete.Image = ((Image)(Properties.Resources.delete16));
            this.buttonItemDelete.Name = "buttonItemDelete";
            this.buttonItemDelete.Text = "Delete";
            this.buttonItemDelete.Click += new EventHandler(this.buttonItemDelete_Click);
            // 
            // commandDelete
            // 
            this.commandDelete.Image = ((Image)(Properties.Resources.delete16));
            this.commandDelete.Name = "commandDelete";
            // 
            // buttonItemCut
            // 
            this.buttonItemCut.BeginGroup = true;
            this.buttonItemCut.Command = this.commandCut;
            this.buttonItemCut.Image = ((Image)(Properties.Resources.cut16));
            this.buttonItemCut.Name = "buttonItemCut";
            this.buttonItemCut.Text = "Cut";
            this.buttonItemCut.Click += new EventHandler(this.buttonItemCut_Click);
            // 
            // commandCut
            // 
            this.commandCut.Image = ((Image)(Properties.Resources.cut16));
            this.commandCut.Name = "commandCut";
            // 
            // buttonItemCopy
            // 
            this.buttonItemCopy.Command = this.commandCopy;
            this.buttonItemCopy.Image = ((Image)(Properties.Resources.copy16));
            this.buttonItemCopy.Name = "buttonItemCopy";
            this.buttonItemCopy.Text = "Copy";
            this.buttonItemCopy.Click += new EventHandler(this.buttonItemCopy_Click);
            // 
            // commandCopy
            // 
            this.commandCopy.Image = ((Image)(Properties.Resources.copy16));
            this.commandCopy.Name = "commandCopy";
            // 
            // buttonItemPaste
            // 
            this.buttonItemPaste.Command = this.commandPaste;
            this.buttonItemPaste.Image = ((Image)(Properties.Resources.paste16));
            this.buttonItemPaste.Name = "buttonItemPaste";
            this.buttonItemPaste.Text = "Paste";
            this.buttonItemPaste.Click += new EventHandler(this.buttonItemPaste_Click);
            // 
            // commandPaste
            // 
            this.commandPaste.Image = ((Image)(Properties.Resources.paste16));
            this.commandPaste.Name = "commandPaste";
            // 
            // buttonItemRefreshAll
            // 
            this.buttonItemRefreshAll.BeginGroup = true;
            this.buttonItemRefreshAll.Command = this.commandRefresh;
            this.buttonItemRefreshAll.Image = ((Image)(Properties.Resources.refresh16));
            this.buttonItemRefreshAll.Name = "buttonItemRefreshAll";
            this.buttonItemRefreshAll.Shortcuts.Add(eShortcut.F5);
            this.buttonItemRefreshAll.Text = "Refresh";
            this.buttonItemRefreshAll.Click += new EventHandler(this.buttonItemRefreshAll_Click);
            // 
            // commandRefresh
            // 
            this.commandRefresh.Image = ((Image)(Properties.Resources.refresh16));
            this.commandRefresh.Name = "commandRefresh";
            this.commandRefresh.Text = "Refresh";
            // 
            // buttonItemProperties
            // 
            this.buttonItemProperties.BeginGroup = true;
            this.buttonItemProperties.Command = this.commandProperties;
            this.buttonItemProperties.Image = ((Image)(Properties.Resources.document_edit16));
            this.buttonItemProperties.Name = "buttonItemProperties";
            this.buttonItemProperties.Shortcuts.Add(eShortcut.CtrlEnter);
            this.buttonItemProperties.Text = "Properties";
            this.buttonItemProperties.Click += new EventHandler(this.buttonItemProperties_Click);
            // 
            // commandProperties
            // 
            this.commandProperties.Image = ((Image)(Properties.Resources.document_edit16));
            this.commandProperties.Name = "commandProperties";
            // 
            // buttonItemMultiEdit
            // 
            this.buttonItemMultiEdit.Image = ((Image)(Properties.Resources.tables_edit16));
            this.buttonItemMultiEdit.Name = "buttonItemMultiEdit";
            this.buttonItemMultiEdit.Text = "MultiEdit";
            // 
            // buttonItemWindows
            // 
            this.buttonItemWindows.Name = "buttonItemWindows";
            this.buttonItemWindows.SubItems.AddRange(new BaseItem[] {
            this.buttonItemDefaultProperties,
            this.buttonItemWindowOverview,
            this.buttonItemWindowNavigation,
            this.buttonItemWindowLayoutsViews,
            this.buttonItemQuickConnect,
            this.buttonItemFind,
            this.buttonItemLogs,
            this.buttonItemComponentsCheck,
            this.buttonItemCheckDuplicateSettings});
            this.buttonItemWindows.Text = "Windows";
            // 
            // buttonItemDefaultProperties
            // 
            this.buttonItemDefaultProperties.Name = "buttonItemDefaultProperties";
            this.buttonItemDefaultProperties.Text = "Default properties";
            this.buttonItemDefaultProperties.Click += new EventHandler(this.buttonItemDefaultProperties_Click);
            // 
            // buttonItemWindowNavigation
            // 
            this.buttonItemWindowNavigation.Name = "buttonItemWindowNavigation";
            this.buttonItemWindowNavigation.Shortcuts.Add(eShortcut.CtrlN);
            this.buttonItemWindowNavigation.Text = "Navigation";
            this.buttonItemWindowNavigation.Click += new EventHandler(this.buttonItemWindowNavigation_Click);
            // 
            // buttonItemWindowLayoutsViews
            // 
            this.buttonItemWindowLayoutsViews.Name = "buttonItemWindowLayoutsViews";
            this.buttonItemWindowLayoutsViews.Shortcuts.Add(eShortcut.CtrlU);
            this.buttonItemWindowLayoutsViews.Text = "Layouts / Views";
            this.buttonItemWindowLayoutsViews.Click += new EventHandler(this.buttonItemWindowLayoutsViews_Click);
            // 
            // buttonItemWindowOverview
            // 
            this.buttonItemWindowOverview.BeginGroup = true;
            this.buttonItemWindowOverview.Name = "buttonItemWindowOverview";
            this.buttonItemWindowOverview.Shortcuts.Add(eShortcut.CtrlO);
            this.buttonItemWindowOverview.Text = "Overview";
            this.buttonItemWindowOverview.Click += new EventHandler(this.buttonItemWindowOverview_Click);
            // 
            // buttonItemQuickConnect
            // 
            this.buttonItemQuickConnect.BeginGroup = true;
            this.buttonItemQuickConnect.Command = this.commandQuickConnect;
            this.buttonItemQuickConnect.Name = "buttonItemQuickConnect";
            this.buttonItemQuickConnect.Shortcuts.Add(eShortcut.CtrlQ);
            this.buttonItemQuickConnect.Text = "Quick Connect";
            this.buttonItemQuickConnect.Click += new EventHandler(this.buttonItemQuickConnect_Click);
            // 
            // commandQuickConnect
            // 
            this.commandQuickConnect.Name = "commandQuickConnect";
            // 
            // buttonItemFind
            // 
            this.buttonItemFind.Command = this.commandFind;
            this.buttonItemFind.Name = "buttonItemFind";
            this.buttonItemFind.Shortcuts.Add(eShortcut.CtrlF);
            this.buttonItemFind.Text = "Find";
            this.buttonItemFind.Click += new EventHandler(this.buttonItemFind_Click);
            // 
            // commandFind
            // 
            this.commandFind.Name = "commandFind";
            // 
            // buttonItemLogs
            // 
            this.buttonItemLogs.Name = "buttonItemLogs";
            this.buttonItemLogs.SubItems.AddRange(new BaseItem[] {
            this.buttonItemWindowConnectionHistory,
            this.buttonItemWindowLogbook,
            this.buttonItemWindowMessages,
            this.buttonItemErrorLog,
            this.buttonItemChangeLog,
            this.buttonItemSecurityLog});
            this.buttonItemLogs.Text = "Logs";
            // 
            // buttonItemWindowConnectionHistory
            // 
            this.buttonItemWindowConnectionHistory.BeginGroup = true;
            this.buttonItemWindowConnectionHistory.Command = this.commandConnectionHistory;
            this.buttonItemWindowConnectionHistory.Name = "buttonItemWindowConnectionHistory";
            this.buttonItemWindowConnectionHistory.Shortcuts.Add(eShortcut.CtrlH);
            this.buttonItemWindowConnectionHistory.Text = "Connection History";
            this.buttonItemWindowConnectionHistory.Click += new EventHandler(this.buttonItemWindowConnectionHistory_Click);
            // 
            // commandConnectionHistory
            // 
            this.commandConnectionHistory.Name = "commandConnectionHistory";
            // 
            // buttonItemWindowLogbook
            // 
            this.buttonItemWindowLogbook.Command = this.commandLogbook;
            this.buttonItemWindowLogbook.Name = "buttonItemWindowLogbook";
            this.buttonItemWindowLogbook.Shortcuts.Add(eShortcut.CtrlL);
            this.buttonItemWindowLogbook.Text = "Logbook";
            this.buttonItemWindowLogbook.Click += new EventHandler(this.buttonItemWindowLogbook_Click);
            // 
            // commandLogbook
            // 
            this.commandLogbook.Name = "commandLogbook";
            // 
            // buttonItemWindowMessages
            // 
            this.buttonItemWindowMessages.Name = "buttonItemWindowMessages";
            this.buttonItemWindowMessages.Shortcuts.Add(eShortcut.CtrlM);
            this.buttonItemWindowMessages.Text = "Messages";
            this.buttonItemWindowMessages.Click += new EventHandler(this.buttonItemWindowMessages_Click);
            // 
            // buttonItemErrorLog
            // 
            this.buttonItemErrorLog.Command = this.commandErrorLog;
            this.buttonItemErrorLog.Name = "buttonItemErrorLog";
            this.buttonItemErrorLog.Shortcuts.Add(eShortcut.CtrlR);
            this.buttonItemErrorLog.Text = "Error Log";
            this.buttonItemErrorLog.Click += new EventHandler(this.buttonItemErrorLog_Click);
            // 
            // commandErrorLog
            // 
            this.commandErrorLog.Name = "commandErrorLog";
            // 
            // buttonItemChangeLog
            // 
            this.buttonItemChangeLog.Command = this.commandChangeLog;
            this.buttonItemChangeLog.Name = "buttonItemChangeLog";
            this.buttonItemChangeLog.Shortcuts.Add(eShortcut.CtrlG);
            this.buttonItemChangeLog.Text = "Change Log";
            this.buttonItemChangeLog.Click += new EventHandler(this.buttonItemChangeLog_Click);
            // 
            // commandChangeLog
            // 
            this.commandChangeLog.Name = "commandChangeLog";
            // 
            // buttonItemSecurityLog
            // 
            this.buttonItemSecurityLog.Command = this.commandSecurityLog;
            this.buttonItemSecurityLog.Name = "buttonItemSecurityLog";
            this.buttonItemSecurityLog.Shortcuts.Add(eShortcut.CtrlY);
            this.buttonItemSecurityLog.Text = "Security Log";
            this.buttonItemSecurityLog.Click += new EventHandler(this.buttonItemSecurityLog_Click);
            // 
            // commandSecurityLog
            // 
            this.commandSecurityLog.Name = "commandSecurityLog";
            // 
            // buttonItemComponentsCheck
            // 
            this.buttonItemComponentsCheck.BeginGroup = true;
            this.buttonItemComponentsCheck.Name = "buttonItemComponentsCheck";
            this.buttonItemComponentsCheck.Shortcuts.Add(eShortcut.CtrlK);
            this.buttonItemComponentsCheck.Text = "Components Check";
            this.buttonItemComponentsCheck.Click += new EventHandler(this.buttonItemComponentsCheck_Click);
            // 
            // buttonItemCheckDuplicateSettings
            // 
            this.buttonItemCheckDuplicateSettings.Name = "buttonItemCheckDuplicateSettings";
            this.buttonItemCheckDuplicateSettings.Text = "Check duplicate seettings";
            this.buttonItemCheckDuplicateSettings.Click += new EventHandler(this.buttonItemCheckDuplicateSettings_Click);
            // 
            // buttonItemTools
            // 
            this.buttonItemTools.Name = "buttonItemTools";
            this.buttonItemTools.SubItems.AddRange(new BaseItem[] {
            this.buttonItemSettings,
            this.buttonItemSecurity,
            this.buttonItemAssignedSecurityGroups,
            this.buttonItemUsers,
            this.buttonItemResetLayout,
            this.buttonItemResetQuickConnect});
            this.buttonItemTools.Text = "Tools";
            // 
            // buttonItemSettings
            // 
            this.buttonItemSettings.Name = "buttonItemSettings";
            this.buttonItemSettings.Shortcuts.Add(eShortcut.F11);
            this.buttonItemSettings.Text = "Settings";
            this.buttonItemSettings.Click += new EventHandler(this.buttonItemSettings_Click);
            // 
            // buttonItemSecurity
            // 
            this.buttonItemSecurity.BeginGroup = true;
            this.buttonItemSecurity.Name = "buttonItemSecurity";
            this.buttonItemSecurity.Text = "Security";
            this.buttonItemSecurity.Click += new EventHandler(this.buttonItemSecurity_Click);
            // 
            // buttonItemAssignedSecurityGroups
            // 
            this.buttonItemAssignedSecurityGroups.Name = "buttonItemAssignedSecurityGroups";
            this.buttonItemAssignedSecurityGroups.Text = "Assigned Security Groups";
            this.buttonItemAssignedSecurityGroups.Click += new EventHandler(this.buttonItemAssignedSecurityGroups_Click);
            // 
            // buttonItemUsers
            // 
            this.buttonItemUsers.Name = "buttonItemUsers";
            this.buttonItemUsers.Text = "Users";
            this.buttonItemUsers.Click += new EventHandler(this.buttonItemUsers_Click);
            // 
            // buttonItemResetLayout
            // 
            this.buttonItemResetLayout.BeginGroup = true;
            this.buttonItemResetLayout.Name = "buttonItemResetLayout";
            this.buttonItemResetLayout.Shortcuts.Add(eShortcut.CtrlF9);
            this.buttonItemResetLayout.Text = "Reset Layout";
            this.buttonItemResetLayout.Click += new EventHandler(this.buttonItemResetLayout_Click);
            // 
            // buttonItemResetQuickConnect
            // 
            this.buttonItemResetQuickConnect.Name = "buttonItemResetQuickConnect";
            this.buttonItemResetQuickConnect.Text = "Reset Quick Connect History";
            this.buttonItemResetQuickConnect.Click += new EventHandler(this.buttonItemResetQuickConnect_Click);
            // 
            // buttonItemHelp
            // 
            this.buttonItemHelp.Name = "buttonItemHelp";
            this.buttonItemHelp.SubItems.AddRange(new BaseItem[] {
            this.buttonItemOnlineHelp,
            this.buttonItemSupport,
            this.buttonItemOrderLicense,
            this.buttonItemCheckForUpdates,
            this.buttonItemReleaseNotes,
            this.buttonItemReleaseNotesHistory,
            this.buttonItemAbout});
            this.buttonItemHelp.Text = "?";
            // 
            // buttonItemOnlineHelp
            // 
            this.buttonItemOnlineHelp.Command = this.commandHelp;
            this.buttonItemOnlineHelp.Image = ((Image)(Properties.Resources.help16));
            this.buttonItemOnlineHelp.Name = "buttonItemOnlineHelp";
            this.buttonItemOnlineHelp.Text = "Help";
            this.buttonItemOnlineHelp.Click += new EventHandler(this.buttonItemOnlineHelp_Click);
            // 
            // commandHelp
            // 
            this.commandHelp.Image = ((Image)(Properties.Resources.help16));
            this.commandHelp.Name = "commandHelp";
            // 
            // buttonItemSupport
            // 
            this.buttonItemSupport.BeginGroup = true;
            this.buttonItemSupport.Name = "buttonItemSupport";
            this.buttonItemSupport.Text = "Support";
            this.buttonItemSupport.Click += new EventHandler(this.buttonItemSupport_Click);
            // 
            // buttonItemOrderLicense
            // 
            this.buttonItemOrderLicense.Name = "buttonItemOrderLicense";
            this.buttonItemOrderLicense.Text = "Order License";
            this.buttonItemOrderLicense.Click += new EventHandler(this.buttonItemOrderLicense_Click);
            // 
            // buttonItemCheckForUpdates
            // 
            this.buttonItemCheckForUpdates.Name = "buttonItemCheckForUpdates";
            this.buttonItemCheckForUpdates.Text = "Check For Updates";
            this.buttonItemCheckForUpdates.Click += new EventHandler(this.buttonItemCheckForUpdates_Click);
            // 
            // buttonItemReleaseNotes
            // 
            this.buttonItemReleaseNotes.BeginGroup = true;
            this.buttonItemReleaseNotes.Name = "buttonItemReleaseNotes";
            this.buttonItemReleaseNotes.Text = "Release Notes";
            this.buttonItemReleaseNotes.Click += new EventHandler(this.buttonItemReleaseNotes_Click);
            // 
            // buttonItemReleaseNotesHistory
            // 
            this.buttonItemReleaseNotesHistory.Name = "buttonItemReleaseNotesHistory";
            this.buttonItemReleaseNotesHistory.Text = "Release Notes History";
            this.buttonItemReleaseNotesHistory.Click += new EventHandler(this.buttonItemReleaseNotesHistory_Click);
            // 
            // buttonItemAbout
            // 
            this.buttonItemAbout.BeginGroup = true;
            this.buttonItemAbout.Name = "buttonItemAbout";
            this.buttonItemAbout.Text = "About";
            this.buttonItemAbout.Click += new EventHandler(this.buttonItemAbout_Click);
            // 
            // customizeItem2
            // 
            this.customizeItem2.Name = "customizeItem2";
            this.customizeItem2.Text = "&Add or Remove Buttons";
            this.customizeItem2.Tooltip = "Bar Options";
            // 
            // barToolbar
            // 
            this.barToolbar.AccessibleDescription = "DotNetBar Bar (barToolbar)";
            this.barToolbar.AccessibleName = "DotNetBar Bar";
            this.barToolbar.AccessibleRole = AccessibleRole.ToolBar;
            this.barToolbar.CanHide = true;
            this.barToolbar.DockLine = 1;
            this.barToolbar.DockSide = eDockSide.Top;
            this.barToolbar.Enabled = false;
            this.barToolbar.GrabHandleStyle = eGrabHandleStyle.ResizeHandle;
            this.barToolbar.Items.AddRange(new BaseItem[] {
            this.buttonItemBarNew,
            this.buttonItemBarDelete,
            this.buttonItemBarEdit,
            this.buttonItemBarCut,
            this.buttonItemBarCopy,
            this.buttonItemBarPaste,
            this.buttonItemBarExport,
            this.buttonItemBarImport,
            this.buttonItemBarRefresh,
            this.buttonItemBarHelp,
            this.customizeItem1});
            this.barToolbar.Location = new Point(0, 25);
            this.barToolbar.Name = "barToolbar";
            this.barToolbar.Size = new Size(275, 25);
            this.barToolbar.Style = eDotNetBarStyle.Office2007;
            this.barToolbar.TabIndex = 1;
            this.barToolbar.TabStop = false;
            this.barToolbar.Text = "Toolbar";
            // 
            // buttonItemBarNew
            // 
            this.buttonItemBarNew.Command = this.commandNew;
            this.buttonItemBarNew.Image = ((Image)(Properties.Resources.document16));
            this.buttonItemBarNew.Name = "buttonItemBarNew";
            this.buttonItemBarNew.Click += new EventHandler(this.buttonItemBarNew_Click);
            // 
            // buttonItemBarDelete
            // 
            this.buttonItemBarDelete.Command = this.commandDelete;
            this.buttonItemBarDelete.Image = ((Image)(Properties.Resources.delete16));
            this.buttonItemBarDelete.Name = "buttonItemBarDelete";
            this.buttonItemBarDelete.Shortcuts.Add(eShortcut.Del);
            this.buttonItemBarDelete.Text = "buttonItem1";
            this.buttonItemBarDelete.Click += new EventHandler(this.buttonItemBarDelete_Click);
            // 
            // buttonItemBarEdit
            // 
            this.buttonItemBarEdit.Command = this.commandProperties;
            this.buttonItemBarEdit.Image = ((Image)(Properties.Resources.document_edit16));
            this.buttonItemBarEdit.Name = "buttonItemBarEdit";
            this.buttonItemBarEdit.Text = "buttonItem13";
            this.buttonItemBarEdit.Click += new EventHandler(this.buttonItemBarEdit_Click);
            // 
            // buttonItemBarCut
            // 
            this.buttonItemBarCut.BeginGroup = true;
            this.buttonItemBarCut.Command = this.commandCut;
            this.buttonItemBarCut.Image = ((Image)(Properties.Resources.cut16));
            this.buttonItemBarCut.Name = "buttonItemBarCut";
            this.buttonItemBarCut.Text = "buttonItem4";
            this.buttonItemBarCut.Click += new EventHandler(this.buttonItemBarCut_Click);
            // 
            // buttonItemBarCopy
            // 
            this.buttonItemBarCopy.Command = this.commandCopy;
            this.buttonItemBarCopy.Image = ((Image)(Properties.Resources.copy16));
            this.buttonItemBarCopy.Name = "buttonItemBarCopy";
            this.buttonItemBarCopy.Text = "Copy";
            this.buttonItemBarCopy.Click += new EventHandler(this.buttonItemBarCopy_Click);
            // 
            // buttonItemBarPaste
            // 
            this.buttonItemBarPaste.Command = this.commandPaste;
            this.buttonItemBarPaste.Image = ((Image)(Properties.Resources.paste16));
            this.buttonItemBarPaste.Name = "buttonItemBarPaste";
            this.buttonItemBarPaste.Text = "buttonItem10";
            this.buttonItemBarPaste.Click += new EventHandler(this.buttonItemBarPaste_Click);
            // 
            // buttonItemBarExport
            // 
            this.buttonItemBarExport.BeginGroup = true;
            this.buttonItemBarExport.Command = this.commandExport;
            this.buttonItemBarExport.Image = ((Image)(Properties.Resources.export16));
            this.buttonItemBarExport.Name = "buttonItemBarExport";
            this.buttonItemBarExport.Text = "buttonItem11";
            this.buttonItemBarExport.Click += new EventHandler(this.buttonItemBarExport_Click);
            // 
            // buttonItemBarImport
            // 
            this.buttonItemBarImport.Command = this.commandImport;
            this.buttonItemBarImport.Image = ((Image)(Properties.Resources.import16));
            this.buttonItemBarImport.Name = "buttonItemBarImport";
            this.buttonItemBarImport.Text = "buttonItem12";
            this.buttonItemBarImport.Click += new EventHandler(this.buttonItemBarImport_Click);
            // 
            // buttonItemBarRefresh
            // 
            this.buttonItemBarRefresh.BeginGroup = true;
            this.buttonItemBarRefresh.Command = this.commandRefresh;
            this.buttonItemBarRefresh.Image = ((Image)(Properties.Resources.refresh16));
            this.buttonItemBarRefresh.Name = "buttonItemBarRefresh";
            this.buttonItemBarRefresh.Shortcuts.Add(eShortcut.F5);
            this.buttonItemBarRefresh.Text = "buttonItem2";
            this.buttonItemBarRefresh.Click += new EventHandler(this.buttonItemBarRefresh_Click);
            // 
            // buttonItemBarHelp
            // 
            this.buttonItemBarHelp.BeginGroup = true;
            this.buttonItemBarHelp.Command = this.commandHelp;
            this.buttonItemBarHelp.Image = ((Image)(Properties.Resources.help16));
            this.buttonItemBarHelp.Name = "buttonItemBarHelp";
            this.buttonItemBarHelp.Text = "buttonItem14";
            this.buttonItemBarHelp.Click += new EventHandler(this.buttonItemBarHelp_Click);
            // 
            // customizeItem1
            // 
            this.customizeItem1.Name = "customizeItem1";
            this.customizeItem1.Text = "&Add or Remove Buttons";
            this.customizeItem1.Tooltip = "Bar Options";
            // 
            // barAdministration
            // 
            this.barAdministration.AccessibleDescription = "DotNetBar Bar (barAdministration)";
            this.barAdministration.AccessibleName = "DotNetBar Bar";
            this.barAdministration.AccessibleRole = AccessibleRole.ToolBar;
            this.barAdministration.CanAutoHide = false;
            this.barAdministration.CanHide = true;
            this.barAdministration.DockLine = 1;
            this.barAdministration.DockOffset = 275;
            this.barAdministration.DockSide = eDockSide.Top;
            this.barAdministration.Enabled = false;
            this.barAdministration.GrabHandleStyle = eGrabHandleStyle.ResizeHandle;
            this.barAdministration.Items.AddRange(new BaseItem[] {
            this.buttonItemToolbarOverview,
            this.buttonItemToolbarNavigation,
            this.buttonItemToolbarFavorites,
            this.buttonItemOffline2,
            this.buttonItemToolbarQuickConnect,
            this.buttonItemToolbarFind,
            this.buttonItemToolbarLogs,
            this.buttonItemToolbarComponentsCheck,
            this.customizeItem3});
            this.barAdministration.Location = new Point(277, 25);
            this.barAdministration.Name = "barAdministration";
            this.barAdministration.Size = new Size(277, 25);
            this.barAdministration.Style = eDotNetBarStyle.Office2007;
            this.barAdministration.TabIndex = 3;
            this.barAdministration.TabStop = false;
            this.barAdministration.Text = "Administration";
            // 
            // buttonItemToolbarOverview
            // 
            this.buttonItemToolbarOverview.Name = "buttonItemToolbarOverview";
            this.buttonItemToolbarOverview.Text = "Ov";
            this.buttonItemToolbarOverview.Click += new EventHandler(this.buttonItemToolbarOverview_Click);
            // 
            // buttonItemToolbarNavigation
            // 
            this.buttonItemToolbarNavigation.Name = "buttonItemToolbarNavigation";
            this.buttonItemToolbarNavigation.SubItems.AddRange(new BaseItem[] {
            this.buttonItem26});
            this.buttonItemToolbarNavigation.Text = "Nav";
            this.buttonItemToolbarNavigation.Click += new EventHandler(this.buttonItemToolbarNavigation_Click);
            // 
            // buttonItem26
            // 
            this.buttonItem26.Name = "buttonItem26";
            this.buttonItem26.Text = "New Item";
            // 
            // buttonItemToolbarFavorites
            // 
            this.buttonItemToolbarFavorites.Name = "buttonItemToolbarFavorites";
            this.buttonItemToolbarFavorites.SubItems.AddRange(new BaseItem[] {
            this.buttonItem3});
            this.buttonItemToolbarFavorites.Text = "Fav";
            // 
            // buttonItem3
            // 
            this.buttonItem3.Name = "buttonItem3";
            this.buttonItem3.Text = "New Item";
            // 
            // buttonItemOffline2
            // 
            this.buttonItemOffline2.Command = this.commandOffline;
            this.buttonItemOffline2.Name = "buttonItemOffline2";
            this.buttonItemOffline2.Text = "Off";
            this.buttonItemOffline2.Click += new EventHandler(this.buttonItemOffline2_Click);
            // 
            // buttonItemToolbarQuickConnect
            // 
            this.buttonItemToolbarQuickConnect.Command = this.commandQuickConnect;
            this.buttonItemToolbarQuickConnect.Name = "buttonItemToolbarQuickConnect";
            this.buttonItemToolbarQuickConnect.Text = "Qu";
            this.buttonItemToolbarQuickConnect.Tooltip = "Quick Connect";
            this.buttonItemToolbarQuickConnect.Click += new EventHandler(this.buttonItemToolbarQuickConnect_Click);
            // 
            // buttonItemToolbarFind
            // 
            this.buttonItemToolbarFind.Command = this.commandFind;
            this.buttonItemToolbarFind.Name = "buttonItemToolbarFind";
            this.buttonItemToolbarFind.Text = "Find";
            this.buttonItemToolbarFind.Click += new EventHandler(this.buttonItemToolbarFind_Click);
            // 
            // buttonItemToolbarLogs
            // 
            this.buttonItemToolbarLogs.Name = "buttonItemToolbarLogs";
            this.buttonItemToolbarLogs.SubItems.AddRange(new BaseItem[] {
            this.buttonItemToolbarStatusMessages,
            this.buttonItemToolbarConnectionHistory,
            this.buttonItemToolbarLogbook,
            this.buttonItemToolbarErrorLog,
            this.buttonItemToolbarChangeLog,
            this.buttonItemToolbarSecurityLog});
            this.buttonItemToolbarLogs.Text = "Logs";
            // 
            // buttonItemToolbarStatusMessages
            // 
            this.buttonItemToolbarStatusMessages.Name = "buttonItemToolbarStatusMessages";
            this.buttonItemToolbarStatusMessages.Text = "Stat";
            this.buttonItemToolbarStatusMessages.Click += new EventHandler(this.buttonItemToolbarStatusMessages_Click);
            // 
            // buttonItemToolbarConnectionHistory
            // 
            this.buttonItemToolbarConnectionHistory.Command = this.commandConnectionHistory;
            this.buttonItemToolbarConnectionHistory.Name = "buttonItemToolbarConnectionHistory";
            this.buttonItemToolbarConnectionHistory.Text = "CoHi";
            this.buttonItemToolbarConnectionHistory.Click += new EventHandler(this.buttonItemToolbarConnectionHistory_Click);
            // 
            // buttonItemToolbarLogbook
            // 
            this.buttonItemToolbarLogbook.Command = this.commandLogbook;
            this.buttonItemToolbarLogbook.Name = "buttonItemToolbarLogbook";
            this.buttonItemToolbarLogbook.Text = "Log";
            this.buttonItemToolbarLogbook.Click += new EventHandler(this.buttonItemToolbarLogbook_Click);
            // 
            // buttonItemToolbarErrorLog
            // 
            this.buttonItemToolbarErrorLog.Command = this.commandErrorLog;
            this.buttonItemToolbarErrorLog.Name = "buttonItemToolbarErrorLog";
            this.buttonItemToolbarErrorLog.Text = "Error";
            this.buttonItemToolbarErrorLog.Click += new EventHandler(this.buttonItemToolbarErrorLog_Click);
            // 
            // buttonItemToolbarChangeLog
            // 
            this.buttonItemToolbarChangeLog.Command = this.commandChangeLog;
            this.buttonItemToolbarChangeLog.Name = "buttonItemToolbarChangeLog";
            this.buttonItemToolbarChangeLog.Text = "Change";
            this.buttonItemToolbarChangeLog.Click += new EventHandler(this.buttonItemToolbarChangeLog_Click);
            // 
            // buttonItemToolbarSecurityLog
            // 
            this.buttonItemToolbarSecurityLog.Command = this.commandSecurityLog;
            this.buttonItemToolbarSecurityLog.Name = "buttonItemToolbarSecurityLog";
            this.buttonItemToolbarSecurityLog.Text = "Sec";
            this.buttonItemToolbarSecurityLog.Click += new EventHandler(this.buttonItemToolbarSecurityLog_Click);
            // 
            // buttonItemToolbarComponentsCheck
            // 
            this.buttonItemToolbarComponentsCheck.Name = "buttonItemToolbarComponentsCheck";
            this.buttonItemToolbarComponentsCheck.Text = "Comp";
            this.buttonItemToolbarComponentsCheck.Click += new EventHandler(this.buttonItemToolbarComponentsCheck_Click);
            // 
            // customizeItem3
            // 
            this.customizeItem3.Name = "customizeItem3";
            this.customizeItem3.Text = "&Add or Remove Buttons";
            this.customizeItem3.Tooltip = "Bar Options";
            // 
            // barWindows
            // 
            this.barWindows.AccessibleDescription = "DotNetBar Bar (barWindows)";
            this.barWindows.AccessibleName = "DotNetBar Bar";
            this.barWindows.AccessibleRole = AccessibleRole.ToolBar;
            this.barWindows.CanAutoHide = false;
            this.barWindows.CanHide = true;
            this.barWindows.DockLine = 1;
            this.barWindows.DockOffset = 498;
            this.barWindows.DockSide = eDockSide.Top;
            this.barWindows.GrabHandleStyle = eGrabHandleStyle.ResizeHandle;
            this.barWindows.Items.AddRange(new BaseItem[] {
            this.buttonItemToolbarGotoConnection,
            this.buttonItemToolbarRotateWindows,
            this.customizeItem4});
            this.barWindows.Location = new Point(556, 25);
            this.barWindows.Name = "barWindows";
            this.barWindows.Size = new Size(106, 25);
            this.barWindows.Style = eDotNetBarStyle.Office2007;
            this.barWindows.TabIndex = 3;
            this.barWindows.TabStop = false;
            this.barWindows.Text = "Windows";
            // 
            // buttonItemToolbarGotoConnection
            // 
            this.buttonItemToolbarGotoConnection.ButtonStyle = eButtonStyle.ImageAndText;
            this.buttonItemToolbarGotoConnection.Name = "buttonItemToolbarGotoConnection";
            this.buttonItemToolbarGotoConnection.Text = "Go Con";
            // 
            // buttonItemToolbarRotateWindows
            // 
            this.buttonItemToolbarRotateWindows.Image = ((Image)(Properties.Resources.documents_exchange16));
            this.buttonItemToolbarRotateWindows.Name = "buttonItemToolbarRotateWindows";
            this.buttonItemToolbarRotateWindows.SubItems.AddRange(new BaseItem[] {
            this.buttonItemRotate1Sec,
            this.buttonItemRotate2Sec,
            this.buttonItemRotate5Sec,
            this.buttonItemRotate10Sec});
            this.buttonItemToolbarRotateWindows.Text = "Rotate";
            this.buttonItemToolbarRotateWindows.Click += new EventHandler(this.buttonItemToolbarRotateWindows_Click);
            // 
            // buttonItemRotate1Sec
            // 
            this.buttonItemRotate1Sec.Name = "buttonItemRotate1Sec";
            this.buttonItemRotate1Sec.Tag = 1;
            this.buttonItemRotate1Sec.Text = "1 sec";
            // 
            // buttonItemRotate2Sec
            // 
            this.buttonItemRotate2Sec.Name = "buttonItemRotate2Sec";
            this.buttonItemRotate2Sec.Tag = 2;
            this.buttonItemRotate2Sec.Text = "2 sec";
            // 
            // buttonItemRotate5Sec
            // 
            this.buttonItemRotate5Sec.Name = "buttonItemRotate5Sec";
            this.buttonItemRotate5Sec.Tag = 5;
            this.buttonItemRotate5Sec.Text = "5 sec";
            // 
            // buttonItemRotate10Sec
            // 
            this.buttonItemRotate10Sec.Name = "buttonItemRotate10Sec";
            this.buttonItemRotate10Sec.Tag = 10;
            this.buttonItemRotate10Sec.Text = "10 sec";
            // 
            // customizeItem4
            // 
            this.customizeItem4.Name = "customizeItem4";
            this.customizeItem4.Text = "&Add or Remove Buttons";
            this.customizeItem4.Tooltip = "Bar Options";
            // 
            // barTopDockSite
            // 
            this.barTopDockSite.AccessibleRole = AccessibleRole.Window;
            this.barTopDockSite.Dock = DockStyle.Top;
            this.barTopDockSite.DocumentDockContainer = new DocumentDockContainer();
            this.barTopDockSite.Location = new Point(0, 50);
            this.barTopDockSite.Name = "barTopDockSite";
            this.barTopDockSite.Size = new Size(927, 0);
            this.barTopDockSite.TabIndex = 12;
            this.barTopDockSite.TabStop = false;
            // 
            // dockSite5
            // 
            this.dockSite5.AccessibleRole = AccessibleRole.Window;
            this.dockSite5.Dock = DockStyle.Top;
            this.dockSite5.Location = new Point(0, 0);
            this.dockSite5.Name = "dockSite5";
            this.dockSite5.Size = new Size(927, 0);
            this.dockSite5.TabIndex = 18;
            this.dockSite5.TabStop = false;
            // 
            // styleManager1
            // 
            this.styleManager1.ManagerStyle = eStyle.Office2010Blue;
            // 
            // dockContainer1
            // 
            this.dockContainer1.ContentSize = 200;
            this.dockContainer1.Dock = DockStyle.Left;
            this.dockContainer1.LayoutSystem = new SplitLayoutSystem(new SizeF(250F, 400F), Orientation.Horizontal);
            this.dockContainer1.Location = new Point(0, 0);
            this.dockContainer1.Manager = null;
            this.dockContainer1.Name = "dockContainer1";
            this.dockContainer1.Size = new Size(0, 0);
            this.dockContainer1.TabIndex = 0;
            // 
            // sandDockManager1
            // 
            this.sandDockManager1.DockSystemContainer = this;
            this.sandDockManager1.IntegralClose = true;
            this.sandDockManager1.OwnerForm = this;
            this.sandDockManager1.Renderer = new TD.SandDock.Rendering.Office2007Renderer();
            this.sandDockManager1.SelectTabsOnDrag = true;
            this.sandDockManager1.SerializeTabbedDocuments = true;
            // 
            // buttonItemStandardEdit
            // 
            this.buttonItemStandardEdit.AutoExpandOnClick = true;
            this.buttonItemStandardEdit.EnableMarkup = false;
            this.buttonItemStandardEdit.Name = "buttonItemStandardEdit";
            this.buttonItemStandardEdit.SubItems.AddRange(new BaseItem[] {
            this.buttonItemContextNew,
            this.buttonItemContextRename,
            this.buttonItemContextDelete,
            this.buttonItemContextCut,
            this.buttonItemContextCopy,
            this.buttonItemContextPaste,
            this.buttonItemContextExport,
            this.buttonItemContextImport,
            this.buttonItemContextProperties,
            this.buttonItemContextMultiEdit});
            this.buttonItemStandardEdit.Text = "buttonItem13";
            // 
            // buttonItemContextNew
            // 
            this.buttonItemContextNew.Command = this.commandNew;
            this.buttonItemContextNew.Image = ((Image)(Properties.Resources.document16));
            this.buttonItemContextNew.Name = "buttonItemContextNew";
            this.buttonItemContextNew.Text = "buttonItemContextNew";
            // 
            // buttonItemContextRename
            // 
            this.buttonItemContextRename.Command = this.commandRename;
            this.buttonItemContextRename.Name = "buttonItemContextRename";
            this.buttonItemContextRename.Text = "buttonItemContextRename";
            // 
            // buttonItemContextDelete
            // 
            this.buttonItemContextDelete.Command = this.commandDelete;
            this.buttonItemContextDelete.Image = ((Image)(Properties.Resources.delete16));
            this.buttonItemContextDelete.Name = "buttonItemContextDelete";
            this.buttonItemContextDelete.Text = "buttonItemContextDelete";
            // 
            // buttonItemContextCut
            // 
            this.buttonItemContextCut.BeginGroup = true;
            this.buttonItemContextCut.Command = this.commandCut;
            this.buttonItemContextCut.Image = ((Image)(Properties.Resources.cut16));
            this.buttonItemContextCut.Name = "buttonItemContextCut";
            this.buttonItemContextCut.Text = "buttonItemContextCut";
            // 
            // buttonItemContextCopy
            // 
            this.buttonItemContextCopy.Command = this.commandCopy;
            this.buttonItemContextCopy.Image = ((Image)(Properties.Resources.copy16));
            this.buttonItemContextCopy.Name = "buttonItemContextCopy";
            this.buttonItemContextCopy.Text = "buttonItemContextCopy";
            // 
            // buttonItemContextPaste
            // 
            this.buttonItemContextPaste.Command = this.commandPaste;
            this.buttonItemContextPaste.Image = ((Image)(Properties.Resources.paste16));
            this.buttonItemContextPaste.Name = "buttonItemContextPaste";
            this.buttonItemContextPaste.Text = "buttonItemContextPaste";
            // 
            // buttonItemContextExport
            // 
            this.buttonItemContextExport.BeginGroup = true;
            this.buttonItemContextExport.Command = this.commandExport;
            this.buttonItemContextExport.Image = ((Image)(Properties.Resources.export16));
            this.buttonItemContextExport.Name = "buttonItemContextExport";
            this.buttonItemContextExport.Text = "buttonItemContextExport";
            // 
            // buttonItemContextImport
            // 
            this.buttonItemContextImport.Command = this.commandImport;
            this.buttonItemContextImport.Image = ((Image)(Properties.Resources.import16));
            this.buttonItemContextImport.Name = "buttonItemContextImport";
            this.buttonItemContextImport.Text = "buttonItemContextImport";
            // 
            // buttonItemContextProperties
            // 
            this.buttonItemContextProperties.BeginGroup = true;
            this.buttonItemContextProperties.Command = this.commandProperties;
            this.buttonItemContextProperties.Image = ((Image)(Properties.Resources.document_edit16));
            this.buttonItemContextProperties.Name = "buttonItemContextProperties";
            this.buttonItemContextProperties.Text = "buttonItemContextProperties";
            // 
            // buttonItemContextMultiEdit
            // 
            this.buttonItemContextMultiEdit.Image = ((Image)(Properties.Resources.tables_edit16));
            this.buttonItemContextMultiEdit.Name = "buttonItemContextMultiEdit";
            this.buttonItemContextMultiEdit.Text = "buttonItemContextMultiEdit";
            // 
            // commandMessagesWindow
            // 
            this.commandMessagesWindow.Name = "commandMessagesWindow";
            this.commandMessagesWindow.Text = "Messages";
            this.commandMessagesWindow.Visible = true;
            this.commandMessagesWindow.Executed += new EventHandler(this.commandMessagesWindow_Executed);
            // 
            // notifyIcon1
            // 
            this.notifyIcon1.ContextMenuStrip = this.contextMenuStripConnections;
            this.notifyIcon1.Text = "notifyIcon1";
            // 
            // contextMenuStripConnections
            // 
            this.contextMenuStripConnections.Items.AddRange(new ToolStripItem[] {
            this.toolStripMenuItemQuickConnect,
            this.toolStripSeparator1,
            this.toolStripMenuItemExApp,
            this.toolStripMenuItemConnections,
            this.toolStripMenuItemFavorites,
            this.toolStripSeparator5,
            this.toolStripMenuItemOpen,
            this.toolStripMenuItemExit});
            this.contextMenuStripConnections.Name = "contextMenuStripConnections";
            this.contextMenuStripConnections.Size = new Size(154, 148);
            // 
            // toolStripMenuItemQuickConnect
            // 
            this.toolStripMenuItemQuickConnect.Name = "toolStripMenuItemQuickConnect";
            this.toolStripMenuItemQuickConnect.Size = new Size(153, 22);
            this.toolStripMenuItemQuickConnect.Text = "Quick Connect";
            this.toolStripMenuItemQuickConnect.Click += new EventHandler(this.toolStripMenuItemQuickConnect_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new Size(150, 6);
            // 
            // toolStripMenuItemExApp
            // 
            this.toolStripMenuItemExApp.Name = "toolStripMenuItemExApp";
            this.toolStripMenuItemExApp.Size = new Size(153, 22);
            this.toolStripMenuItemExApp.Text = "External Apps";
            // 
            // toolStripMenuItemConnections
            // 
            this.toolStripMenuItemConnections.Name = "toolStripMenuItemConnections";
            this.toolStripMenuItemConnections.Size = new Size(153, 22);
            this.toolStripMenuItemConnections.Text = "Connections";
            // 
            // toolStripMenuItemFavorites
            // 
            this.toolStripMenuItemFavorites.Name = "toolStripMenuItemFavorites";
            this.toolStripMenuItemFavorites.Size = new Size(153, 22);
            this.toolStripMenuItemFavorites.Text = "Favorites";
            // 
            // toolStripSeparator5
            // 
            this.toolStripSeparator5.Name = "toolStripSeparator5";
            this.toolStripSeparator5.Size = new Size(150, 6);
            // 
            // toolStripMenuItemOpen
            // 
            this.toolStripMenuItemOpen.Name = "toolStripMenuItemOpen";
            this.toolStripMenuItemOpen.Size = new Size(153, 22);
            this.toolStripMenuItemOpen.Text = "Open";
            this.toolStripMenuItemOpen.Click += new EventHandler(this.toolStripMenuItemOpen_Click);
            // 
            // toolStripMenuItemExit
            // 
            this.toolStripMenuItemExit.Name = "toolStripMenuItemExit";
            this.toolStripMenuItemExit.Size = new Size(153, 22);
            this.toolStripMenuItemExit.Text = "Exit";
            this.toolStripMenuItemExit.Click += new EventHandler(this.toolStripMenuItemExit_Click);
            // 
            // navigationPane1
            // 
            this.navigationPane1.ConfigureAddRemoveVisible = false;
            this.navigationPane1.ConfigureNavOptionsVisible = false;
            this.navigationPane1.Dock = DockStyle.Fill;
            this.navigationPane1.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((Byte)(0)));
            this.navigationPane1.ItemPaddingBottom = 2;
            this.navigationPane1.ItemPaddingTop = 2;
            this.navigationPane1.Location = new Point(1, 1);
            this.navigationPane1.Name = "navigationPane1";
            this.navigationPane1.NavigationBarHeight = 38;
            this.navigationPane1.Padding = new System.Windows.Forms.Padding(1);
            this.navigationPane1.Size = new Size(198, 446);
            this.navigationPane1.Style = eDotNetBarStyle.StyleManagerControlled;
            this.navigationPane1.TabIndex = 0;
            this.navigationPane1.TitlePanel.ColorSchemeStyle = eDotNetBarStyle.StyleManagerControlled;
            this.navigationPane1.TitlePanel.Location = new Point(0, 0);
            this.navigationPane1.TitlePanel.Name = "panelTitle";
            this.navigationPane1.TitlePanel.Style.BackColor1.Color = Color.FromArgb(89, 135, 214);
            this.navigationPane1.TitlePanel.Style.BackColor2.Color = Color.FromArgb(3, 56, 148);
            this.navigationPane1.TitlePanel.Style.Border = eBorderType.SingleLine;
            this.navigationPane1.TitlePanel.Style.BorderColor.Color = Color.FromArgb(0, 45, 150);
            this.navigationPane1.TitlePanel.Style.ForeColor.Color = Color.White;
            this.navigationPane1.TitlePanel.TabIndex = 0;
            // 
            // statusStrip1
            // 
            this.statusStrip1.Items.AddRange(new ToolStripItem[] {
            this.toolStripStatusLabelUser,
            this.toolStripDropDownButtonOffline});
            this.statusStrip1.Location = new Point(0, 535);
            this.statusStrip1.Name = "statusStrip1";
            this.statusStrip1.Size = new Size(927, 22);
            this.statusStrip1.TabIndex = 21;
            this.statusStrip1.Text = "statusStrip1";
            // 
            // toolStripStatusLabelUser
            // 
            this.toolStripStatusLabelUser.BackColor = Color.Transparent;
            this.toolStripStatusLabelUser.Name = "toolStripStatusLabelUser";
            this.toolStripStatusLabelUser.Size = new Size(30, 17);
            this.toolStripStatusLabelUser.Text = "User";
            // 
            // toolStripDropDownButtonOffline
            // 
            this.toolStripDropDownButtonOffline.DropDownItems.AddRange(new ToolStripItem[] {
            this.toolStripMenuItemOfflineConfigure});
            this.toolStripDropDownButtonOffline.Image = ((Image)(resources.GetObject("toolStripDropDownButtonOffline.Image")));
            this.toolStripDropDownButtonOffline.ImageTransparentColor = Color.Magenta;
            this.toolStripDropDownButtonOffline.Name = "toolStripDropDownButtonOffline";
            this.toolStripDropDownButtonOffline.Size = new Size(72, 20);
            this.toolStripDropDownButtonOffline.Text = "Offline";
            this.toolStripDropDownButtonOffline.Visible = false;
            // 
            // toolStripMenuItemOfflineConfigure
            // 
            this.toolStripMenuItemOfflineConfigure.Name = "toolStripMenuItemOfflineConfigure";
            this.toolStripMenuItemOfflineConfigure.Size = new Size(192, 22);
            this.toolStripMenuItemOfflineConfigure.Text = "Configure reconnect...";
            this.toolStripMenuItemOfflineConfigure.Click += new EventHandler(this.toolStripMenuItemOfflineConfigure_Click);
            // 
            // buttonItem2
            // 
            this.buttonItem2.Name = "buttonItem2";
            this.buttonItem2.Text = "buttonItem2";
            // 
            // timerTooltip
            // 
            this.timerTooltip.Interval = 800;
            // 
            // superTooltip1
            // 
            this.superTooltip1.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
            this.superTooltip1.ShowTooltipForFocusedControl = false;
            // 
            // advTreeNavigation
            // 
            this.advTreeNavigation.AccessibleRole = AccessibleRole.Outline;
            this.advTreeNavigation.AllowDrop = true;
            this.advTreeNavigation.BackColor = SystemColors.Window;
            this.advTreeNavigation.BackgroundStyle.Class = "TreeBorderKey";
            this.advTreeNavigation.BackgroundStyle.CornerType = eCornerType.Square;
            this.contextMenuBar1.SetContextMenuEx(this.advTreeNavigation, this.buttonItemStandardEdit);
            this.advTreeNavigation.Controls.Add(this.contextMenuBar1);
            this.advTreeNavigation.Dock = DockStyle.Fill;
            this.advTreeNavigation.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
            this.advTreeNavigation.Location = new Point(1, 1);
            this.advTreeNavigation.MultiSelect = true;
            this.advTreeNavigation.Name = "advTreeNavigation";
            this.advTreeNavigation.NodesConnector = this.nodeConnector1;
            this.advTreeNavigation.NodeStyle = this.elementStyle1;
            this.advTreeNavigation.PathSeparator = ";";
            this.advTreeNavigation.Size = new Size(198, 443);
            this.advTreeNavigation.Styles.Add(this.elementStyle1);
            this.advTreeNavigation.TabIndex = 2;
            this.advTreeNavigation.Text = "Navigation";
            // 
            // contextMenuBar1
            // 
            this.contextMenuBar1.AntiAlias = true;
            this.contextMenuBar1.DockSide = eDockSide.Document;
            this.contextMenuBar1.Items.AddRange(new BaseItem[] {
            this.buttonItemStandardEdit});
            this.contextMenuBar1.Location = new Point(45, 159);
            this.contextMenuBar1.Name = "contextMenuBar1";
            this.contextMenuBar1.Size = new Size(75, 25);
            this.contextMenuBar1.Stretch = true;
            this.contextMenuBar1.Style = eDotNetBarStyle.StyleManagerControlled;
            this.contextMenuBar1.TabIndex = 1;
            this.contextMenuBar1.TabStop = false;
            this.contextMenuBar1.Text = "contextMenuBar1";
            // 
            // advTreeLayoutsViews
            // 
            this.advTreeLayoutsViews.AccessibleRole = AccessibleRole.Outline;
            this.advTreeLayoutsViews.AllowDrop = true;
            this.advTreeLayoutsViews.BackColor = SystemColors.Window;
            this.advTreeLayoutsViews.BackgroundStyle.Class = "TreeBorderKey";
            this.advTreeLayoutsViews.BackgroundStyle.CornerType = eCornerType.Square;
            this.contextMenuBar1.SetContextMenuEx(this.advTreeLayoutsViews, this.buttonItemStandardEdit);
            this.advTreeLayoutsViews.Dock = DockStyle.Fill;
            this.advTreeLayoutsViews.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
            this.advTreeLayoutsViews.Location = new Point(1, 1);
            this.advTreeLayoutsViews.MultiSelect = true;
            this.advTreeLayoutsViews.Name = "advTreeLayoutsViews";
            this.advTreeLayoutsViews.NodesConnector = this.nodeConnector1;
            this.advTreeLayoutsViews.NodeStyle = this.elementStyle1;
            this.advTreeLayoutsViews.PathSeparator = ";";
            this.advTreeLayoutsViews.Size = new Size(198, 443);
            this.advTreeLayoutsViews.TabIndex = 2;
            this.advTreeLayoutsViews.Text = "Layouts / Views";
            // 
            // nodeConnector1
            // 
            this.nodeConnector1.LineColor = SystemColors.ControlText;
            // 
            // elementStyle1
            // 
            this.elementStyle1.Class = "";
            this.elementStyle1.CornerType = eCornerType.Square;
            this.elementStyle1.Name = "elementStyle1";
            this.elementStyle1.TextColor = SystemColors.ControlText;
            // 
            // contextMenuBar2
            // 
            this.contextMenuBar2.DockSide = eDockSide.Top;
            this.contextMenuBar2.Location = new Point(0, 0);
            this.contextMenuBar2.Name = "contextMenuBar2";
            this.contextMenuBar2.Size = new Size(0, 24);
            this.contextMenuBar2.TabIndex = 0;
            this.contextMenuBar2.TabStop = false;
            // 
            // backgroundWorkerInitEnvironment
            // 
            this.backgroundWorkerInitEnvironment.WorkerReportsProgress = true;
            // 
            // backgroundWorkerCreateTooltips
            // 
            this.backgroundWorkerCreateTooltips.WorkerReportsProgress = true;
            // 
            // MainForm
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.BackColor = SystemColors.AppWorkspace;
            this.ClientSize = new Size(927, 557);
            this.Controls.Add(this.dockSite7);
            this.Controls.Add(this.barTopDockSite);
            this.Controls.Add(this.barBottomDockSite);
            this.Controls.Add(this.barLeftDockSite);
            this.Controls.Add(this.barRightDockSite);
            this.Controls.Add(this.dockSite1);
            this.Controls.Add(this.dockSite2);
            this.Controls.Add(this.dockSite3);
            this.Controls.Add(this.dockSite4);
            this.Controls.Add(this.dockSite5);
            this.Controls.Add(this.statusStrip1);
            this.Icon = ((Icon)(resources.GetObject("$this.Icon")));
            this.MinimumSize = new Size(800, 541);
            this.Name = "MainForm";
            this.StartPosition = FormStartPosition.Manual;
            this.Text = "JALVOTRO-RemoteDesktop";
            this.dockSite3.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.barMenu)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.barToolbar)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.barAdministration)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.barWindows)).EndInit();
            this.contextMenuStripConnections.ResumeLayout(false);
            this.statusStrip1.ResumeLayout(false);
            this.statusStrip1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.advTreeNavigation)).EndInit();
            this.advTreeNavigation.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.contextMenuBar1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.advTreeLayoutsViews)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.contextMenuBar2)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
