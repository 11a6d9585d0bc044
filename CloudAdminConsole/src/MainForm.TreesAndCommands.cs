/*
 * Builds and rebuilds the two docked item trees of the main form (navigation and layouts/views)
 * and handles the tree commands: properties, rename, refresh, delete, cut, copy, paste and
 * switching environments. A rebuild first decides which nodes should end up expanded and selected,
 * either from the live tree or from saved settings, and stores that in TreeBuilder. It then clears
 * the tree, fetches root items from DataAccessor and lets TreeBuilder.CreateRootNodes recreate the
 * nodes. Commands work on the item Guid kept in each node's Tag, mapping link node ids through
 * TreeBuilder.m_LinkedItems to the real item ids. Delete runs on a BackgroundWorker inside a
 * DataAccessor transaction that is opened in DoWork and ended in RunWorkerCompleted, while a
 * progress window is shown. Paste runs on the UI thread in its own transaction and shares the
 * firstPastedGuid field with CopyNodesToItem.
 */
namespace CloudAdminConsole
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Runtime.InteropServices;
    using System.Text;
    using System.Threading;
    using System.Windows.Forms;
    using CloudAdminAPI.Access;
    using CloudAdminAPI.BaseIds;
    using CloudAdminAPI.DataObjects;
    using CloudAdminAPI.Interfaces;
    using CloudAdminCommon.Access;
    using CloudAdminCommon.DataObjects;
    using CloudAdminCommon.Dialogs;
    using CloudAdminCommon.Helper;
    using CloudAdminCommon.Security;
    using DevComponents.AdvTree;
    using DevComponents.DotNetBar;
    using TD.SandDock;
    using Resources = CloudAdminConsole.Properties.Resources;
    using BaseItem = CloudAdminAPI.DataObjects.BaseItem;

    public partial class MainForm : Form, CloudAdminCommon.Interfaces.IConnectionPanel, CloudAdminAPI.Interfaces.IDesktop
    {
        #region Private Member

        /// <summary>
        /// Switches every bar, the connections context menu and the navigation tree together, so
        /// BuildNavigationTree can block user input while nodes are cleared and recreated.
        /// </summary>
        private void SetMenuAndToolbarsEnabled(bool enabled)
        {
            barToolbar.Enabled = enabled;
            barMenu.Enabled = enabled;
            barAdministration.Enabled = enabled;
            contextMenuStripConnections.Enabled = enabled;
            advTreeNavigation.Enabled = enabled;
        }

        /// <summary>
        /// With refreshOnly true, the expanded nodes and the selection are read from the live tree,
        /// so the user's view survives the rebuild. With false (a full build), they come from saved
        /// settings, and only when the matching option is on. Both values are handed to TreeBuilder
        /// before CreateRootNodes, which reads them.
        /// </summary>
        private void BuildNavigationTree(bool refreshOnly)
        {
            Cursor = Cursors.WaitCursor;
            // Checked by commandRefresh_Executed and RefreshTree, which start no new rebuild while
            // it is set. This method sets it but does not clear it.
            m_BuildNavigationTreeActive = true;
            SetMenuAndToolbarsEnabled(false);

            if (refreshOnly)
            {
                // Must be read before the nodes are cleared further down, because after clearing
                // there is nothing left to read.
                TreeBuilder.ExpandedNodes = TreeBuilder.ExpandedNodesGet(advTreeNavigation.Nodes, null);
                if (advTreeNavigation.SelectedNode != null)
                {
                    // Node tags hold the item Guid, so this cast expects the selected node to
                    // carry one.
                    TreeBuilder.SelectedNodeId = (Guid)advTreeNavigation.SelectedNode.Tag;
                }
                else
                {
                    // Guid.Empty tells TreeBuilder there is no selection to restore.
                    TreeBuilder.SelectedNodeId = Guid.Empty;
                }
            }
            else
            {
                // On a full build the expanded state is restored only when the user chose to save
                // the tree view; null means nothing is expanded on purpose.
                if (ConfigDataAccessor.ApplicationSettings.SaveTreeView)
                {
                    TreeBuilder.ExpandedNodes = ConfigDataAccessor.InternalSettings.ExpandedNodes;
                }
                else
                {
                    TreeBuilder.ExpandedNodes = null;
                }

                // The last selected node is reselected only when that option is on.
                if (ConfigDataAccessor.ApplicationSettings.SaveLastSelectedNode)
                {
                    TreeBuilder.SelectedNodeId = ConfigDataAccessor.InternalSettings.LastSelectedNode;
                }
                else
                {
                    TreeBuilder.SelectedNodeId = Guid.Empty;
                }
            }

            // Old nodes are dropped so CreateRootNodes builds the tree from scratch.
            if (advTreeNavigation.Nodes != null)
            {
                advTreeNavigation.Nodes.Clear();
            }

            List<IBaseItem> navRootItems = DataAccessor.GetRootItems(NavigatorContext.Navigator);

            // Items whose stored credential password is invalid get a warning icon before the
            // nodes are created, so the nodes built from them show that icon.
            if ((DataAccessor.InvalidCredPasswords != null) && (DataAccessor.InvalidCredPasswords.Count > 0))
            {
                foreach (Guid invalidItemId in DataAccessor.InvalidCredPasswords)
                {
                    IBaseItem invalidItem = DataAccessor.BaseItemGet(invalidItemId);
                    if (invalidItem != null)
                    {
                        invalidItem.ImageId = ImageIds.Credential_Invalid;
                    }
                }
            }

            // In offline mode the offline user id is set before any node is created from the
            // items.
            if (DataAccessor.Offline)
            {
                DataAccessor.SetOfflineUserId();
            }

            TreeBuilder.CreateRootNodes(navRootItems, advTreeNavigation, null, ProfileAccessor.Profile.ImageSize, false);

            // The navigation control re-checks its filter, since the nodes it filtered were
            // replaced.
            if (m_NavigationControl != null)
            {
                m_NavigationControl.CheckFilterAfterRefresh();
            }

            // Called with null arguments to bring the selection-dependent UI in line with the
            // rebuilt tree and its restored selection.
            advTree1_SelectionChanged(null, null);

            // The credential warning dialog and its log entry appear only on a full build, so a
            // manual refresh does not repeat them.
            if (!refreshOnly)
            {
                if ((DataAccessor.InvalidCredPasswords != null) && (DataAccessor.InvalidCredPasswords.Count > 0))
                {
                    TaskDialog.Show(
                        this,
                        new TaskDialogInfo(
                            "JALVOTRO-RemoteDesktop 2018",
                            eTaskDialogIcon.Warning,
                            Resources.InvalidCredTitle,
                            Resources.InvalidCredDetails,
                            eTaskDialogButton.Ok));
                    try
                    {
                        // Builds one log line for all invalid items. For example, one known item
                        // and one id that no longer resolves give "ID: <id1> - Server1     ID:
                        // <id2> - ???     ".
                        StringBuilder idList = new StringBuilder();
                        foreach (Guid invalidItemId in DataAccessor.InvalidCredPasswords)
                        {
                            IBaseItem invalidItem = DataAccessor.BaseItemGet(invalidItemId);
                            idList.Append("ID: " + invalidItemId.ToString() + " - ");
                            idList.Append(invalidItem != null ? invalidItem.Text : "???");
                            idList.Append("     ");
                        }

                        CloudAdminAPI.Access.MessagesAccessor.Messages.AddMessage(
                            null,
                            MessageTypes.Warning,
                            Resources.InvalidCredTitle,
                            idList.ToString(),
                            false);
                    }
                    catch (Exception ex)
                    {
                    }
                }
            }

            // Tooltips are created on a background worker that receives the current UI culture, so
            // resource strings there use the same language. The check matters because
            // RunWorkerAsync on a BackgroundWorker that is still busy throws
            // InvalidOperationException.
            if (!m_CreatingTooltips)
            {
                backgroundWorkerCreateTooltips.RunWorkerAsync(Thread.CurrentThread.CurrentUICulture);
            }  
        }

        /// <summary>
        /// Same restore-and-rebuild sequence as BuildNavigationTree, but for the layouts/views tree
        /// and its own saved settings. It does not lock the menus, set the active flag, mark
        /// invalid credentials or start tooltip creation.
        /// </summary>
        private void BuildLayoutsViewsTree(bool refreshOnly)
        {
            Cursor = Cursors.WaitCursor;

            if (refreshOnly)
            {
                TreeBuilder.ExpandedNodes = TreeBuilder.ExpandedNodesGet(advTreeLayoutsViews.Nodes, null);
                if (advTreeLayoutsViews.SelectedNode != null)
                {
                    TreeBuilder.SelectedNodeId = (Guid)advTreeLayoutsViews.SelectedNode.Tag;
                }
                else
                {
                    TreeBuilder.SelectedNodeId = Guid.Empty;
                }
            }
            else
            {
                if (ConfigDataAccessor.ApplicationSettings.SaveTreeView)
                {
                    TreeBuilder.ExpandedNodes = ConfigDataAccessor.InternalSettings.ExpandedLayoutViewNodes;
                }
                else
                {
                    TreeBuilder.ExpandedNodes = null;
                }

                if (ConfigDataAccessor.ApplicationSettings.SaveLastSelectedNode)
                {
                    TreeBuilder.SelectedNodeId = ConfigDataAccessor.InternalSettings.LastSelectedLayoutViewNode;
                }
                else
                {
                    TreeBuilder.SelectedNodeId = Guid.Empty;
                }
            }

            if (advTreeLayoutsViews.Nodes != null)
            {
                advTreeLayoutsViews.Nodes.Clear();
            }

            // Root items are requested for the LayoutView context, while the navigation tree
            // requests them for the Navigator context.
            TreeBuilder.CreateRootNodes(DataAccessor.GetRootItems(NavigatorContext.LayoutView), advTreeLayoutsViews, null, ProfileAccessor.Profile.ImageSize, false);

            // The layouts/views control re-checks its filter against the new nodes.
            if (m_LayoutsViewsControl != null)
            {
                m_LayoutsViewsControl.CheckFilterAfterRefresh();
            }
        }
        #endregion Private Member

        #region Commands Implementation

        private void commandExit_Executed(object sender, EventArgs e)
        {
            ExitApp();
        }

        /// <summary>
        /// Context-menu entry that forwards to the toolbar handler.
        /// </summary>
        private void buttonItemContextMultiEdit_Click(object sender, EventArgs e)
        {
            buttonItemMultiEdit_Click(null, null);
        }

        /// <summary>
        /// Collects the Tag Guid of every selected node and opens the properties dialog for all of
        /// them. Unlike commandProperties_Executed, it does not check the permission, favorites or
        /// same-type rules first.
        /// </summary>
        private void buttonItemMultiEdit_Click(object sender, EventArgs e)
        {
            List<Guid> ids = new List<Guid>();
            foreach (Node n in SelectedNodes)
            {
                ids.Add((Guid)n.Tag);
            }

            CloudAdminUI.Dialogs.CustomPropertiesDialog properties = new CloudAdminUI.Dialogs.CustomPropertiesDialog(ids);
            properties.ShowDialog();
        }

        /// <summary>
        /// Returns true when every id resolves to an item of one NodeTypeId; link node ids are
        /// first mapped to their real item through m_LinkedItems. The first item fixes the type.
        /// For example, [A(type X), B(type X)] gives true, and [A(X), C(Y)] gives false at C. An
        /// empty list gives true.
        /// </summary>
        private bool CheckNodesForSameType(List<Guid> ids)
        {
            Guid type = Guid.Empty;
            foreach (Guid id in ids)
            {
                Guid tempid = id;
                if (TreeBuilder.m_LinkedItems.ContainsKey(tempid))
                {
                    tempid = TreeBuilder.m_LinkedItems[tempid];
                }

                IBaseItem item = DataAccessor.BaseItemGet(tempid);
                if (type.Equals(Guid.Empty))
                {
                    type = item.NodeTypeId;
                }

                if (!type.Equals(item.NodeTypeId))
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Returns true as soon as any id, after mapping through m_LinkedItems, resolves to a
        /// favorites link. An empty list gives false.
        /// </summary>
        private bool CheckNodesForFavorites(List<Guid> ids)
        {
            foreach (Guid id in ids)
            {
                Guid tempid = id;
                if (TreeBuilder.m_LinkedItems.ContainsKey(tempid))
                {
                    tempid = TreeBuilder.m_LinkedItems[tempid];
                }

                IBaseItem item = DataAccessor.BaseItemGet(tempid);
                if (item.NodeTypeId == NodeTypeIds.FavoritesLink)
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Maps the dock window last used by the user to its tree, or returns null when it is
        /// neither of the two. Command handlers use the result as the tree to act on.
        /// </summary>
        private DevComponents.AdvTree.AdvTree GetCurrentNavigationTree()
        {
            if (m_LastUsedNavigation == dockWinNavigation)
            {
                return advTreeNavigation;
            }
            else if (m_LastUsedNavigation == dockWinLayoutsViews)
            {
                return advTreeLayoutsViews;
            }

            return null;
        }

        /// <summary>
        /// The find window's results are reloaded only when it exists, is visible and has its
        /// control, so changes saved in a properties dialog show up there.
        /// </summary>
        private void CheckFindWindowRefresh()
        {
            if ((dockWinFind != null) && (dockWinFind.Visible) && (m_FindControl != null))
            {
                m_FindControl.RefreshContent();
            }
        }

        /// <summary>
        /// Works on the tree of the last used dock window. With more than one node selected, it
        /// checks in order: the multi-edit permission, that no favorites link is selected, and that
        /// all items share one type. The first failing check shows a stop dialog and ends the
        /// command. With a single node, it edits that item, or the item a link points to.
        /// </summary>
        private void commandProperties_Executed(object sender, EventArgs e)
        {
            DevComponents.AdvTree.AdvTree currentTree = GetCurrentNavigationTree();
            if (currentTree == null)
            {
                return;
            }

            if (currentTree.SelectedNodes.Count > 1)
            {
                if (!DataAccessor.SecurityItemIsAllowedForIdent(SecurityIdents.AllowMultiEdit))
                {
                    TaskDialog.Show(this, new TaskDialogInfo("JALVOTRO-RemoteDesktop 2018", eTaskDialogIcon.Stop, Resources.MultiEditNotAllowed, Resources.MultiEditNotAllowedDetails, eTaskDialogButton.Ok));
                    return;
                }

                if (CheckNodesForFavorites(SelectedNodeIds))
                {
                    TaskDialog.Show(this, new TaskDialogInfo("JALVOTRO-RemoteDesktop 2018", eTaskDialogIcon.Stop, Resources.MultiEditFavorites, Resources.MultiEditFavoritesDetails, eTaskDialogButton.Ok));
                    return;
                }

                if (!CheckNodesForSameType(SelectedNodeIds))
                {
                    TaskDialog.Show(this, new TaskDialogInfo("JALVOTRO-RemoteDesktop 2018", eTaskDialogIcon.Stop, Resources.MultiEditDifferentTypes, Resources.MultiEditDifferentTypesDetails, eTaskDialogButton.Ok));
                    return;
                }

                CloudAdminUI.Dialogs.CustomPropertiesDialog properties = new CloudAdminUI.Dialogs.CustomPropertiesDialog(SelectedNodeIds);
                if (properties.ShowDialog() == DialogResult.OK)
                {
                    CheckFindWindowRefresh();
                }
            }
            else
            {
                // m_LinkedItems maps a node id to the id of the item it stands for; ids without an
                // entry are used as they are.
                Guid tempid = (Guid)currentTree.SelectedNode.Tag;
                if (TreeBuilder.m_LinkedItems.ContainsKey(tempid))
                {
                    tempid = TreeBuilder.m_LinkedItems[tempid];
                }

                IBaseItem item = DataAccessor.BaseItemGet(tempid);
                if (item == null)
                {
                    return;
                }

                // For favorites and folder links, the dialog edits the target item, whose Guid is
                // stored as text in ExternalId. new Guid(string) throws FormatException if that
                // text is not a Guid.
                if (item.NodeTypeId == NodeTypeIds.FavoritesLink || item.NodeTypeId == NodeTypeIds.FolderLink)
                {
                    IBaseItem linkItem = DataAccessor.BaseItemGet(new Guid(item.ExternalId));
                    if (linkItem == null)
                    {
                        return;
                    }

                    // The current tree is passed along with the item to the dialog.
                    CloudAdminUI.Dialogs.CustomPropertiesDialog properties = new CloudAdminUI.Dialogs.CustomPropertiesDialog(linkItem, currentTree);
                    if (properties.ShowDialog() == DialogResult.OK)
                    {
                        CheckFindWindowRefresh();
                    }
                }
                else
                {
                    CloudAdminUI.Dialogs.CustomPropertiesDialog properties = new CloudAdminUI.Dialogs.CustomPropertiesDialog(item, currentTree);
                    if (properties.ShowDialog() == DialogResult.OK)
                    {
                        CheckFindWindowRefresh();
                    }
                }
            }
        }

        private void commandNew_Executed(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Starts in-place label editing on the selected node; while it is active,
        /// commandDelete_Executed does nothing.
        /// </summary>
        private void commandRename_Executed(object sender, EventArgs e)
        {
            SelectedNode.BeginEdit();
        }

        /// <summary>
        /// Ignored while a navigation rebuild is marked active. When online, the data cache is
        /// cleared first so the rebuild reads fresh data; offline, the cached data is reused.
        /// </summary>
        private void commandRefresh_Executed(object sender, EventArgs e)
        {
            if (!m_BuildNavigationTreeActive)
            {
                if (!DataAccessor.Offline)
                {
                    DataAccessor.ClearCache();
                }

                BuildNavigationTree(true);
            }
        }

        /// <summary>
        /// Recreates the whole navigation tree
        /// </summary>
        public void RefreshTree()
        {
            // Unlike commandRefresh_Executed, the data cache is kept and only the nodes are
            // rebuilt.
            if (!m_BuildNavigationTreeActive)
            {
                BuildNavigationTree(true);
            }
        }

        /// <summary>
        /// Recreates the whole layouts/views tree
        /// </summary>
        public void RefreshLayoutsViewsTree()
        {
            // This rebuild runs without checking m_BuildNavigationTreeActive.
            BuildLayoutsViewsTree(true);
        }

        /// <summary>
        /// Decides whether the navigation window counts as active. A collapsed window always
        /// counts. If the form has no active control, a floating window counts when it holds focus
        /// or the tracked dock control has the navigation Guid. If a DockContainer holding a
        /// DockControl is active, only the Guid decides.
        /// </summary>
        private bool IsNavigationControlActive()
        {
            if (dockWinNavigation != null)
            {
                if (dockWinNavigation.Collapsed == true)
                {
                    return true;
                }
            }

            DockControl activeDockControl = sandDockManager1.FindMostRecentlyUsedWindow();
            // The Guid comparisons below use the dock control tracked in m_ActiveDockControl.
            activeDockControl = m_ActiveDockControl;

            if (this.ActiveControl == null)
            {
                if (dockWinNavigation != null)
                {
                    if (dockWinNavigation.DockSituation == DockSituation.Floating)
                    {
                        if (dockWinNavigation.ContainsFocus || (activeDockControl != null && activeDockControl.Guid == GUID_NAVIGATION_WINDOW))
                        {
                            return true;
                        }
                    }
                }

                return false;
            }

            if (this.ActiveControl is DockContainer)
            {
                DockContainer activeContainer = (DockContainer)this.ActiveControl;
                if (activeContainer.ActiveControl != null && activeContainer.ActiveControl is DockControl)
                {
                    if (activeDockControl != null && activeDockControl.Guid == GUID_NAVIGATION_WINDOW)
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Same rules as IsNavigationControlActive, applied to the layouts/views window and
        /// GUID_LAYOUTSVIEWS_WINDOW.
        /// </summary>
        private bool IsLayoutsViewsControlActive()
        {
            if (dockWinLayoutsViews != null)
            {
                if (dockWinLayoutsViews.Collapsed == true)
                {
                    return true;
                }
            }

            DockControl activeDockControl = sandDockManager1.FindMostRecentlyUsedWindow();
            activeDockControl = m_ActiveDockControl;

            if (this.ActiveControl == null)
            {
                if (dockWinLayoutsViews != null)
                {
                    if (dockWinLayoutsViews.DockSituation == DockSituation.Floating)
                    {
                        if (dockWinLayoutsViews.ContainsFocus || (activeDockControl != null && activeDockControl.Guid == GUID_LAYOUTSVIEWS_WINDOW))
                        {
                            return true;
                        }
                    }
                }

                return false;
            }

            if (this.ActiveControl is DockContainer)
            {
                DockContainer activeContainer = (DockContainer)this.ActiveControl;
                if (activeContainer.ActiveControl != null && activeContainer.ActiveControl is DockControl)
                {
                    if (activeDockControl != null && activeDockControl.Guid == GUID_LAYOUTSVIEWS_WINDOW)
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Ends without asking while the selected node's label is being edited. Otherwise it asks
        /// for confirmation and then removes the items in the background.
        /// </summary>
        private void commandDelete_Executed(object sender, EventArgs e)
        {
            if (SelectedNode != null)
            {
                if (SelectedNode.IsEditing)
                {
                    return;
                }
            }

            eTaskDialogResult result = TaskDialog.Show(
                this,
                new TaskDialogInfo(
                    CloudAdminResources.Resources.Warning,
                    eTaskDialogIcon.Warning,
                    Resources.Delete_Header,
                    Resources.Delete_Question,
                    eTaskDialogButton.Yes | eTaskDialogButton.No));

            if (result != eTaskDialogResult.Yes)
            {
                return;
            }

            Cursor = Cursors.WaitCursor;
            // Set here and cleared in bgwDelItems_RunWorkerCompleted, after the deleted nodes are
            // gone.
            m_DoNotCheckTreeSelectionChanged = true;

            List<Guid> idsForDeletion = new List<Guid>();
            // Ids are collected depth first, children before their parent. A selected folder F
            // with child C and grandchild G gives [G, C, F]. If a child is also selected on its
            // own, its id appears twice.
            idsForDeletion = AddDeleteItems(idsForDeletion, SelectedNodes);
            BackgroundWorker bgwDelItems = new BackgroundWorker();
            bgwDelItems.WorkerSupportsCancellation = true;
            bgwDelItems.WorkerReportsProgress = true;
            bgwDelItems.RunWorkerCompleted += bgwDelItems_RunWorkerCompleted;
            bgwDelItems.DoWork += bgwDelItems_DoWork;
            bgwDelItems.ProgressChanged += bgwDelItems_ProgressChanged;

            // A progress window is created only when none is open. It is given this worker and is
            // closed and cleared in RunWorkerCompleted.
            if (progressWindow == null)
            {
                progressWindow = new DialogProgress();
                progressWindow.AssignedBackgroundWorker = bgwDelItems;
                progressWindow.Show(this);
            }

            // The UI culture goes with the data so the worker thread uses the same resource
            // language. The worker itself is passed so BaseItemRemoveList can report progress
            // through it.
            bgwDelItems.RunWorkerAsync(new DeleteItemsData(idsForDeletion, Thread.CurrentThread.CurrentUICulture, bgwDelItems));
        }

        /// <summary>
        /// BackgroundWorker raises ProgressChanged on the UI thread. UserState is cast to string
        /// and inserted into the DeleteItem text next to the percentage.
        /// </summary>
        private void bgwDelItems_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            if (progressWindow == null)
            {
                return;
            }

            progressWindow.SetProgress(String.Format(Resources.DeleteItem, (string)e.UserState), e.ProgressPercentage);
        }

        /// <summary>
        /// Runs on the worker thread. The transaction is started here and ended in
        /// RunWorkerCompleted with this result. Any exception turns the result into false, so
        /// e.Result is always a bool.
        /// </summary>
        private void bgwDelItems_DoWork(object sender, DoWorkEventArgs e)
        {
            DeleteItemsData data = (DeleteItemsData)e.Argument;
            Thread.CurrentThread.CurrentUICulture = data.CurrentCulture;
            bool res = false;

            try
            {
                DataAccessor.StartTransaction();
                res = DataAccessor.BaseItemRemoveList(data.Ids, data.Bgw);
            }
            catch (Exception ex)
            {
                res = false;
            }
            e.Result = res;
        }

        private void bgwDelItems_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            bool ok = (bool)e.Result;
            // The transaction opened in DoWork is ended with the deletion outcome.
            DataAccessor.EndTransaction(ok);

            if (progressWindow != null)
            {
                progressWindow.Close();
                progressWindow = null;
            }

            if (ok)
            {
                m_DoNotCheckTreeSelectionChanged = true;
                Cursor.Current = Cursors.WaitCursor;
                // The selection is copied into a separate list first, so removing nodes does not
                // change the collection being looped over.
                List<Node> removeList = new List<Node>();
                foreach (Node selectedNode in SelectedNodes)
                {
                    removeList.Add(selectedNode);
                }

                foreach (Node toRemove in removeList)
                {
                    if (toRemove != null)
                    {
                        try
                        {
                            toRemove.Remove();
                        }
                        catch (Exception ex)
                        {
                        }
                    }
                }
            }
            
            // These steps run whether or not the deletion succeeded: the flag is cleared, the
            // current tree is redrawn, the selection UI is updated and the favorites root's
            // children are rebuilt.
            m_DoNotCheckTreeSelectionChanged = false;
            GetCurrentNavigationTree().Refresh();
            advTree1_SelectionChanged(null, null);
            RefreshNodeChilds(DataAccessor.BaseItemGet(ConnectionManager.ID_FAVORITES_ROOT), advTreeNavigation);
            Cursor.Current = Cursors.Default;
            Cursor = Cursors.Default;
        }

        /// <summary>
        /// Recursive post-order walk that adds every node's Tag Guid, with children before the
        /// node. It fills and returns the same list it was given.
        /// </summary>
        private List<Guid> AddDeleteItems(List<Guid> deleteList, NodeCollection nodes)
        {
            foreach (Node n in nodes)
            {
                if ((n.Nodes != null) && (n.Nodes.Count > 0))
                {
                    AddDeleteItems(deleteList, n.Nodes);
                }

                deleteList.Add((Guid)n.Tag);
            }

            return deleteList;
        }
        #endregion Commands Implementation

        private void buttonItemAbout_Click(object sender, EventArgs e)
        {
            CloudAdminUI.Dialogs.DialogInfoAbout aboutDialog = new CloudAdminUI.Dialogs.DialogInfoAbout();
            aboutDialog.ShowDialog();
        }

        /// <summary>
        /// Puts the selected ids on the clipboard with Copy set to false, so a later paste moves
        /// the items; nothing moves now. The node type comes only from the focused SelectedNode,
        /// not from every selected node.
        /// </summary>
        private void commandCut_Executed(object sender, EventArgs e)
        {
            IBaseItem selectedIBaseItem = DataAccessor.BaseItemGet((Guid)SelectedNode.Tag);
            if (selectedIBaseItem == null)
            {
                return;
            }

            NodesCopyData copyData = new NodesCopyData();
            copyData.NodeIds = SelectedNodeIds;
            copyData.Copy = false;
            copyData.CopyNodeTypeId = selectedIBaseItem.NodeTypeId;

            Clipboard.Clear();
            Clipboard.SetDataObject(new DataObject(copyData));
        }

        private void commandCopy_Executed(object sender, EventArgs e)
        {
            IBaseItem selectedIBaseItem = DataAccessor.BaseItemGet((Guid)SelectedNode.Tag);
            if (selectedIBaseItem == null)
            {
                return;
            }

            // Same clipboard data as cut, but with Copy true, so paste duplicates the items. The
            // selection UI is then updated.
            Clipboard.SetDataObject(new DataObject(new NodesCopyData() { NodeIds = SelectedNodeIds, Copy = true, CopyNodeTypeId = selectedIBaseItem.NodeTypeId }));
            advTree1_SelectionChanged(null, null);
        }

        /// <summary>
        /// Clipboard content that is not NodesCopyData, or cannot be read, ends the command
        /// silently.
        /// </summary>
        private void commandPaste_Executed(object sender, EventArgs e)
        {
            IDataObject dataObject = Clipboard.GetDataObject();
            if (!dataObject.GetDataPresent(typeof(NodesCopyData)))
            {
                return;
            }

            NodesCopyData copyData;
            try
            {
                copyData = (NodesCopyData)dataObject.GetData(typeof(NodesCopyData));
            }
            catch (Exception ex)
            {
                return;
            }

            try
            {
                Cursor = Cursors.WaitCursor;
                Node destNode = SelectedNode;
                IBaseItem destItem = DataAccessor.BaseItemGet((Guid)destNode.Tag);
                NodeCollection copyNodes = new NodeCollection();
                // The copied ids are turned back into nodes of the current tree, and the paste
                // target is the selected node.
                TreeHelper.GetNodeCollectionFromIdList(GetCurrentNavigationTree().Nodes, ref copyNodes, copyData.NodeIds);
                List<Guid> copyNodeIds = new List<Guid>();

                foreach (Node copyNode in copyNodes)
                {
                    // Ids of each copied node's subtree are added to one shared list. A target
                    // found inside it is refused. For example, cutting folder F and pasting into
                    // its child S would put F under itself. This check returns before any
                    // transaction is opened.
                    copyNodeIds = TreeHelper.GetNodeChildIds(copyNode, copyNodeIds);
                    // Node can not be pasted in above structure
                    if (copyNodeIds.Contains(destItem.ItemId))
                    {
                        TaskDialog.Show(this, new TaskDialogInfo(ProgramName.Fullname, eTaskDialogIcon.Application, Resources.CutToChildNotPossible_Header, Resources.CutToChildNotPossible, eTaskDialogButton.Ok));
                        return;
                    }
                }

                DataAccessor.StartTransaction();
                // Cleared so CopyNodesToItem can record the first newly created item, which is
                // then selected and scrolled into view.
                firstPastedGuid = Guid.Empty;
                CopyNodesToItem(copyNodes, destNode, copyData.Copy);
                DataAccessor.EndTransaction(true);
                // The target's children are reloaded so moved or copied nodes appear under it.
                RefreshNodeChilds(destItem, GetCurrentNavigationTree());

                if (!Guid.Empty.Equals(firstPastedGuid))
                {
                    Node n = TreeHelper.GetNodeById(GetCurrentNavigationTree().Nodes, firstPastedGuid);
                    if (n != null)
                    {
                        SelectedNode = n;
                        n.EnsureVisible();
                    }
                }
            }
            catch (Exception ex)
            {
                // On any failure the error is logged and the transaction is ended with false.
                MessagesAccessor.Messages.AddMessage(this, MessageTypes.Error, Resources.PasteNodes_Error, Resources.PasteNodes_ErrorDetails, ex);
                DataAccessor.EndTransaction(false);
                return;
            }
            finally
            {
                Cursor = Cursors.Default;
            }
        }

        /// <summary>
        /// Recursively copies or moves nodes under destinationNode. A copied favorites link becomes
        /// a new private link for the current user, with a new id, empty text and description, and
        /// the same ExternalId target. Other items are copied through ItemCopy together with a deep
        /// copy of their node, and their children are copied under the new node. A move reparents
        /// and saves the item, then removes its node from the old parent.
        /// </summary>
        private void CopyNodesToItem(NodeCollection nodes, Node destinationNode, bool copy)
        {
            IBaseItem destinationItem = DataAccessor.BaseItemGet((Guid)destinationNode.Tag);

            foreach (Node origNode in nodes)
            {
                IBaseItem origItem = DataAccessor.BaseItemGet((Guid)origNode.Tag);

                if (copy)
                {
                    if (origItem.NodeTypeId == NodeTypeIds.FavoritesLink)
                    {
                        // Get first the original item from the favorit-link
                        // Create a new link with the ID from the original item
                        // This ensures that a favorit link always points on an original element
                        BaseItem copiedLinkItem = (BaseItem)((BaseItem)origItem).Clone();
                        copiedLinkItem.ExternalId = origItem.ExternalId.ToString();
                        copiedLinkItem.ItemId = Guid.NewGuid();
                        copiedLinkItem.ParentItemId = destinationItem.ItemId;
                        copiedLinkItem.Description = string.Empty;
                        copiedLinkItem.Text = string.Empty;
                        if (origItem.NodeTypeId == NodeTypeIds.FavoritesLink)
                        {
                            copiedLinkItem.Private = true;
                        }

                        copiedLinkItem.UserId = DataAccessor.UserId;
                        // If a copied node already exists under the destination, it is tied to the
                        // new link item and retagged with the link's id.
                        Node copiedNode = GetCopiedNode(destinationNode, origItem);
                        if (copiedNode != null)
                        {
                            copiedLinkItem.SetAssignedNode(copiedNode);
                            copiedNode.Tag = copiedLinkItem.ItemId;
                        }

                        DataAccessor.BaseItemSet(copiedLinkItem);
                    }
                    else
                    {
                        IBaseItem newItem = DataAccessor.ItemCopy(origItem, destinationItem.ItemId);
                        Node newNode = origNode.DeepCopy();
                        newNode.Tag = newItem.ItemId;
                        // Only non-link copies are recorded, so a paste of favorites links or a
                        // move leaves firstPastedGuid empty and changes no selection.
                        if (Guid.Empty.Equals(firstPastedGuid))
                        {
                            firstPastedGuid = newItem.ItemId;
                        }

                        newItem.SetAssignedNode(newNode);

                        if ((origNode.Nodes != null) && (origNode.Nodes.Count > 0))
                        {
                            // newNode.Tag is set before this recursion, because the recursive call
                            // reads its destination item from that tag.
                            CopyNodesToItem(origNode.Nodes, newNode, copy);
                        }
                    }
                }
                else
                {
                    // Move
                    Guid origParentId = origItem.ParentItemId;
                    if (origItem.ParentItemId != destinationItem.ItemId)
                    {
                        ((BaseItem)origItem).ParentItemId = destinationItem.ItemId;
                    }

                    DataAccessor.BaseItemSet(origItem);

                    // Finds the moved node among its old parent's children by Tag, or among the
                    // root nodes if the old parent is not in the tree, and removes it. The node
                    // reappears under the destination when commandPaste_Executed reloads that
                    // node's children.
                    int currentIndex = -1;
                    Node currentParentNode = TreeHelper.GetNodeById(GetCurrentNavigationTree().Nodes, origParentId);
                    NodeCollection currentParentNodes = currentParentNode != null ? currentParentNode.Nodes : GetCurrentNavigationTree().Nodes;
                    foreach (Node cn in currentParentNodes)
                    {
                        if ((Guid)cn.Tag == (Guid)origNode.Tag)
                        {
                            currentIndex = cn.Index;
                        }
                    }

                    if (currentIndex > -1)
                    {
                        currentParentNodes.RemoveAt(currentIndex);
                    }
                }
            }

            // When the destination does not sort automatically, the order of its child nodes is
            // checked.
            if (!destinationItem.Sort)
            {
                CheckChildNodesSequence(destinationNode);
            }
        }

        /// <summary>
        /// OK closes the current environment and logs in again; a failed login exits the
        /// application. Retry restarts the application, and any other result changes nothing.
        /// </summary>
        private void commandEnvironments_Executed(object sender, EventArgs e)
        {
            CloudAdminUI.Dialogs.EnvironmentManager envManager = new CloudAdminUI.Dialogs.EnvironmentManager(false);
            DialogResult dlgResult = envManager.ShowDialog();
            if (dlgResult == DialogResult.OK)
            {
                CloseCurrentEnvironment();
                if (CloudAdminConsole.Helper.EnvironmentLogin.Login(false, null))
                {
                    InitializeCurrentEnvironment();
                }
                else
                {
                    ExitApp();
                }
            }
            else if (dlgResult == DialogResult.Retry)
            {
                RestartApp();
            }
        }

        private void commandFind_Executed(object sender, EventArgs e)
        {
            ShowFindItems();
        }
    }
}
