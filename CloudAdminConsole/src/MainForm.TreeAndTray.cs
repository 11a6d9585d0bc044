/*
 * Handles events of the main window's navigation tree, its dock windows and its tray icon.
 * Activating a dock window records it as active and updates the delete command, the title, the
 * document area's context menu, the logbook and the tree selection from the tab's item. Tree
 * shortcuts call the same copy, paste, cut, move and open handlers as the commands. Drag and drop
 * runs in three steps: feedback decides whether a drop is allowed, BeforeNodeDrop turns drops of
 * plain items onto a favorites folder into copies, and AfterNodeDrop stores the new or reparented
 * items through DataAccessor. Minimizing and restoring move the window between taskbar and tray
 * according to the tray setting, and the tray menu is rebuilt from the root folders each time it
 * opens.
 */
#region Imports

#pragma warning disable 1591

using System;
using System.Windows.Forms;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI;


using CloudAdminCommon.Helper;
using CloudAdminCommon.Access;
using CloudAdminCommon.Interfaces;
using CloudAdminAPI.Access;
using CloudAdminAPI.Interfaces;
using CloudAdminUI.DockControls;
using DevComponents.AdvTree;
using DevComponents.DotNetBar;
using CloudAdminCommon;
using TD.SandDock;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Collections.Generic;
using BaseItem = CloudAdminAPI.DataObjects.BaseItem;
#pragma warning restore 1591
#endregion

namespace CloudAdminConsole
{
#pragma warning disable 1591
    /// <summary>
    /// The mainform of the window
    /// </summary>
    // ReSharper disable once UnusedMember.Global
    public partial class MainForm : Form, IConnectionPanel, IDesktop
    {
        #region Events

        /// <summary>
        /// Runs on every dock window activation. The active window and the delete command state are
        /// updated first, so they stay current even when the window holds no control and the method
        /// returns early.
        /// </summary>
        private void sandDockManager1_DockControlActivated(object sender, DockControlEventArgs e)
        {
            m_ActiveDockControl = e.DockControl;
            // Only the two navigation windows update m_LastUsedNavigation, so it keeps naming
            // whichever of them was active last while document tabs take focus.
            if (e.DockControl == dockWinNavigation || e.DockControl == dockWinLayoutsViews)
            {
                m_LastUsedNavigation = e.DockControl;
            }
            commandDelete.Enabled = IsDeleteAllowed();
            // A dock window with no child control keeps the previous m_ActiveDockControlContent
            // and skips the title, context menu, logbook and tree updates below.
            if (e.DockControl.Controls.Count < 1)
            {
                return;
            }
            // Only the first child control is taken as the window's content, and the type checks
            // below decide what happens from it.
            m_ActiveDockControlContent = e.DockControl.Controls[0];
            // When the setting is off, an empty string is passed so that no tab text is shown in
            // the title.
            if(ConfigDataAccessor.ApplicationSettings.ShowActiveTabInWindowTitle)
            {
                SetAppTitle(m_ActiveDockControl.Text);
            }
            else
            {
                SetAppTitle(string.Empty);
            }

            // The document container's context menu follows the active content. It gets the
            // content's own menu when the content offers one; otherwise it is cleared, so an
            // earlier tab's menu does not stay attached.
            if (m_ActiveDockControlContent is IDockContextMenu && ((IDockContextMenu)m_ActiveDockControlContent).ContextMenuStrip != null)
            {
                if (sandDockManager1.DocumentContainer != null) sandDockManager1.DocumentContainer.ContextMenuStrip = ((IDockContextMenu)m_ActiveDockControlContent).ContextMenuStrip;
            }
            else
            {
                if (sandDockManager1.DocumentContainer != null) sandDockManager1.DocumentContainer.ContextMenuStrip = null;
            }

            // For connection tabs the logbook is switched to the tab's item only while the logbook
            // window is visible. The control is then told it was activated, and the tree may
            // select the tab's item.
            if (m_ActiveDockControlContent is ConnectionControl)
            {
                var activeSessionControl = (ConnectionControl)m_ActiveDockControlContent;
                if (m_ComputerLogControl != null && dockWinLogbook.Visible)
                {
                    m_ComputerLogControl.SetCurrentItem(activeSessionControl.ConnectionParameter.BaseItem.ItemId, activeSessionControl.ConnectionParameter.BaseItem.Text);
                }

                var clientControlActivated = activeSessionControl as CloudAdminCommon.Interfaces.IClientControlActivated;
                if (clientControlActivated != null)
                {
                    clientControlActivated.ClientControlActivated();
                }

                if (ConfigDataAccessor.ConnectionSettings.ClickOnTabSelectItemInTreeView)
                {
                    // An empty item id means the tab has no item in the tree, so no selection is
                    // attempted.
                    if (!Guid.Empty.Equals(activeSessionControl.ConnectionParameter.BaseItem.ItemId))
                    {
                        TreeHelper.SelectNodeById(advTreeNavigation, activeSessionControl.ConnectionParameter.BaseItem.ItemId);
                    }
                }
        }
            else if (m_ActiveDockControlContent is ExternalAppControl)
            {
                // External application tabs get the same optional tree selection as connection
                // tabs, and afterwards focus moves to the application control.
                var activeExtAppControl = (ExternalAppControl)m_ActiveDockControlContent;
                if (ConfigDataAccessor.ConnectionSettings.ClickOnTabSelectItemInTreeView)
                {
                    if (!Guid.Empty.Equals(activeExtAppControl.ExternalAppParams.BaseItem.ItemId))
                    {
                        TreeHelper.SelectNodeById(advTreeNavigation, activeExtAppControl.ExternalAppParams.BaseItem.ItemId);
                    }
                }
                activeExtAppControl.Select();
            }
        }

        private void advTree1_KeyDown(object sender, KeyEventArgs e)
        {
            // Key values are Windows key codes: 13 Enter, 67 C, 86 V, 88 X, 187 the plus/equals
            // key, 189 the minus key. Enter with Ctrl is left to the tree.
            // With Ctrl the code is read from KeyCode: on Mono KeyValue also carries the modifier bits.
            if (e.KeyValue == 13 && !e.Control) 
            {

                // Enter is marked handled and suppressed so the tree does not act on it as well.
                // The selected node is then opened as a double-click would open it; null sender
                // and args are fine because the double-click handler reads neither.
                e.Handled = true;
                e.SuppressKeyPress = true;
                advTree1_DoubleClick(null, null);
            }
            else if ((int)e.KeyCode == 67 && e.Control) // Ctrl + C
            {
                // Each Ctrl shortcut acts only when its command is enabled. Otherwise the key is
                // left unhandled and reaches the tree as usual.
                if (commandCopy.Enabled)
                {
                    e.Handled = true;
                    e.SuppressKeyPress = true;
                    commandCopy_Executed(null, null);
                }
            }
            else if ((int)e.KeyCode == 86 && e.Control) // Ctrl + V
            {
                if (commandPaste.Enabled)
                {
                    e.Handled = true;
                    e.SuppressKeyPress = true;
                    commandPaste_Executed(null, null);
                }
            }
            else if ((int)e.KeyCode == 88 && e.Control) // Ctrl + X
            {
                if (commandCut.Enabled)
                {
                    e.Handled = true;
                    e.SuppressKeyPress = true;
                    commandCut_Executed(null, null);
                }
            }
            else if ((int)e.KeyCode == 187 && e.Control) // Ctrl + Plus
            {
                // Ctrl+Plus moves the selection down and Ctrl+Minus moves it up, both only when
                // CanMoveNode allows it for the whole selection.
                if (CanMoveNode())
                {
                    e.Handled = true;
                    e.SuppressKeyPress = true;
                    NodeMoveDown(null, null);
                }
            }
            else if ((int)e.KeyCode == 189 && e.Control) // Ctrl + Minus
            {
                if (CanMoveNode())
                {
                    e.Handled = true;
                    e.SuppressKeyPress = true;
                    NodeMoveUp(null, null);
                }
            }
        }

        /// <summary>
        /// Returns true only if every selected node has a Guid tag, is not a top-level item and has
        /// a parent whose Sort flag is off. A single failing node blocks the whole move. Example:
        /// two connections under an unsorted folder give true, but if one sits directly under the
        /// root or under a sorted folder the result is false.
        /// </summary>
        private bool CanMoveNode()
        {
            // With nothing selected the move is refused before the loop runs.
            if (SelectedNode == null) return false;

            foreach (var node in SelectedNodes)
            {
                if (node.Tag is Guid)
                {
                    var item = DataAccessor.BaseItemGet((Guid)node.Tag);
                    if (item.ParentItemId == Guid.Empty) return false;  // Do not allow to move top level items
                    if (DataAccessor.BaseItemGet(item.ParentItemId).Sort)
                    {
                        return false;
                    }
                }
                else
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Opens the selected node through the plug-in registered for its node type. Linked entries
        /// are first resolved to the item they stand for.
        /// </summary>
        private void advTree1_DoubleClick(object sender, EventArgs e)
        {
            if (SelectedNode == null ) return; // In some cases the doubleclick raises events for the tree and the miniature tree (both trees makes notice of this event (should be a bug in the dotnetbar framework))
            // Session nodes are recognised by their DataKey image id and are not opened. DataKey
            // and Tag are cast to Guid, so a node without Guid values there throws.
            if ((Guid)SelectedNode.DataKey == BaseIds.ImageIds.Session) return;
            Guid key = (Guid)SelectedNode.Tag;
            // TreeBuilder.m_LinkedItems maps a node's tag id to another item id. When the tag is a
            // key there, the mapped item is loaded in its place.
            if (TreeBuilder.m_LinkedItems.ContainsKey(key)) key = TreeBuilder.m_LinkedItems[key];
            var item = DataAccessor.BaseItemGet(key);
            if (item == null) return;

            // A favorites link stores its target's id as text in ExternalId, so the target is
            // parsed and opened with its own type. If the target no longer exists, nothing
            // happens.
            if (item.NodeTypeId == BaseIds.NodeTypeIds.FavoritesLink)
            {
                var item2 = DataAccessor.BaseItemGet(new Guid(item.ExternalId));
                if (item2 != null)
                {
                    PlugInAccessor.ExecuteDoubleClickOnNode(item2.ItemId, item2.NodeTypeId);
                }
            }
            else
            {
                PlugInAccessor.ExecuteDoubleClickOnNode(item.ItemId, item.NodeTypeId);
            }
        }
        #region TreeDragDrop

        /// <summary>
        /// Stores the result of a finished drop. On a favorites folder, links and favorite folders
        /// are either copied under a new id or reparented, while plain items become new link
        /// entries pointing at them. On any other folder, items are copied through
        /// DataAccessor.ItemCopy or reparented. BeforeNodeDrop has already set IsCopy for plain
        /// items dropped on favorites, so these always take the copy path.
        /// </summary>
        private void advTree1_AfterNodeDrop(object sender, TreeDragDropEventArgs e)
        {

            // All dropped nodes share the destination item read from the new parent node's tag.
            IBaseItem destItem = DataAccessor.BaseItemGet((Guid)e.NewParentNode.Tag);
            foreach (Node node in e.Nodes)
            {
                IBaseItem nodeItem = DataAccessor.BaseItemGet((Guid)node.Tag);
                if (destItem.NodeTypeId == BaseIds.NodeTypeIds.FolderFavorites)
                {
                    if (nodeItem.NodeTypeId == BaseIds.NodeTypeIds.FavoritesLink ||
                        nodeItem.NodeTypeId == BaseIds.NodeTypeIds.FolderLink ||
                        nodeItem.NodeTypeId == BaseIds.NodeTypeIds.FolderFavorites)
                    {
                        // Copying a link or favorite folder keeps ExternalId, so the copy points
                        // at the same target. It gets a fresh id, the destination as parent and
                        // the current user as owner. Only favorite folders keep their text and
                        // description; copied links get empty ones.
                        if (e.IsCopy)
                        {

                            // Fav <-- Fav
                            BaseItem newItem = (BaseItem)((BaseItem)nodeItem).Clone();
                            // Copy item must be inserted as new item
                            // So we only copy data from other object with different ID
                            newItem.ExternalId = nodeItem.ExternalId;
                            newItem.ItemId = Guid.NewGuid();
                            newItem.ParentItemId = destItem.ItemId;
                            if (nodeItem.NodeTypeId != BaseIds.NodeTypeIds.FolderFavorites)
                            {
                                newItem.Description = string.Empty;
                                newItem.Text = String.Empty;
                            }
                            newItem.UserId = CloudAdminCommon.Access.DataAccessor.UserId;
                            // Under the new parent, the child still tagged with the source id is
                            // taken as the node for this drop. It is bound to the new item and
                            // retagged with the new id, so the tree node and the stored item
                            // match.
                            Node n = GetCopiedNode(e.NewParentNode, nodeItem);
                            if (n != null)
                            {
                                newItem.SetAssignedNode(n);
                                n.Tag = newItem.ItemId;
                            }
                            DataAccessor.BaseItemSet(newItem);
                        }
                        else
                        {
                            // A move clones the item and stores it under the new parent with its
                            // id unchanged.
                            BaseItem newItem = (BaseItem)((BaseItem)nodeItem).Clone();
                            if (newItem.ParentItemId != destItem.ItemId) 
                            {
                                newItem.ParentItemId = destItem.ItemId;
                            }
                            DataAccessor.BaseItemSet(newItem);
                        }
                    }
                    else
                    {
                        // Fav <-- Plain Item
                        BaseItem newItem = (BaseItem)((BaseItem)nodeItem).Clone();
                        // The new link entry stores the source item's id as text in ExternalId.
                        // Double-click and the tray favorites menu parse it back with new Guid.
                        newItem.ExternalId = nodeItem.ItemId.ToString();
                        newItem.ItemId = Guid.NewGuid();
                        newItem.ParentItemId = destItem.ItemId;
                        newItem.Description = string.Empty;
                        newItem.Text = String.Empty;

                        // Application, credential and connection folders, as well as folder links,
                        // become folder links; every other type becomes a favorites link. Example:
                        // dropping a connection folder creates a FolderLink, while dropping a
                        // single connection creates a FavoritesLink.
                        if (nodeItem.NodeTypeId == BaseIds.NodeTypeIds.FolderApplications ||
                        nodeItem.NodeTypeId == BaseIds.NodeTypeIds.FolderCredentials ||
                        nodeItem.NodeTypeId == BaseIds.NodeTypeIds.FolderConnections ||
                        nodeItem.NodeTypeId == BaseIds.NodeTypeIds.FolderLink)
                        {
                            newItem.NodeTypeId = BaseIds.NodeTypeIds.FolderLink;
                        }
                        else
                        {
                            newItem.NodeTypeId = BaseIds.NodeTypeIds.FavoritesLink;
                        }
                        newItem.UserId = CloudAdminCommon.Access.DataAccessor.UserId;
                        var n = GetCopiedNode(e.NewParentNode, nodeItem);
                        if (n != null)
                        {
                            newItem.SetAssignedNode(n);
                            n.Tag = newItem.ItemId;
                        }
                        DataAccessor.BaseItemSet(newItem);
                        // Only a new folder link makes the favorites folder reload its child nodes
                        // after saving.
                        if (newItem.NodeTypeId == BaseIds.NodeTypeIds.FolderLink) RefreshNodeChilds(destItem);
                    }
                }
                else
                {
                    if (e.IsCopy)
                    {
                        // Copies to non-favorite folders are made by DataAccessor.ItemCopy from
                        // the source item and destination id, not by a clone built here.
                        DataAccessor.ItemCopy(nodeItem, destItem.ItemId);
                    }
                    else
                    {
                        BaseItem newItem = (BaseItem)((BaseItem)nodeItem).Clone();
                        if (newItem.ParentItemId != destItem.ItemId) 
                        {
                            newItem.ParentItemId = destItem.ItemId;
                        }
                        DataAccessor.BaseItemSet(newItem);
                    }
                }
            }

            // After all dropped nodes are handled, CheckChildNodesSequence runs once over the
            // destination's children, and only when the destination's Sort flag is off.
            if (!destItem.Sort)
            {
                CheckChildNodesSequence(e.NewParentNode);
            }
        }


        /// <summary>
        /// Decides on each hover whether the drop is allowed. AllowDrop starts false and becomes
        /// true only when a rule matches, so any early return refuses the drop. A favorites folder
        /// accepts applications, connections, credentials, their folders, and existing links or
        /// favorite folders. Any other parent accepts a child only if its type is listed among the
        /// parent type's allowed children and the rights check passes.
        /// </summary>
        private void advTree1_NodeDragFeedback(object sender, TreeDragFeedbackEventArgs e)
        {
            e.AllowDrop = false;
            Guid nodeId;
            // If the dragged node's tag is not a Guid, the cast throws and the check ends with the
            // drop refused.
            try
            {
                nodeId = (Guid)e.DragNode.Tag;
            }
            catch (Exception)
            {
                return;
            }

            m_LastNodeOver = e.ParentNode;
            Node dragNode = this.SelectedNode;
            // A node offered as its own new parent leaves the drop refused.
            if (m_LastNodeOver == dragNode) return; // Dunno why but sometimes it can happen

            var parentNodeBaseItem = DataAccessor.BaseItemGet((Guid)m_LastNodeOver.Tag);
            var parentNodeType = NodeTypesAccessor.GetNodeType(parentNodeBaseItem.NodeTypeId);

            var nodeBaseItem = DataAccessor.BaseItemGet((Guid)dragNode.Tag);
            var nodeNodeType = NodeTypesAccessor.GetNodeType(nodeBaseItem.NodeTypeId);
            // Node Favorites
            if (parentNodeType.NodeTypeId == BaseIds.NodeTypeIds.FolderFavorites)
            {
                if (nodeNodeType.NodeTypeId == BaseIds.NodeTypeIds.Application ||
                    nodeNodeType.NodeTypeId == BaseIds.NodeTypeIds.FolderApplications ||
                    nodeNodeType.NodeTypeId == BaseIds.NodeTypeIds.Connection ||
                    nodeNodeType.NodeTypeId == BaseIds.NodeTypeIds.FolderConnections||
                    nodeNodeType.NodeTypeId == BaseIds.NodeTypeIds.Credential ||
                    nodeNodeType.NodeTypeId == BaseIds.NodeTypeIds.FolderCredentials ||
                    nodeNodeType.NodeTypeId == BaseIds.NodeTypeIds.FolderLink ||
                    nodeNodeType.NodeTypeId == BaseIds.NodeTypeIds.FavoritesLink ||
                    nodeNodeType.NodeTypeId == BaseIds.NodeTypeIds.FolderFavorites
                    )
                {
                    e.AllowDrop = true;
                    // Links and folder links keep the default effect. Every other accepted type
                    // shows the link effect, which matches BeforeNodeDrop turning those drops into
                    // copies that become links.
                    if (nodeNodeType.NodeTypeId != BaseIds.NodeTypeIds.FavoritesLink && nodeNodeType.NodeTypeId != BaseIds.NodeTypeIds.FolderLink)
                    {
                        e.Effect = System.Windows.Forms.DragDropEffects.Link;
                    }
                }
            }
            else
            {
                // Node Connections
                if (parentNodeBaseItem.Private && !nodeBaseItem.Private) return;
                // A shared item cannot go into a private parent, as checked just above. Otherwise
                // the dragged type must appear in the parent type's Childs, and a shared parent
                // also needs the _CreateSubItems_ right. Example: a private item into a private
                // folder needs no rights check, while any item into a shared folder needs
                // _CreateSubItems_ on that folder.
                foreach (INodeRelation item in parentNodeType.Childs)
                {
                    if (item.NodeTypeId == nodeNodeType.NodeTypeId)
                    {
                        if (!parentNodeBaseItem.Private && !CloudAdminCommon.Access.DataAccessor.SecurityItemIsAllowedForIdent(parentNodeBaseItem.ItemId, "_CreateSubItems_")) return;
                        e.AllowDrop = true;
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// Runs before the drop is applied. If any dropped item other than a link or favorites
        /// folder lands on a favorites folder, IsCopy is set, so the source stays where it was and
        /// AfterNodeDrop creates a link for it. One such node marks the whole drop as a copy,
        /// because IsCopy is never set back.
        /// </summary>
        private void advTree1_BeforeNodeDrop(object sender, TreeDragDropEventArgs e) {
            IBaseItem destItem = DataAccessor.BaseItemGet((Guid)e.NewParentNode.Tag);
            foreach (Node node in e.Nodes) {
                IBaseItem nodeItem = DataAccessor.BaseItemGet((Guid)node.Tag);
                if (destItem.NodeTypeId == BaseIds.NodeTypeIds.FolderFavorites)
                {
                    if (nodeItem.NodeTypeId != BaseIds.NodeTypeIds.FavoritesLink && nodeItem.NodeTypeId != BaseIds.NodeTypeIds.FolderLink && nodeItem.NodeTypeId != BaseIds.NodeTypeIds.FolderFavorites)
                    {
                        e.IsCopy = true;
                    }
                }
            }
        }


        private void advTree1_DragDrop(object sender, DragEventArgs e)
        {
        }

        /// <summary>
        /// Root nodes cannot be dragged. For other nodes the item id is read from the tree's
        /// selected node: shared items need the _Edit_ right, and private items may be dragged
        /// without a rights check.
        /// </summary>
        private void advTree1_BeforeNodeDragStart(object sender, AdvTreeNodeCancelEventArgs e)
        {
            if(e.Node.Parent == null) { e.Cancel = true; }
            else
            {
                Guid itemId = (Guid)this.advTreeNavigation.SelectedNode.Tag;
                if (DataAccessor.BaseItemGet(itemId).Private == false)
                {
                    if (CloudAdminCommon.Access.DataAccessor.SecurityItemIsAllowedForIdent(itemId, "_Edit_")==false) e.Cancel = true;
                }
            }
        }

        #endregion TreeDragDrop

        #endregion Events


        #region Functions

        /// <summary>
        /// Gets the copied node
        /// </summary>
        /// <param name="parentNode">the parent node to search</param>
        /// <param name="itemFrom">the item to search</param>
        /// <returns>the node</returns>
        private Node GetCopiedNode(Node parentNode, IBaseItem itemFrom)
        {
            // Searches only the direct children of parentNode and returns the first whose Guid tag
            // equals the item's id. Children with non-Guid tags are skipped, and null means no
            // child carries the id.
            foreach (Node item in parentNode.Nodes)
            {
                if (item.Tag is Guid)
                {
                    if (((Guid)item.Tag).Equals(itemFrom.ItemId))
                    {
                        return item;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Gets the node at mouse pointer
        /// </summary>
        /// <returns>the node</returns>
        private Node GetNodeAtMousePointer()
        {
            // The screen mouse position is converted to tree client coordinates before the hit
            // test.
            return advTreeNavigation.GetNodeAt(advTreeNavigation.PointToClient(System.Windows.Forms.Control.MousePosition));
        }

        #endregion Functions

        #region Taskbar Events

        private void notifyIcon1_DoubleClick(object sender, EventArgs e)
        {
            RestoreDesktopWindow();
        }


        /// <summary>
        /// Brings the window back from the tray to the state MainForm_Resize last recorded before
        /// minimizing. The tray icon is hidden unless the setting keeps it always visible.
        /// </summary>
        private void RestoreDesktopWindow()
        {
            if(ConfigDataAccessor.ApplicationSettings.SysTrayIconNotification != SysTrayIconNotificationTypes.Always)
            {
                notifyIcon1.Visible = false;
            }               
            WindowState = m_LastWindowState;
            ShowInTaskbar = true;
        }

        /// <summary>
        /// On minimize, the window leaves the taskbar and the tray icon appears only when the
        /// setting is OnlyMinimize. Any other state is stored in m_LastWindowState. Example:
        /// maximizing and then minimizing stores Maximized, so restoring from the tray maximizes
        /// the window again.
        /// </summary>
        private void MainForm_Resize(object sender, EventArgs e)
        {
            if (WindowState == FormWindowState.Minimized)
            {
                if (ConfigDataAccessor.ApplicationSettings.SysTrayIconNotification == SysTrayIconNotificationTypes.OnlyMinimize)
                {
                    ShowInTaskbar = false;
                    notifyIcon1.Visible = true;
                }
            }
            else
            {
                m_LastWindowState = WindowState;
                // If the tray icon is showing when the window is restored by other means, the
                // taskbar entry comes back and the icon is hidden unless it is set to Always.
                if (notifyIcon1.Visible)
                {
                    if (ConfigDataAccessor.ApplicationSettings.SysTrayIconNotification != SysTrayIconNotificationTypes.Always)
                    {
                        notifyIcon1.Visible = false;
                    }
                    ShowInTaskbar = true;
                }
            }
        }

        /// <summary>
        /// The three submenus are rebuilt each time the tray menu opens, so they reflect the
        /// current data and rights. A missing root folder leaves its submenu empty.
        /// </summary>
        private void ContextMenuStrip_Opening(object sender, CancelEventArgs e)
        {
            BuildConnectionsMenu(toolStripMenuItemConnections, DataAccessor.GetRootItem(BaseIds.NodeTypeIds.FolderConnections));
            BuildExtAppsMenu(toolStripMenuItemExApp, DataAccessor.GetRootItem(BaseIds.NodeTypeIds.FolderApplications));
            BuildFavoritesMenu(toolStripMenuItemFavorites, DataAccessor.GetRootItem(BaseIds.NodeTypeIds.FolderFavorites));
        }

        /// <summary>
        /// Mirrors the favorites tree recursively: favorite folders become submenus, and other
        /// entries resolve ExternalId to their target item. A link whose target is missing shows
        /// the not-found text and deleted image, is tagged Guid.Empty and gets no click handler. No
        /// read-right check is made in this menu.
        /// </summary>
        private void BuildFavoritesMenu(ToolStripMenuItem startMenuItem, IBaseItem startBaseItem)
        {
            // The submenu is cleared first, even when the start item is null, so repeated openings
            // never stack old entries.
            startMenuItem.DropDownItems.Clear();
            if (startBaseItem == null) return;

            foreach (var item in DataAccessor.BaseItemGetChilds(startBaseItem.ItemId))
            {

                var tsItem = new ToolStripMenuItem();

                if (item.NodeTypeId == BaseIds.NodeTypeIds.FolderFavorites)
                {
                    tsItem.Text = item.Text;
                    tsItem.Tag = item.ItemId;
                    tsItem.Image = ImagesAccessor.GetImage16(item.ImageId);
                    BuildFavoritesMenu(tsItem, item);
                }
                else
                {
                    var realItem = DataAccessor.BaseItemGet(new Guid(item.ExternalId));
                    if(realItem == null)
                    {
                        tsItem.Text = Properties.Resources.LinkItemNotFound;
                        tsItem.Tag = Guid.Empty;
                        tsItem.Image = ImagesAccessor.GetImage16(BaseIds.ImageIds.Deleted);
                    }
                    else
                    {
                        tsItem.Text = realItem.Text;
                        tsItem.Tag = realItem.ItemId;
                        tsItem.Image = ImagesAccessor.GetImage16(realItem.ImageId);
                        tsItem.Click += new EventHandler(menuItemFavorites_Click);
                    }
                }
                startMenuItem.DropDownItems.Add(tsItem);
            }
        }

        /// <summary>
        /// Builds the connections submenu recursively. A folder without the _Read_ right leaves its
        /// submenu empty, and unreadable children are skipped. Connection folders become nested
        /// submenus; every other child connects on click using the id stored in Tag.
        /// </summary>
        private void BuildConnectionsMenu(ToolStripMenuItem startMenuItem, IBaseItem startBaseItem)
        {
            startMenuItem.DropDownItems.Clear();
            if (startBaseItem == null) return;

            if (!DataAccessor.SecurityItemIsAllowedForIdent(startBaseItem.ItemId, "_Read_")) return;
            foreach (var item in DataAccessor.BaseItemGetChilds(startBaseItem.ItemId))
            {
                if (!DataAccessor.SecurityItemIsAllowedForIdent(item.ItemId, "_Read_")) continue;

                var tsItem = new ToolStripMenuItem();
                tsItem.Text = item.Text;
                tsItem.Tag = item.ItemId;
                tsItem.Image = ImagesAccessor.GetImage16(item.ImageId);
                if (item.NodeTypeId == BaseIds.NodeTypeIds.FolderConnections)
                {
                    BuildConnectionsMenu(tsItem, item);
                }
                else
                {
                    tsItem.Click += new EventHandler(menuItemConnection_Click);
                }
                startMenuItem.DropDownItems.Add(tsItem);
            }
        }

        /// <summary>
        /// Works like BuildConnectionsMenu but for application folders, and its leaf entries start
        /// the external application when clicked.
        /// </summary>
        private void BuildExtAppsMenu(ToolStripMenuItem startMenuItem, IBaseItem startBaseItem)
        {

            startMenuItem.DropDownItems.Clear();
            if (startBaseItem == null) return;

            if (!DataAccessor.SecurityItemIsAllowedForIdent(startBaseItem.ItemId, "_Read_")) return;
            foreach (var item in DataAccessor.BaseItemGetChilds(startBaseItem.ItemId))
            {
                if (!DataAccessor.SecurityItemIsAllowedForIdent(item.ItemId, "_Read_")) continue;

                var tsItem = new ToolStripMenuItem();
                tsItem.Text = item.Text;
                tsItem.Tag = item.ItemId;
                tsItem.Image = ImagesAccessor.GetImage16(item.ImageId);
                if (item.NodeTypeId == BaseIds.NodeTypeIds.FolderApplications)
                {
                    BuildExtAppsMenu(tsItem, item);
                }
                else
                {
                    tsItem.Click += new EventHandler(menuItemExtApp_Click);
                }
                startMenuItem.DropDownItems.Add(tsItem);
            }
        }


        /// <summary>
        /// Accepts both tray menu items and ButtonItem senders and reads the id from Tag.
        /// Guid.Empty, which missing link targets carry, does nothing. The window comes back from
        /// the tray first. Connections then connect, applications start and credentials open their
        /// properties dialog, while other types are ignored.
        /// </summary>
        private void menuItemFavorites_Click(object sender, EventArgs e)
        {
            var id = Guid.Empty;

            if (sender is ToolStripMenuItem) id = (Guid)((ToolStripMenuItem)sender).Tag;
            if (sender is ButtonItem) id = (Guid)((ButtonItem)sender).Tag;
            if(id == Guid.Empty) return;

            if (notifyIcon1.Visible) RestoreDesktopWindow();
            var item = DataAccessor.BaseItemGet(id);
            if(item.NodeTypeId == BaseIds.NodeTypeIds.Connection)
            {
                ConnectionManagerAccessor.ConnectionManager.Connect(id);
            }
            else if(item.NodeTypeId == BaseIds.NodeTypeIds.Application)
            {
                ExtAppManagerAccessor.ExtAppManager.Start(id, Guid.Empty, false);
            }
            else if(item.NodeTypeId == BaseIds.NodeTypeIds.Credential)
            {
                OpenPropertiesDialog(this, item, false);
            }
            
        }

        private void menuItemConnection_Click(object sender, EventArgs e)
        {
            // The window is restored from the tray before connecting, and ButtonItem senders are
            // accepted as well as menu items.
            if (notifyIcon1.Visible) RestoreDesktopWindow();
            if (sender is ToolStripMenuItem) ConnectionManagerAccessor.ConnectionManager.Connect((Guid)((ToolStripMenuItem)sender).Tag);
            if (sender is ButtonItem) ConnectionManagerAccessor.ConnectionManager.Connect((Guid)((ButtonItem)sender).Tag);
        }

        private void menuItemExtApp_Click(object sender, EventArgs e)
        {
            if (notifyIcon1.Visible) RestoreDesktopWindow();
            // Only ToolStripMenuItem senders start an application here, with an empty second id
            // and false as the last argument.
            if (sender is ToolStripMenuItem) ExtAppManagerAccessor.ExtAppManager.Start((Guid)((ToolStripMenuItem)sender).Tag, Guid.Empty, false);
        }

        #endregion Taskbar Events


        /// <summary>
        /// Refreshes the child nodes of the connection's own tree node and of each favorites entry
        /// SearchFavoritesItem returns for it, so the change shows wherever the connection appears.
        /// Any exception is reported as an error message instead of reaching the caller.
        /// </summary>
        private void SessionListChanged(Guid connId)
        {
            try
            {
                TreeBuilder.RefreshNodeChilds(advTreeNavigation.Nodes,DataAccessor.BaseItemGet(connId), superTooltip1, ProfileAccessor.Profile.ImageSize);
                var items = DataAccessor.SearchFavoritesItem(connId);
                if(items != null)
                {
                    foreach (var item in items)
                    {
                        TreeBuilder.RefreshNodeChilds(advTreeNavigation.Nodes, item, superTooltip1, ProfileAccessor.Profile.ImageSize);
                    }
                }
            }
            catch (Exception ex)
            {
                MessagesAccessor.Messages.AddMessage(this, MessageTypes.Error, "Error on session list changed", ex, false);
            }
        }

        #region Toolbarbutton extensions

        /// <summary>
        /// Refreshes the edit entries of the edit toolbar button
        /// Removes all extended edit entries
        /// </summary>
        private void buttonItemStandardEdit_PopupFinalized(object sender, EventArgs e)
        {
            // Names of the entries tagged "ExtensionItem" are collected in a first pass and
            // removed in a second, so SubItems is not changed while it is being enumerated.
            List<string> removeNames = new List<string>();
            foreach (ButtonItem bi in buttonItemStandardEdit.SubItems)
            {
                // ReSharper disable once MissingLinebreak
                if (bi.Tag is string && ((string)bi.Tag) == "ExtensionItem")
                {
                    removeNames.Add(bi.Name);
                }
            }
            foreach (string name in removeNames)
            {
                // ReSharper disable once PossibleNullReferenceException
                buttonItemStandardEdit.SubItems.Remove(name);
            }
            // Once the extension entries are removed, the first remaining entry is drawn without a
            // group separator.
            buttonItemStandardEdit.SubItems[0].BeginGroup = false;
        }
        #endregion
    }
#pragma warning restore 1591
}
