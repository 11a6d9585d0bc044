/*
 * Handles the main window's menu commands for settings, security, users and layout reset, and
 * opens connection tabs, external-application tabs and tool windows through the SandDock manager
 * `sandDockManager1`. Each tool window follows the same path: a `Show*` method calls its
 * `CreateDockWin*` builder, then `OpenDockWindow` picks where the window appears. A builder
 * creates the `ExtendedDockWIndow` and its content control only once and keeps both in shared
 * fields; later calls activate or refresh the existing ones. Connection tabs wrap a
 * `ConnectionControl` in a new `DockableWindow` whose closing and connected events swap the
 * navigation tree icons and may save the layout at once.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Security.Permissions;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security.Principal;
using System.Resources;

using DevComponents.DotNetBar;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Access;
using CloudAdminCommon.Helper;
using CloudAdminCommon;
using CloudAdminCommon.Interfaces;
using CloudAdminAPI;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.Interfaces;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Access;
using CloudAdminConsole.Properties;
using CloudAdminResources;
using CloudAdminDataAccess.DataObjects;
using CloudAdminUI.DockControls;
using CloudAdminUI.Dialogs;
using BaseItem = CloudAdminAPI.DataObjects.BaseItem;

namespace CloudAdminConsole
{
    public partial class MainForm : System.Windows.Forms.Form, IConnectionPanel, IDesktop
    {
        /// <summary>
        /// Builds an in-memory `BaseItem` for the settings node: the settings id, no parent, a red
        /// folder image and the settings node type. The generic properties dialog can then edit the
        /// settings like any tree item. The dialog is shown modally.
        /// </summary>
        private void buttonItemSettings_Click(object sender, System.EventArgs e)
        {
            BaseItem baseItem = new BaseItem();
            baseItem.ItemId = ConfigDataAccessor.SettingsId;

            baseItem.ImageId = CloudAdminAPI.BaseIds.ImageIds.FolderRed;
            baseItem.NodeTypeId = NodeTypeIds.Settings;
            baseItem.ParentItemId = Guid.Empty;
            baseItem.Text = Properties.Resources.Settings;

            CustomPropertiesDialog dialog = new CustomPropertiesDialog(baseItem, null, true);

            dialog.ShowDialog();
        }

        private void buttonItemSecurity_Click(object sender, System.EventArgs e)
        {
            SecurityGroupsAdministration dialog = new SecurityGroupsAdministration();
            dialog.ShowDialog();
        }

        private void buttonItemUsers_Click(object sender, System.EventArgs e)
        {
            UsersAdministrationDialog dialog = new UsersAdministrationDialog();
            dialog.ShowDialog();
        }

        /// <summary>
        /// Asks for confirmation first. On Yes, it blanks the three stored layout strings (docking
        /// layout, bar definition and bar layout) and then restarts the application.
        /// </summary>
        private void buttonItemResetLayout_Click(object sender, System.EventArgs e)
        {
            TaskDialogInfo info = new TaskDialogInfo("JALVOTRO-RemoteDesktop 2018",
                eTaskDialogIcon.Help,
                Properties.Resources.ResetLayoutTitle,
                Properties.Resources.ResetLayoutDetails,
                eTaskDialogButton.No | eTaskDialogButton.Yes);
            if (TaskDialog.Show(this, info) == eTaskDialogResult.Yes)
            {
                InternalSettings internalSettings = ConfigDataAccessor.InternalSettings;
                internalSettings.DockingLayout = String.Empty;
                internalSettings.DotNetBarDefinition = String.Empty;
                internalSettings.DotNetBarLayout = String.Empty;
                // The changed settings object is written back through the accessor's setter rather
                // than only changed on the local reference.
                ConfigDataAccessor.InternalSettings = internalSettings;
                // The flag is switched off before `RestartApp`, so any code that checks
                // `m_SaveLayoutData` during the restart sees layout saving disabled and the blank
                // values just stored stay in place.
                this.m_SaveLayoutData = false;
                RestartApp();
            }
        }

        /// <summary>
        /// `AddNewOverviewDocument` creates the overview if needed and opens it. `GotoOverview`
        /// then opens it again and gives it focus, so it ends up in front even if it was already
        /// open behind other tabs.
        /// </summary>
        private void buttonItemWindowOverview_Click(object sender, System.EventArgs e)
        {
            AddNewOverviewDocument();
            GotoOverview();
        }

        private void buttonItemWindowNavigation_Click(object sender, System.EventArgs e)
        {
            ShowNavigation();
        }

        private void buttonItemWindowLayoutsViews_Click(object sender, System.EventArgs e)
        {
            ShowLayoutsViews();
        }

        private void buttonItemWindowMessages_Click(object sender, System.EventArgs e)
        {
            ShowMessages();
        }

        private void buttonItemComponentsCheck_Click(object sender, System.EventArgs e)
        {
            ShowComponentsCheck();
        }

        private void commandMessagesWindow_Executed(object sender, System.EventArgs e)
        {
            ShowMessages();
        }

        /// <summary>
        /// Creates one dock window per connection, titled with the item text, and returns the
        /// hosted `ConnectionControl` as the document. Each call makes a new window, so opening the
        /// same item twice gives two tabs.
        /// </summary>
        public IConnectionDocument AddNewConnectionDocument(ConnectionParameter connectionParams)
        {
            TD.SandDock.DockableWindow dockWin = new TD.SandDock.DockableWindow();
            AllowAllDocking(dockWin, true);

            dockWin.AllowClose = true;
            dockWin.Manager = sandDockManager1;
            // With `Dispose` as the close action, closing the tab destroys the window and its
            // connection control instead of hiding them, so a connection tab is never reopened.
            dockWin.CloseAction = TD.SandDock.DockControlCloseAction.Dispose;
            dockWin.Text = connectionParams.BaseItem.Text;

            // A stored `TabId` becomes the window `Guid`, so the manager can match the window to a
            // saved layout slot. New tabs and internal help links instead get a floating size from
            // the remote resolution plus window borders and caption, and 27 more pixels when a tab
            // toolbar is shown. Example: 1024x768 with 4-pixel borders, a 23-pixel caption and a
            // toolbar gives 1032 by 768+23+8+27 = 826.
            if (!connectionParams.TabId.Equals(Guid.Empty) && connectionParams.BaseItem.ItemId != ConnectionManager.ID_FOR_INTERNAL_HELPLINKS)
            {
                dockWin.Guid = connectionParams.TabId;
            }
            else
            {
                // Window will be placed on center. Set initial size (windows title + space left/right)
                dockWin.FloatingSize =
                        new Size(connectionParams.DisplayProperties.ResolutionX + SystemInformation.FrameBorderSize.Width * 2,
                            connectionParams.DisplayProperties.ResolutionY + SystemInformation.CaptionHeight +
                            SystemInformation.FrameBorderSize.Height * 2 +
                            (ConfigDataAccessor.LayoutSettings.ToolbarPositionTab == ToolbarPosition.None ? 0 : 27));
            }

            // The control receives the dock window so it can host itself in it.
            ConnectionControl conn = new ConnectionControl(connectionParams, dockWin);

            // These handlers keep the navigation tree icons in step with the session state.
            conn.DocumentClosing += DocumentClosing;
            conn.OnConnected += OnConnected;

            // This runs after `AllowAllDocking`, so turning every rule off here overrides the
            // earlier "allow all". The window then stays in the place where it is first opened.
            if (ConfigDataAccessor.ConnectionSettings.DeactivateDocking)
            {
                dockWin.DockingRules.AllowDockBottom = false;
                dockWin.DockingRules.AllowDockLeft = false;
                dockWin.DockingRules.AllowDockRight = false;
                dockWin.DockingRules.AllowDockTop = false;
                dockWin.DockingRules.AllowTab = false;
                dockWin.DockingRules.AllowFloat = false;
            }

            // Only windows with no restored `Guid`, no `TabId`, or the help-links id are opened by
            // this method. A window whose `Guid` came from a stored `TabId` is returned without an
            // open call here.
            if (dockWin.Guid.Equals(Guid.Empty) || connectionParams.TabId.Equals(Guid.Empty) || connectionParams.BaseItem.ItemId.Equals(ConnectionManager.ID_FOR_INTERNAL_HELPLINKS))
            {
                // Full-screen sessions open as a centred document tab. `OnConnected` later
                // switches the client control itself to full screen.
                if (connectionParams.DisplayProperties.ConnectionPlace == ConnectionPlace.FullScreen)
                {
                    dockWin.OpenDocked(TD.SandDock.ContainerDockLocation.Center, TD.SandDock.WindowOpenMethod.OnScreenActivate);
                }
                else if (connectionParams.MonitorId >= 0 && connectionParams.MonitorId <= Screen.AllScreens.Length - 1)
                {
                    Screen currentScreen = Screen.AllScreens[connectionParams.MonitorId];

                    // A custom position is taken as absolute screen coordinates with the window's
                    // current size. Otherwise the window floats at the top-left of the chosen
                    // monitor's working area.
                    if (connectionParams.UseCustomPosition)
                        dockWin.OpenFloating(new Rectangle(connectionParams.PositionX, connectionParams.PositionY, dockWin.Width, dockWin.Height), TD.SandDock.WindowOpenMethod.OnScreenActivate);
                    else
                        dockWin.OpenFloating(new Rectangle(currentScreen.WorkingArea.Left, currentScreen.WorkingArea.Top, dockWin.Width, dockWin.Height), TD.SandDock.WindowOpenMethod.OnScreenActivate);
                }
                else
                {
                    // Without a usable monitor, a custom position is used with the remote
                    // resolution as the size. Otherwise the manager picks the floating position.
                    if (connectionParams.UseCustomPosition)
                        dockWin.OpenFloating(new Rectangle(connectionParams.PositionX, connectionParams.PositionY, connectionParams.DisplayProperties.ResolutionX, connectionParams.DisplayProperties.ResolutionY),
                            TD.SandDock.WindowOpenMethod.OnScreenActivate);
                    else
                        dockWin.OpenFloating(TD.SandDock.WindowOpenMethod.OnScreenActivate);
                }
            }

            return conn;
        }
        /// <summary>
        /// `ShowOverview` calls `CreateDockWinOverview` again, so the window and control must
        /// already be built once before the call. The returned value is the shared
        /// `m_OverviewControl` field, not a new control.
        /// </summary>
        public IOverviewDocument AddNewOverviewDocument()
        {
            CreateDockWinOverview();
            ShowOverview();

            return m_OverviewControl;
        }
        /// <summary>
        /// The control is only created and wired to its start and stop events here. It gets a
        /// window when it is passed to `StartExtApp`.
        /// </summary>
        public IExtAppDocument AddNewExtAppDocument()
        {
            ExternalAppControl extApp = new ExternalAppControl();
            extApp.AppStarted += extApp_AppStarted;
            extApp.AppStopped += extApp_AppStopped;

            return extApp;
        }

        private void extApp_AppStarted(Guid id, CloudAdminCommon.Interfaces.IExtAppDocument document)
        {
        }

        private void extApp_AppStopped(Guid id, CloudAdminCommon.Interfaces.IExtAppDocument document)
        {
        }

        /// <summary>
        /// Does nothing until the navigation control exists, so a view set before then is not
        /// remembered here.
        /// </summary>
        public void SetActiveView(string displayText, string xmlData)
        {
            if (m_NavigationControl != null)
            {
                m_NavigationControl.SetActiveView(displayText, xmlData);
            }
        }

        /// <summary>
        /// If the window belongs to the loaded layout, is collapsed, or is already open, it is just
        /// opened at its current place. A default placement chosen by `id` applies only on a true
        /// first open: navigation docks left, messages bottom, quick connect floats, the listed
        /// log, overview, components and find windows open as document tabs, and any other id uses
        /// the manager's default.
        /// </summary>
        private void OpenDockWindow(Guid id, ExtendedDockWIndow dockWin, TD.SandDock.ContainerDockLocation dockLocation, Control focusControl)
        {
            if (IsWindowInLayout(id))
            {
                dockWin.Open(TD.SandDock.WindowOpenMethod.OnScreenActivate);
            }
            else if (dockWin.Collapsed)
            {
                dockWin.Open(TD.SandDock.WindowOpenMethod.OnScreenActivate);
            }
            else if (dockWin.IsOpen)
            {
                dockWin.Open(TD.SandDock.WindowOpenMethod.OnScreenActivate);
            }
            else
            {
                if (id == GUID_NAVIGATION_WINDOW)
                {
                    // On a first open, `ShowNavigation` ends up here and docks the window at the
                    // left edge.
                    dockWin.OpenDocked(TD.SandDock.ContainerDockLocation.Left);
                }
                else if (id == GUID_MESSAGES_WINDOW)
                {
                    dockWin.OpenDocked(TD.SandDock.ContainerDockLocation.Bottom);
                }
                else if (id == GUID_OVERVIEW_WINDOW)
                {
                    dockWin.OpenDocument(TD.SandDock.WindowOpenMethod.OnScreenActivate);
                }
                else if (id == GUID_COMPONENTS_WINDOW)
                {
                    dockWin.OpenDocument(TD.SandDock.WindowOpenMethod.OnScreenActivate);
                }
                else if (id == GUID_CHANGELOG_WINDOW)
                {
                    dockWin.OpenDocument(TD.SandDock.WindowOpenMethod.OnScreenActivate);
                }
                else if (id == GUID_ERRORLOG_WINDOW)
                {
                    dockWin.OpenDocument(TD.SandDock.WindowOpenMethod.OnScreenActivate);
                }
                else if (id == GUID_SECURITYLOG_WINDOW)
                {
                    dockWin.OpenDocument(TD.SandDock.WindowOpenMethod.OnScreenActivate);
                }
                else if (id == GUID_LOGBOOK_WINDOW)
                {
                    dockWin.OpenDocument(TD.SandDock.WindowOpenMethod.OnScreenActivate);
                }
                else if (id == GUID_HISTORY_WINDOW)
                {
                    dockWin.OpenDocument(TD.SandDock.WindowOpenMethod.OnScreenActivate);
                }
                else if (id == GUID_QUICKCONNECT_WINDOW)
                {
                    dockWin.OpenFloating(TD.SandDock.WindowOpenMethod.OnScreenActivate);
                }
                else if (id == GUID_FIND_WINDOW)
                {
                    dockWin.OpenDocument(TD.SandDock.WindowOpenMethod.OnScreenActivate);
                }
                else
                {
                    dockWin.Open(TD.SandDock.WindowOpenMethod.OnScreenActivate);
                }
            }

            // Focus moves to the content control after opening so keyboard input goes to it.
            // Navigation and layouts views pass `null` and keep whatever focus `Open` left.
            if (focusControl != null)
            {
                focusControl.Focus();
            }
        }

        /// <summary>
        /// Besides the general focus given to the find control, the search field itself is focused
        /// so typing can start at once.
        /// </summary>
        public void ShowFindItems()
        {
            CreateDockWinFind();
            OpenDockWindow(GUID_FIND_WINDOW, dockWinFind, TD.SandDock.ContainerDockLocation.Bottom, m_FindControl);

            m_FindControl.FocusSearchField();
        }

        private void ShowMessages()
        {
            CreateDockWinMessages();
            OpenDockWindow(GUID_MESSAGES_WINDOW, dockWinMessages, TD.SandDock.ContainerDockLocation.Bottom, m_MessagesControl);
        }

        private void ShowQuickConnect()
        {
            CreateDockWinQuickConnect();
            // The quick-connect window is opened and then passed to `CheckWindowsVisibleArea`.
            OpenDockWindow(GUID_QUICKCONNECT_WINDOW, dockWinQuickConnect, TD.SandDock.ContainerDockLocation.Bottom, m_QuickConnectControl);
            CheckWindowsVisibleArea(dockWinQuickConnect);
        }

        private void ShowLogbook()
        {
            CreateDockWinLogbook();
            OpenDockWindow(GUID_LOGBOOK_WINDOW, dockWinLogbook, TD.SandDock.ContainerDockLocation.Center, m_ComputerLogControl);
        }

        private void ShowErrorLog()
        {
            CreateDockWinErrorLog();
            OpenDockWindow(GUID_ERRORLOG_WINDOW, dockWinErrorLog, TD.SandDock.ContainerDockLocation.Center, m_ErrorLogControl);
        }

        private void ShowChangeLog()
        {
            CreateDockWinChangeLog();
            OpenDockWindow(GUID_CHANGELOG_WINDOW, dockWinChangeLog, TD.SandDock.ContainerDockLocation.Center, m_ChangeLogControl);
        }

        private void ShowSecurityLog()
        {
            CreateDockWinSecurityLog();
            OpenDockWindow(GUID_SECURITYLOG_WINDOW, dockWinSecurityLog, TD.SandDock.ContainerDockLocation.Center, m_SecurityLogControl);
        }

        private void ShowNavigation()
        {
            CreateDockWinNavigation();
            OpenDockWindow(GUID_NAVIGATION_WINDOW, dockWinNavigation, TD.SandDock.ContainerDockLocation.Center, null);
        }

        private void ShowLayoutsViews()
        {
            CreateDockWinLayoutsViews();
            OpenDockWindow(GUID_LAYOUTSVIEWS_WINDOW, dockWinLayoutsViews, TD.SandDock.ContainerDockLocation.Center, null);
        }

        private void ShowHistory()
        {
            CreateDockWinHistory();
            OpenDockWindow(GUID_HISTORY_WINDOW, dockWinHistory, TD.SandDock.ContainerDockLocation.Center, m_HistoryControl);
        }

        private void ShowOverview()
        {
            CreateDockWinOverview();
            OpenDockWindow(GUID_OVERVIEW_WINDOW, dockWinOverview, TD.SandDock.ContainerDockLocation.Center, m_OverviewControl);
        }

        /// <summary>
        /// Does nothing until the overview window has been created by `CreateDockWinOverview`.
        /// </summary>
        internal void GotoOverview()
        {
            if (dockWinOverview != null)
            {
                dockWinOverview.Open();
                dockWinOverview.Focus();
            }
        }

        public void ShowComponentsCheck()
        {
            CreateDockWinComponentsCheck();
            OpenDockWindow(GUID_COMPONENTS_WINDOW, dockWinComponents, TD.SandDock.ContainerDockLocation.Center, m_ComponentCheckControl);
        }

        /// <summary>
        /// Forwards with `Guid.Empty` as the credential id.
        /// </summary>
        public void StartExtApp(IExtAppDocument document, ExtAppParameter extappParams, bool noArgs)
        {
            StartExtApp(document, extappParams, noArgs, Guid.Empty);
        }
        /// <summary>
        /// Only an `ExternalAppControl` is hosted; any other document, or `null`, is ignored. The
        /// order is: start the app with the new window, record history, configure the window,
        /// fill-dock the control, open it as a centred tab, and only then call `Grab`. Any
        /// exception is reported to the message list, and the window is closed if it was created.
        /// </summary>
        public void StartExtApp(IExtAppDocument document, ExtAppParameter extappParams, bool noArgs, Guid credId)
        {
            TD.SandDock.DockableWindow dockWin = null;
            try
            {
                if (document != null && document is ExternalAppControl)
                {
                    dockWin = new TD.SandDock.DockableWindow();

                    ExternalAppControl extApp = (ExternalAppControl)document;
                    extApp.Start(extappParams, dockWin, noArgs, credId);

                    // History is written before the window is shown, so it stays recorded even if
                    // a later step throws.
                    DataAccessor.AddConnectionHistoryItem(extappParams);

                    dockWin.AllowClose = true;
                    dockWin.Manager = sandDockManager1;

                    AllowAllDocking(dockWin, true);

                    ((UserControl)document).Dock = DockStyle.Fill;
                    dockWin.Controls.Add((UserControl)document);
                    dockWin.OpenDocked(TD.SandDock.ContainerDockLocation.Center, TD.SandDock.WindowOpenMethod.OnScreenActivate);

                    extApp.Grab(extappParams);
                }
            }
            catch (Exception exc)
            {
                // The detail text is the inner exception's message when there is one, otherwise an
                // empty string; the exception itself is attached.
                MessagesAccessor.Messages.AddMessage(this, MessageTypes.Error, exc.Message, exc.InnerException != null ? exc.InnerException.Message : string.Empty, exc);
                if (dockWin != null)
                {
                    dockWin.Close();
                }
            }
        }

        /// <summary>
        /// Does nothing when the quick-connect control has not been created.
        /// </summary>
        public void RefreshQuickConnect()
        {
            if (m_QuickConnectControl != null)
            {
                m_QuickConnectControl.LoadData();
            }
        }

        /// <summary>
        /// A profile image size of exactly 16 selects 16-pixel images; every other value, for
        /// example 24 or 32, selects the 24-pixel set. An empty `imageId` restores the node's own
        /// image, looked up from its `DataKey`, which is cast to `Guid`.
        /// </summary>
        public void ChangeNodeImage(DevComponents.AdvTree.Node node, Guid imageId)
        {
            if (ProfileAccessor.Profile.ImageSize == 16)
            {
                if (Guid.Empty.Equals(imageId))
                {
                    node.Image = ImagesAccessor.GetImage16((Guid)node.DataKey);
                }
                else
                {
                    node.Image = ImagesAccessor.GetImage16(imageId);
                }
            }
            else
            {
                if (Guid.Empty.Equals(imageId))
                {
                    node.Image = ImagesAccessor.GetImage24((Guid)node.DataKey);
                }
                else
                {
                    node.Image = ImagesAccessor.GetImage24(imageId);
                }
            }
        }

        /// <summary>
        /// Finds the node by item id in the navigation tree. An id with no node is ignored.
        /// </summary>
        public void ChangeNodeImage(Guid itemId, Guid imageId)
        {
            DevComponents.AdvTree.Node node = TreeHelper.GetNodeById(this.advTreeNavigation.Nodes, itemId);
            if (node != null)
            {
                ChangeNodeImage(node, imageId);
            }
        }

        /// <summary>
        /// Resets icons only for items with a real id, and only when exactly one opened connection
        /// is listed for the item. With two sessions on the same item, closing one keeps the
        /// connected icon. Favorites that point at the item are reset too, so both copies in the
        /// tree match.
        /// </summary>
        private void DocumentClosing(IConnectionDocument connDoc)
        {
            if (!Guid.Empty.Equals(connDoc.ConnectionParameter.BaseItem.ItemId) && ConnectionManagerAccessor.ConnectionManager.GetOpenedConnections(connDoc.ConnectionParameter.BaseItem.ItemId).Count == 1)
            {
                ChangeNodeImage(connDoc.ConnectionParameter.BaseItem.ItemId, Guid.Empty);
                foreach (IBaseItem baseItem in DataAccessor.SearchFavoritesItem(connDoc.ConnectionParameter.BaseItem.ItemId))
                {
                    ChangeNodeImage(baseItem.ItemId, Guid.Empty);
                }
            }

            // When immediate saving is on, every closing tab triggers a save of layout and
            // connections.
            if (ConfigDataAccessor.ApplicationSettings.SaveLayoutAndConnectionsImmediately)
            {
                LayoutHelper.SaveLayoutAndConnectionSettings();
            }
        }

        /// <summary>
        /// Marks the item and its favorites as connected unless the item id is empty or the
        /// connected icon is turned off in the connection settings.
        /// </summary>
        private void OnConnected(IConnectionDocument connDoc)
        {
            if (!Guid.Empty.Equals(connDoc.ConnectionParameter.BaseItem.ItemId) && !ConfigDataAccessor.ConnectionSettings.DoNotShowConnectedIconInTreeView)
            {
                ChangeNodeImage(connDoc.ConnectionParameter.BaseItem.ItemId, ImageIds.Connection_Connected);

                foreach (IBaseItem baseItem in DataAccessor.SearchFavoritesItem(connDoc.ConnectionParameter.BaseItem.ItemId))
                {
                    ChangeNodeImage(baseItem.ItemId, ImageIds.Connection_Connected);
                }
            }

            // A session placed in full screen is switched to full screen inside its client control
            // once it has connected.
            if (connDoc.ClientControl != null && connDoc.ConnectionParameter.ConnPlace == ConnectionPlace.FullScreen)
            {
                connDoc.ClientControl.FullScreen();
            }

            // Saves layout and connections after each successful connect when immediate saving is
            // on.
            if (ConfigDataAccessor.ApplicationSettings.SaveLayoutAndConnectionsImmediately)
            {
                LayoutHelper.SaveLayoutAndConnectionSettings();
            }
        }

        /// <summary>
        /// Enables every docking option, hides the options button, and sets `PersistState` so the
        /// window's state is kept by the manager.
        /// </summary>
        private static void AllowAllDocking(TD.SandDock.DockControl dockControl, bool connectionTab)
        {
            dockControl.DockingRules.AllowFloat = true;
            dockControl.DockingRules.AllowDockBottom = true;
            dockControl.DockingRules.AllowDockLeft = true;
            dockControl.DockingRules.AllowDockRight = true;
            dockControl.DockingRules.AllowDockTop = true;
            dockControl.DockingRules.AllowTab = true;
            dockControl.ShowOptions = false;
            dockControl.PersistState = true;
        }

        /// <summary>
        /// All tool-window builders follow the same pattern. The first call creates the window with
        /// a fixed `Guid`, which ties it to saved layouts and to the id checks in `OpenDockWindow`;
        /// later calls only activate it. The content control is created and added once, and later
        /// calls reload its data with `RefreshData`.
        /// </summary>
        private void CreateDockWinErrorLog()
        {
            if (dockWinErrorLog == null)
            {
                dockWinErrorLog = new ExtendedDockWIndow();
                AllowAllDocking(dockWinErrorLog, false);
                // Only the error log sets a floating size (550x400), as well as a docked size of
                // 515x318.
                dockWinErrorLog.FloatingSize = new Size(550, 400);
                dockWinErrorLog.Manager = sandDockManager1;
                dockWinErrorLog.Size = new Size(515, 318);
                dockWinErrorLog.Guid = GUID_ERRORLOG_WINDOW;
                dockWinErrorLog.TabImage = Images.scroll_error16;
                dockWinErrorLog.Text = Properties.Resources.ErrorLogDialog_Title;
            }
            else
            {
                dockWinErrorLog.Activate();
            }

            if (m_ErrorLogControl == null)
            {
                m_ErrorLogControl = new ErrorLogControl();
                m_ErrorLogControl.Dock = DockStyle.Fill;
                m_ErrorLogControl.FloatWindowIcon = Icons.scroll_error;
                dockWinErrorLog.Controls.Add(m_ErrorLogControl);

                // The dock-situation handler is called directly with `null` arguments so the new
                // control's initial state is applied without waiting for a real docking change.
                DockControl_DockSituationChanged(dockWinErrorLog, null);
                // Hooks the window's close handling for this control.
                AddCloseEvent(dockWinErrorLog, m_ErrorLogControl);
            }
            else
            {
                m_ErrorLogControl.RefreshData();
            }
        }

        /// <summary>
        /// Same build-once pattern as the error log, with a flat border and no preset sizes.
        /// </summary>
        private void CreateDockWinChangeLog()
        {
            if (dockWinChangeLog == null)
            {
                dockWinChangeLog = new ExtendedDockWIndow();
                AllowAllDocking(dockWinChangeLog, false);
                dockWinChangeLog.Manager = sandDockManager1;
                dockWinChangeLog.BorderStyle = TD.SandDock.Rendering.BorderStyle.Flat;
                dockWinChangeLog.Guid = GUID_CHANGELOG_WINDOW;
                dockWinChangeLog.TabImage = Images.scroll_information16;
                dockWinChangeLog.Text = Properties.Resources.ChangeLogDialog_Title;
            }
            else
            {
                dockWinChangeLog.Activate();
            }

            if (m_ChangeLogControl == null)
            {
                m_ChangeLogControl = new ChangeLogControl();
                m_ChangeLogControl.Dock = DockStyle.Fill;
                m_ChangeLogControl.FloatWindowIcon = Icons.scroll_information;
                dockWinChangeLog.Controls.Add(m_ChangeLogControl);

                DockControl_DockSituationChanged(dockWinChangeLog, null);
                AddCloseEvent(dockWinChangeLog, m_ChangeLogControl);
            }
            else
            {
                m_ChangeLogControl.RefreshData();
            }
        }

        /// <summary>
        /// Same build-once pattern for the security log, with a flat border.
        /// </summary>
        private void CreateDockWinSecurityLog()
        {
            if (dockWinSecurityLog == null)
            {
                dockWinSecurityLog = new ExtendedDockWIndow();
                AllowAllDocking(dockWinSecurityLog, false);
                dockWinSecurityLog.Manager = sandDockManager1;
                dockWinSecurityLog.BorderStyle = TD.SandDock.Rendering.BorderStyle.Flat;
                dockWinSecurityLog.Guid = GUID_SECURITYLOG_WINDOW;
                dockWinSecurityLog.TabImage = Images.document_lock16;
                dockWinSecurityLog.Text = Properties.Resources.SecurityLogDialog_Title;
            }
            else
            {
                dockWinSecurityLog.Activate();
            }

            if (m_SecurityLogControl == null)
            {
                m_SecurityLogControl = new SecurityLogControl();
                m_SecurityLogControl.Dock = DockStyle.Fill;
                m_SecurityLogControl.FloatWindowIcon = Icons.document_lock;
                dockWinSecurityLog.Controls.Add(m_SecurityLogControl);

                DockControl_DockSituationChanged(dockWinSecurityLog, null);
                AddCloseEvent(dockWinSecurityLog, m_SecurityLogControl);
            }
            else
            {
                m_SecurityLogControl.RefreshData();
            }
        }

        /// <summary>
        /// The logbook is built once like the other log windows. It is never refreshed on later
        /// calls; instead it follows the navigation selection.
        /// </summary>
        private void CreateDockWinLogbook()
        {
            if (dockWinLogbook == null)
            {
                dockWinLogbook = new ExtendedDockWIndow();
                AllowAllDocking(dockWinLogbook, false);
                dockWinLogbook.Manager = sandDockManager1;
                dockWinLogbook.BorderStyle = TD.SandDock.Rendering.BorderStyle.Flat;
                dockWinLogbook.Guid = GUID_LOGBOOK_WINDOW;
                dockWinLogbook.TabImage = Images.scroll2_edit16;
                dockWinLogbook.Text = Properties.Resources.DialogLogbook_Title;
            }
            else
            {
                dockWinLogbook.Activate();
            }

            if (m_ComputerLogControl == null)
            {
                m_ComputerLogControl = new ComputerLogControl();
                m_ComputerLogControl.Dock = DockStyle.Fill;
                m_ComputerLogControl.FloatWindowIcon = Icons.scroll2_edit;
                dockWinLogbook.Controls.Add(m_ComputerLogControl);

                DockControl_DockSituationChanged(dockWinLogbook, null);
                AddCloseEvent(dockWinLogbook, m_ComputerLogControl);
            }

            // The selected node's `Tag` is cast to `Guid`. The logbook is pointed at that item
            // only when the item is found and the window is visible, so a hidden logbook keeps its
            // previous item.
            if (advTreeNavigation.SelectedNode != null)
            {
                Guid id = (Guid)advTreeNavigation.SelectedNode.Tag;
                IBaseItem item = DataAccessor.BaseItemGet(id);
                if (item != null && m_ComputerLogControl != null && dockWinLogbook.Visible)
                {
                    m_ComputerLogControl.SetCurrentItem(id, item.Text);
                }
            }
        }

        /// <summary>
        /// Builds the components-check window and control once, and refreshes the control on later
        /// calls.
        /// </summary>
        private void CreateDockWinComponentsCheck()
        {
            if (dockWinComponents == null)
            {
                dockWinComponents = new ExtendedDockWIndow();
                AllowAllDocking(dockWinComponents, false);
                dockWinComponents.Manager = sandDockManager1;
                dockWinComponents.Guid = GUID_COMPONENTS_WINDOW;
                dockWinComponents.TabImage = Images.crystal_ball16;
                dockWinComponents.Text = Properties.Resources.DialogComponentsCheck_Title;
            }
            else
            {
                dockWinComponents.Activate();
            }

            if (m_ComponentCheckControl == null)
            {
                m_ComponentCheckControl = new ComponentsCheckControl();
                m_ComponentCheckControl.Dock = DockStyle.Fill;
                m_ComponentCheckControl.FloatWindowIcon = Icons.crystal_ball;
                dockWinComponents.Controls.Add(m_ComponentCheckControl);
                DockControl_DockSituationChanged(dockWinComponents, null);
            }
            else
            {
                m_ComponentCheckControl.RefreshData();
            }

            // Focuses the window after building or refreshing, even when `OpenDockWindow` has not
            // yet run.
            dockWinComponents.Focus();
        }
    }
}
