/*
 * Loads an environment and then restores the desktop around it. A background worker first reads
 * plug-ins, properties, security data, default parameters and console users away from the UI
 * thread. Its completion handler then applies the stored toolbar layout, styles and settings,
 * builds the navigation and layouts/views trees, attaches the dock events once and restores the
 * saved docking layout. During that restore the dock manager calls back for each saved window id,
 * and the callback either creates the matching tool window or reopens a saved session tab from
 * m_RestoreConnections, which SetDockingLayout fills first and clears at the end.
 */
#region Using

using System;
using System.Drawing;
using System.Windows.Forms;
using CloudAdminAPI;
using CloudAdminAPI.Access;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminAPI.User;
using CloudAdminCommon.Access;
using CloudAdminCommon.Config;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Helper;
using CloudAdminCommon.Interfaces;
using CloudAdminCommon.Security;
using CloudAdminUI.Dialogs;
using CommonHelper;
using DevComponents.AdvTree;
using DevComponents.DotNetBar;
using DevComponents.Editors;
using TD.SandDock;
using Font = System.Drawing.Font;

#endregion

namespace CloudAdminConsole
{
    public partial class MainForm : Form, IConnectionPanel, IDesktop
    {
        /// <summary>
        /// Runs when the standard edit popup opens. It asks the plug-ins for extension menu items
        /// for the node selected in the tree that opened the popup, and inserts them at the top of
        /// the submenu ahead of the existing entries.
        /// </summary>
        private void buttonItemStandardEdit_PopupOpen(Object sender,
            PopupOpenEventArgs e)
        {
            // These flags record which tree is the popup's source control. At most one of them is
            // set, because the name comparison below is an if/else-if.
            var InNavigationtree = false;
            var InLayoutsAndViewstree = false;

            // Only a ButtonItem whose SourceControl is one of the two trees is handled. A popup
            // from any other control leaves both flags false, and the method returns at the check
            // below.
            if (sender is ButtonItem)
            {
                var parentButton = (ButtonItem) sender;
                if (parentButton.SourceControl is AdvTree)
                {
                    var c = (AdvTree) parentButton.SourceControl;
                    // The trees are matched by their Name, not by reference.
                    if (c.Name == advTreeLayoutsViews.Name)
                        InLayoutsAndViewstree = true;
                    else if (c.Name == advTreeNavigation.Name)
                        InNavigationtree = true;
                }
            }

            if (!InLayoutsAndViewstree && !InNavigationtree)
                return;

            if (InNavigationtree)
            {
                // Get selected node in navigation tree
                var tNode = advTreeNavigation.SelectedNode;
                // Without a selected node there is no item to ask the plug-ins about, so the menu
                // keeps only its standard entries.
                if (tNode == null)
                    return;

                // baseItem ends up as the real item the menu is built for. When the selection is a
                // favorites link, bItemLink keeps that link so the plug-ins receive both the link
                // and its target.
                IBaseItem baseItem;
                IBaseItem bItemLink = null;

                // Get contextmenus for plugin items with destinationtype NavigationTree
                if ((Guid) tNode.DataKey == ImageIds.Session)
                {
                    // A session node is recognised by its DataKey rather than its Tag. A new
                    // BaseItem carrying only the Session node type is built for it, so plug-ins
                    // can offer session entries.
                    var sessionItem = new CloudAdminAPI.DataObjects.BaseItem();
                    sessionItem.NodeTypeId = NodeTypeIds.Session;
                    baseItem = sessionItem;
                }
                else
                {
                    var itemId = (Guid) tNode.Tag;

                    // An id found in TreeBuilder.m_LinkedItems is mapped to its target id and
                    // wrapped in a FavoritesLink item whose ExternalId holds that target. It then
                    // goes through the same link resolution below as a link loaded by BaseItemGet.
                    if (TreeBuilder.m_LinkedItems.ContainsKey(itemId))
                    {
                        itemId = TreeBuilder.m_LinkedItems[itemId];
                        var linkItem = new CloudAdminAPI.DataObjects.BaseItem();
                        linkItem.ExternalId = itemId.ToString();
                        linkItem.NodeTypeId = NodeTypeIds.FavoritesLink;
                        baseItem = linkItem;
                    }
                    else
                        baseItem = DataAccessor.BaseItemGet(itemId);
                }
                // For a FavoritesLink, whether built above or returned by BaseItemGet, the link is
                // kept in bItemLink and baseItem is replaced by the item its ExternalId points to.
                // If that lookup returns null, the handler returns without adding anything.
                if (baseItem != null && baseItem.NodeTypeId == NodeTypeIds.FavoritesLink)
                {
                    bItemLink = baseItem;
                    baseItem = DataAccessor.BaseItemGet(new Guid(baseItem.ExternalId));
                }
                if (baseItem == null)
                    return;

                var menuItems = PlugInAccessor.GetExtensionMenuItemsForNode(baseItem,
                    advTreeNavigation, bItemLink);
                // An empty list leaves the menu untouched, and no separator is set.
                if (menuItems.Count == 0)
                    return;

                // Add a separator before menuitems
                buttonItemStandardEdit.SubItems[0].BeginGroup = true;

                // Inserting at a growing index keeps the plug-in items in the order they were
                // returned, all above the former first entry, which now begins a group and draws
                // the separator. Example: plug-in items A, B and existing entries X, Y give A, B,
                // X, Y.
                var index = 0;
                foreach (var item in menuItems)
                {
                    buttonItemStandardEdit.SubItems.Insert(index, item);
                    index++;
                }
            }
            // The layouts and views tree needs no link or session handling. The node Tag is the
            // item id, and no link item is passed to the plug-ins.
            if (InLayoutsAndViewstree)
            {
                // Layouts and views tree
                var tNode = advTreeLayoutsViews.SelectedNode;
                if (tNode == null)
                    return;

                var baseItem = DataAccessor.BaseItemGet((Guid) tNode.Tag);

                if (baseItem == null)
                    return;
                var menuItems = PlugInAccessor.GetExtensionMenuItemsForNode(baseItem,
                    advTreeLayoutsViews, null);
                if (menuItems.Count == 0)
                    return;

                // Add a separator before menuitems
                buttonItemStandardEdit.SubItems[0].BeginGroup = true;

                var index = 0;
                foreach (var item in menuItems)
                {
                    buttonItemStandardEdit.SubItems.Insert(index, item);
                    index++;
                }
            }
        }

        /// <summary>
        /// Moves a floating dock window whose saved floating location lies on no current screen to
        /// the top-left corner of the screen that Screen.FromPoint returns for that point. A null
        /// window or a docked window is left as it is.
        /// </summary>
        private void CheckWindowsVisibleArea(DockableWindow dockWin)
        {
            if (dockWin == null)
                return;
            if (dockWin.DockSituation == DockSituation.Floating)
            {
                var thisScreen = Screen.FromPoint(new Point(dockWin.FloatingLocation.X, dockWin.FloatingLocation.Y));
                if (!
                    CommonUIHelper.MultiMonitor.MonitorTools.IsPointOnScreen(new Point(dockWin.FloatingLocation.X,
                        dockWin.FloatingLocation.Y)))
                    dockWin.FloatingLocation = new Point(thisScreen.Bounds.Left, thisScreen.Bounds.Top);
            }
        }

        /// <summary>
        /// Restores the saved docking layout. ReadRestoreConnections runs first, so
        /// m_RestoreConnections is filled before SetLayout calls back into
        /// sandDockManager1_ResolveDockControl for the session tabs. The list is set to null at the
        /// end, so later resolve calls find no sessions to restore.
        /// </summary>
        internal void SetDockingLayout()
        {
            ReadRestoreConnections();

            var layout = ConfigDataAccessor.InternalSettings.DockingLayout;
            // When no layout is stored, or restoring it fails, only the navigation and overview
            // windows are shown as the default desktop.
            if (!string.IsNullOrEmpty(layout))
            {
                try
                {
                    // The resolve handler must be attached before SetLayout, so that each window
                    // id in the layout can be mapped to a control while the layout is applied.
                    sandDockManager1.ResolveDockControl += sandDockManager1_ResolveDockControl;
                    sandDockManager1.SetLayout(layout);
                    // Session tabs reopened during SetLayout were created with DelayConnect. Their
                    // connections start only here, after the layout is in place.
                    ConnectionManagerAccessor.ConnectionManager.StartDelayedConnections();
                    // Check if any floating window located in a "no more visible" area
                    CheckWindowsVisibleArea(dockWinSecurityLog);
                    CheckWindowsVisibleArea(dockWinErrorLog);
                    CheckWindowsVisibleArea(dockWinChangeLog);
                    CheckWindowsVisibleArea(dockWinComponents);
                    CheckWindowsVisibleArea(dockWinFind);
                    CheckWindowsVisibleArea(dockWinHistory);
                    CheckWindowsVisibleArea(dockWinLogbook);
                    CheckWindowsVisibleArea(dockWinMessages);
                    CheckWindowsVisibleArea(dockWinOverview);
                    CheckWindowsVisibleArea(dockWinQuickConnect);
                    CheckWindowsVisibleArea(dockWinLayoutsViews);
                }
                catch (Exception ex)
                {
                    // A failed restore is reported as a warning and does not stop startup; the
                    // default windows are shown instead.
                    MessagesAccessor.Messages.AddMessage(this,
                        MessageTypes.Warning,
                        Properties.Resources.Error_Restore_DockingLayout,
                        ex);
                    ShowNavigation();
                    ShowOverview();
                }
            }
            else
            {
                ShowNavigation();
                ShowOverview();
            }
            m_RestoreConnections = null;
        }

        /// <summary>
        /// Called by the dock manager for each window id in the layout being restored. A known
        /// tool-window id creates its window on demand and returns it through e.DockControl.
        /// Windows guarded by a security ident are skipped when the current user lacks that ident,
        /// which leaves e.DockControl unset so the window is not restored. Any other id is matched
        /// against the saved session tabs.
        /// </summary>
        private void sandDockManager1_ResolveDockControl(object sender, ResolveDockControlEventArgs e)
        {
            try
            {
                if (e.Guid == GUID_LOGBOOK_WINDOW)
                {
                    // Returning here also skips attaching the DockSituationChanged handler below.
                    if (!DataAccessor.SecurityItemIsAllowedForIdent(SecurityIdents.LogbookRead))
                        return;
                    CreateDockWinLogbook();
                    e.DockControl = dockWinLogbook;
                }
                else if (e.Guid == GUID_COMPONENTS_WINDOW)
                {
                    CreateDockWinComponentsCheck();
                    e.DockControl = dockWinComponents;
                }
                else if (e.Guid == GUID_FIND_WINDOW)
                {
                    CreateDockWinFind();
                    e.DockControl = dockWinFind;
                }
                else if (e.Guid == GUID_MESSAGES_WINDOW)
                {
                    CreateDockWinMessages();
                    e.DockControl = dockWinMessages;
                }
                else if (e.Guid == GUID_QUICKCONNECT_WINDOW)
                {
                    if (!DataAccessor.SecurityItemIsAllowedForIdent(SecurityIdents.QuickConnect))
                        return;
                    CreateDockWinQuickConnect();
                    e.DockControl = dockWinQuickConnect;
                }
                else if (e.Guid == GUID_HISTORY_WINDOW)
                {
                    if (!DataAccessor.SecurityItemIsAllowedForIdent(SecurityIdents.ConnectionHistoryRead))
                        return;
                    CreateDockWinHistory();
                    e.DockControl = dockWinHistory;
                }
                else if (e.Guid == GUID_SECURITYLOG_WINDOW)
                {
                    if (!DataAccessor.SecurityItemIsAllowedForIdent(SecurityIdents.SecurityLogRead))
                        return;
                    CreateDockWinSecurityLog();
                    e.DockControl = dockWinSecurityLog;
                }
                else if (e.Guid == GUID_CHANGELOG_WINDOW)
                {
                    if (!DataAccessor.SecurityItemIsAllowedForIdent(SecurityIdents.ChangeLogRead))
                        return;
                    CreateDockWinChangeLog();
                    e.DockControl = dockWinChangeLog;
                }
                else if (e.Guid == GUID_ERRORLOG_WINDOW)
                {
                    if (!DataAccessor.SecurityItemIsAllowedForIdent(SecurityIdents.ErrorLogRead))
                        return;
                    CreateDockWinErrorLog();
                    e.DockControl = dockWinErrorLog;
                }
                else if (e.Guid == GUID_OVERVIEW_WINDOW)
                {
                    CreateDockWinOverview();
                    e.DockControl = dockWinOverview;
                }
                else if (e.Guid == GUID_NAVIGATION_WINDOW)
                {
                    CreateDockWinNavigation();
                    e.DockControl = dockWinNavigation;
                }
                else if (e.Guid == GUID_LAYOUTSVIEWS_WINDOW)
                {
                    CreateDockWinLayoutsViews();
                    e.DockControl = dockWinLayoutsViews;
                }
                else
                {
                    // From dockLayout.xml to restore the RDP/SSH sessions 
                    if (m_RestoreConnections != null)
                    {
                        // Every saved entry is checked. A match reopens the connection with its
                        // saved credentials, monitor, place and protocol.
                        foreach (var conn in m_RestoreConnections)
                        {
                            // remarks: all GUID from m_RestoreConnections are in lower case string format
                            // built by ConnectionHelper.GetTabGuid
                            if (e.Guid.ToString().ToLower() == conn.TabId.ToString().ToLower())
                            {
                                var connOptions = new ConnectionOptions();
                                connOptions.SetCreds = true;
                                connOptions.CredentialsId = conn.CredId;
                                connOptions.SetMonitor = true;
                                connOptions.Monitor = conn.Monitor;
                                connOptions.SetPlace = true;
                                connOptions.Place = conn.Place;
                                connOptions.SetProtocol = true;
                                connOptions.Protocol = conn.Protocol;
                                // Reusing the saved TabId gives the new document's dock control
                                // the same Guid the layout asked for.
                                connOptions.TabId = conn.TabId;
                                // DoNotSetLocation leaves placement to the layout being restored.
                                // DelayConnect defers the actual connect until
                                // StartDelayedConnections in SetDockingLayout.
                                connOptions.DoNotSetLocation = true;
                                connOptions.DelayConnect = true;
                                IConnectionDocument thisDoc = null;
                                // if a RDP/SSH tab has also restore data for an external application
                                if (conn.ExtApp)
                                {
                                    // When an external application was saved with the tab, it is
                                    // started as well, using the item id as its ExtAppId.
                                    connOptions.StartPseudoConnApp = true;
                                    connOptions.ExtAppId = conn.ItemId;
                                }
                                // Connect returns the created document through the ref parameter.
                                // That document's dock control is what the layout places in this
                                // slot.
                                ConnectionManagerAccessor.ConnectionManager.Connect(conn.ItemId, connOptions, ref thisDoc);
                                e.DockControl = thisDoc.DockControl;

                                // Each restored tab also gets a goto-connection menu entry named
                                // after the tab text, whose Tag carries the tab's Guid.
                                var m = new ButtonItem("GotoConnection" + e.DockControl.Text, e.DockControl.Text);
                                m.Tag = e.DockControl.Guid;
                                m.Click += buttonItemGotoConnection_Click;
                                m.ImageSmall = e.DockControl.TabImage;
                                AddGotoConnectionItem(m);
                            }
                        }
                    }
                }
                // Add eventhandler to every created DockControl
                try
                {
                    // Each resolved control reports dock state changes to
                    // DockControl_DockSituationChanged. Any exception from attaching the handler,
                    // for instance when no control was set, is discarded.
                    e.DockControl.DockSituationChanged += DockControl_DockSituationChanged;
                }
                catch (Exception)
                {
                }
            }
            catch (Exception ex)
            {
                // Any other failure while resolving is logged as a warning, and e.DockControl is
                // set to null. The dock manager then gets no control for this id and receives no
                // exception.
                MessagesAccessor.Messages.AddMessage(this,
                    MessageTypes.Warning,
                    Properties.Resources.Error_Restore_DockingLayout,
                    ex);
                e.DockControl = null;
            }
        }

        /// <summary>
        /// Exits the application when the Windows session is ending, at logoff or shutdown.
        /// </summary>
        private void SystemEvents_SessionEnding(object sender, Microsoft.Win32.SessionEndingEventArgs e)
        {
            ExitApp();
        }

        #region Initialize environment

        /// <summary>
        /// Runs on the background worker thread. An optional CultureInfo argument becomes this
        /// thread's UI culture, so resources read here, such as the progress text reported next,
        /// use the chosen language. It then loads the data layer's caches and sets e.Result to
        /// true.
        /// </summary>
        private void backgroundWorkerInitEnvironment_DoWork(object sender,
            System.ComponentModel.DoWorkEventArgs e)
        {
            // Setup new culture
            if (e.Argument is System.Globalization.CultureInfo)
                System.Threading.Thread.CurrentThread.CurrentUICulture = (System.Globalization.CultureInfo) e.Argument;

            backgroundWorkerInitEnvironment.ReportProgress(0,
                Properties.Resources.InitStatus_LoadingData);
            // Read all properties
            PlugInAccessor.InitializeExtensionPlugIns();
            DataAccessor.LoadProperties();

            // When activating permissions read security definitions
            if (ConfigDataAccessor.PermissionsSettings.ActivatePermissions)
            {
                DataAccessor.SecurityGroupGetAll();
                // Get all global assigned security groups
                DataAccessor.SecurityAssignmentsGroupItemGet(Guid.Empty, Guid.Empty);
            }

            // Add all default parameters
            DataAccessor.ReadAndCacheDefaultParameters();
            // Get consoleuser
            DataAccessor.ConsoleUserGetAll();
            // Clear protocolls on startup
            DataAccessor.ClearProtocols();
            // Check for usage of obsolete properties stored earlier and remove it
            if (EnvironmentAccessor.CurrentEnvironment.EnvironmentType == EnvironmentTypes.Database)
                if (!ConfigDataAccessor.InternalSettings.CheckForPropertiesUsage)
                {
                    // Only for database environments, and only while the flag is unset. The flag
                    // is stored back through the InternalSettings setter before
                    // CheckForPropertiesUsage runs, so the check is marked done even if the scan
                    // throws.
                    var internalSettingsNew = ConfigDataAccessor.InternalSettings;
                    internalSettingsNew.CheckForPropertiesUsage = true;
                    ConfigDataAccessor.InternalSettings = internalSettingsNew;

                    CheckForPropertiesUsage();
                }

            // Initial setting for navigationtree
            advTreeNavigation.DragDropNodeCopyEnabled = DataAccessor.SecurityItemIsAllowedForIdent(SecurityIdents.CopyItems);

            e.Result = true;
        }

        /// <summary>
        /// Walks every item and deactivates the property usages the current user may not change on
        /// that item. Base roles need ChangeOfRoles, credential assignments need ChangeOfCreds, and
        /// base security needs SecurityItemAdmin. Any other usage is deactivated only when it is
        /// Local and the user lacks the "_EditPer_" ident. Each changed usage is written back on
        /// its own with PropertiesUsageSet.
        /// </summary>
        private void CheckForPropertiesUsage()
        {
            var items = DataAccessor.BaseItemGetAll();
            foreach (IBaseItem item in items)
            {
                var usedProperties = DataAccessor.PropertiesUsageGet(item.ItemId);
                foreach (IPropertiesItemUsage p in usedProperties)
                    if (p.PropertiesId == NodeRolePropertyIds.BaseRoles)
                    {
                        if (!DataAccessor.SecurityItemIsAllowedForIdent(item.ItemId, SecurityIdents.ChangeOfRoles))
                        {
                            p.UsageType = PropertiesUsageTypes.Deactivated;
                            // PropertiesUsageSet receives the changed usage p.
                            DataAccessor.PropertiesUsageSet(p);
                        }
                    }
                    else if (p.PropertiesId == NodeRolePropertyIds.CredAssignment)
                    {
                        if (!DataAccessor.SecurityItemIsAllowedForIdent(item.ItemId, SecurityIdents.ChangeOfCreds))
                        {
                            p.UsageType = PropertiesUsageTypes.Deactivated;
                            DataAccessor.PropertiesUsageSet(p);
                        }
                    }
                    else if (p.PropertiesId == NodeRolePropertyIds.BaseSecurity)
                    {
                        if (!DataAccessor.SecurityItemIsAllowedForIdent(item.ItemId, SecurityIdents.SecurityItemAdmin))
                        {
                            p.UsageType = PropertiesUsageTypes.Deactivated;
                            DataAccessor.PropertiesUsageSet(p);
                        }
                    }
                    else if (p.UsageType == PropertiesUsageTypes.Local &&
                             !DataAccessor.SecurityItemIsAllowedForIdent(item.ItemId, "_EditPer_"))
                    {
                        p.UsageType = PropertiesUsageTypes.Deactivated;
                        DataAccessor.PropertiesUsageSet(p);
                    }
            }
        }

        /// <summary>
        /// Runs on the UI thread once the worker finishes, and applies everything that touches
        /// controls. That covers the toolbar layout, status bar, tray icon, tooltips, navigation
        /// font, rotate interval, color style and security-dependent buttons. It then builds the
        /// trees, restores the docking layout, starts the session watcher and finally runs the
        /// offline or sync step.
        /// </summary>
        private void backgroundWorkerInitEnvironment_RunWorkerCompleted(object sender,
            System.ComponentModel.RunWorkerCompletedEventArgs e)
        {
            var internalSetting = ConfigDataAccessor.InternalSettings;
            var dotNetBarLayout = internalSetting.DotNetBarLayout;
            // When ResetUserLayout is set, both stored strings are treated as empty, so the
            // current layout and definition are kept. The flag is cleared only after both have
            // been checked, so the reset applies once.
            if (DataAccessor.ResetUserLayout)
                dotNetBarLayout = string.Empty;
            if (dotNetBarLayout != string.Empty)
                dotNetBarManager1.LayoutDefinition = dotNetBarLayout;
            var dotNetBarDef = internalSetting.DotNetBarDefinition;
            if (DataAccessor.ResetUserLayout)
                dotNetBarDef = string.Empty;
            if (dotNetBarDef != string.Empty)
                dotNetBarManager1.Definition = dotNetBarDef;
            DataAccessor.ResetUserLayout = false;

            var layoutSettings = ConfigDataAccessor.LayoutSettings;
            statusStrip1.Visible = !layoutSettings.HideStatusBar;

            SetAppTitle(string.Empty);

            // The tray icon starts hidden and is shown only for the WhenRunning notification
            // setting.
            notifyIcon1.Visible = false;
            if (ConfigDataAccessor.ApplicationSettings.SysTrayIconNotification ==
                SysTrayIconNotificationTypes.WhenRunning)
                notifyIcon1.Visible = true;

            superTooltip1.Enabled = false;
            if (ConfigDataAccessor.ConnectionSettings.ConnectionTooltip != ConnectionTooltipTypes.Disabled)
                superTooltip1.Enabled = true;

            advTreeNavigation.Font = new Font(layoutSettings.NavigationFontName,
                layoutSettings.NavigationFontSize,
                layoutSettings.NavigationFontStyle,
                System.Drawing.GraphicsUnit.Point,
                ((byte) (0)));
            advTreeNavigation.AntiAlias = layoutSettings.UseAntiAliasNavigationTree;

            var rotateInterval = ProfileAccessor.Profile.RotateInterval;
            // Only the intervals 1, 2, 5 and 10 map to a menu button. Any other stored value
            // checks none of them here.
            if (rotateInterval == 1)
                buttonItemRotate1Sec.Checked = true;
            else if (rotateInterval == 2)
                buttonItemRotate2Sec.Checked = true;
            else if (rotateInterval == 5)
                buttonItemRotate5Sec.Checked = true;
            else if (rotateInterval == 10)
                buttonItemRotate10Sec.Checked = true;

            try
            {
                // A color style that fails to apply is only reported as a warning, so startup
                // continues.
                StyleManager.ChangeStyle(ProfileAccessor.Profile.ColorStyle,
                    Color.Empty);
            }
            catch (Exception ex)
            {
                MessagesAccessor.Messages.AddMessage(this,
                    MessageTypes.Warning,
                    Properties.Resources.Error_Initialize_Environment,
                    ex);
            }
            ImagesAccessor.AddStoredImagesToList();
            // Set security
            SetGlobalSecurity();

            // realEnv is false for a Local environment. Security and user administration are
            // enabled only outside it. The security button also requires activated permissions and
            // the SecurityGroupsAdmin ident.
            var realEnv = (EnvironmentAccessor.CurrentEnvironment.EnvironmentType != EnvironmentTypes.Local);
            buttonItemSecurity.Enabled = realEnv && DataAccessor.SecurityItemIsAllowedForIdent(SecurityIdents.SecurityGroupsAdmin) &&
                                         ConfigDataAccessor.PermissionsSettings.ActivatePermissions;
            buttonItemAssignedSecurityGroups.Enabled = ConfigDataAccessor.PermissionsSettings.ActivatePermissions;
            buttonItemUsers.Enabled = realEnv && DataAccessor.SecurityItemIsAllowedForIdent(SecurityIdents.UserAccountsAdmin);

            // Set default Types for navigation
            if (EnvironmentAccessor.CurrentEnvironment.EnvironmentType == EnvironmentTypes.Local)
                SetProtectionModeButtons();
            else
                SetLoginMethodButtons();

            // Buttons and other Control states
            toolStripStatusLabelUser.Text = Properties.Resources.InitStatus_BuildingNavigation;
            // The connection manager is initialized with this form before the trees are built and
            // before SetDockingLayout, which reopens session tabs through it.
            ConnectionManagerAccessor.ConnectionManager.Initialize(this);
            BuildNavigationTree(false);
            BuildLayoutsViewsTree(false);

            // Set Desktop Layout
            toolStripStatusLabelUser.Text = Properties.Resources.InitStatus_SetLayout;
            // The dock manager handlers are attached before SetDockingLayout restores the windows.
            // AddDockingEvents attaches them only on its first call.
            AddDockingEvents();
            SetDockingLayout();
            // Focus goes to the navigation tree only if it is accessible after the layout restore.
            // Its window is then recorded as the last used navigation.
            if (advTreeNavigation.IsAccessible)
            {
                advTreeNavigation.Focus();
                m_LastUsedNavigation = dockWinNavigation;
            }

            AddMainFormEvents();

            toolStripStatusLabelUser.Text = Properties.Resources.InitStatus_SessionWatcher;
            CurrentEnvironmentLoaded = true;
            DataAccessor.InitializeSessionWatcher();

            toolStripStatusLabelUser.Text = Properties.Resources.StatusBar_UserLogin +
                                            vCCUser.GetUserIdentity().FullName;

            // Perform sync or offline mode
            if (DataAccessor.Offline)
            {
                // Offline mode takes precedence over any sync after start.
                SwitchOfflineMode(true);
            }
            else
            {
                // Pending offline changes are offered for sync only when
                // PerformSyncAfterProgramStart is on. Only an OK result from the OfflineSync
                // dialog clears the cache and rebuilds the tree.
                if (DataAccessor.PerformSyncAfterProgramStart)
                    if (DataAccessor.OfflineChangesExists())
                    {
                        var sync = new OfflineSync();
                        if (sync.ShowDialog() == DialogResult.OK)
                        {
                            // Refresh navigation
                            DataAccessor.ClearCache();
                            RefreshTree();
                        }
                    }
            }
            // Both the form's cursor and the current cursor are reset to the default once loading
            // has finished.
            Cursor = Cursors.Default;
            Cursor.Current = Cursors.Default;
        }

#endregion

        private void advTree1_BeforeNodeSelect(object sender,
            AdvTreeNodeCancelEventArgs e)
        {
        }

        /// <summary>
        /// Attaches the dock manager's activated, added, closing and context-menu handlers.
        /// m_AddEventsForDocking is cleared on the first call, so repeated calls do not attach the
        /// handlers a second time.
        /// </summary>
        private void AddDockingEvents()
        {
            if (m_AddEventsForDocking)
            {
                m_AddEventsForDocking = false;

                sandDockManager1.DockControlActivated +=
                    sandDockManager1_DockControlActivated;

                sandDockManager1.DockControlAdded +=
                    sandDockManager1_DockControlAdded;

                sandDockManager1.DockControlClosing +=
                    sandDockManager1_DockControlClosing;

                sandDockManager1.ShowControlContextMenu +=
                    sandDockManager1_ShowControlContextMenu;
            }
        }
    }
}
