/*
 * Connection history list built on LogListControl for the ConnectionHistory log type, with toolbar
 * buttons to connect again and to go to an entry's item. Both actions first look up the stored
 * item of each selected log entry through DataAccessor; an entry whose item no longer exists is
 * reported in a dialog and skipped. Connecting starts applications through the ExtAppManager and
 * opens every other item through the ConnectionManager.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using CloudAdminAPI.Access;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using DevComponents.AdvTree;
using DevComponents.DotNetBar;

namespace CloudAdminUI.DockControls
{
    /// <summary>
    /// The connection history: the connections and applications opened, newest first. Connect
    /// opens the selected entries again (an application is started), Goto selects the entry's
    /// item in the navigation tree.
    /// </summary>
    public class HistoryControl : LogListControl
    {
        public HistoryControl()
            : base(LogTypes.ConnectionHistory, Properties.Resources.HistoryLog_ColumnName, Properties.Resources.HistoryLog_ColumnDestination)
        {
            ButtonX connect = new ButtonX { Text = Properties.Resources.HistoryLog_Connect, AutoSize = true };
            ButtonX gotoItem = new ButtonX { Text = Properties.Resources.HistoryLog_Goto, AutoSize = true };
            Toolbar.Controls.Add(connect);
            Toolbar.Controls.Add(gotoItem);
            // SetChildIndex moves the two new buttons to the front of the toolbar, ahead of the
            // controls the base class added.
            Toolbar.Controls.SetChildIndex(connect, 0);
            Toolbar.Controls.SetChildIndex(gotoItem, 1);
            connect.Click += (s, e) => ConnectSelected();
            gotoItem.Click += (s, e) => GotoSelected();
            // Double-clicking the grid connects the selected entries, just as the Connect button
            // does.
            Grid.DoubleClick += (s, e) => ConnectSelected();
        }

        private void ConnectSelected()
        {
            foreach (IBaseItem item in SelectedItems())
            {
                // Application items go to the ExtAppManager with Guid.Empty as the credential id;
                // items of every other type are connected by their item id.
                if (item.NodeTypeId == CloudAdminAPI.BaseIds.NodeTypeIds.Application)
                    ExtAppManagerAccessor.ExtAppManager.Start(item.ItemId, Guid.Empty, false);
                else
                    ConnectionManagerAccessor.ConnectionManager.Connect(item.ItemId);
            }
        }

        private void GotoSelected()
        {
            List<IBaseItem> items = SelectedItems();
            // Does nothing when no stored item is selected or when there is no desktop interface.
            if (items.Count == 0 || DesktopAccessor.DesktopInterface == null)
                return;
            // Only the first item is used. If it has a navigation tree node, that node is selected
            // and scrolled into view; otherwise the desktop is given the item id to select.
            Node node = items[0].GetAssignedNode();
            if (node != null)
            {
                DesktopAccessor.DesktopInterface.NavigationTree.SelectedNode = node;
                node.EnsureVisible();
            }
            else
                DesktopAccessor.DesktopInterface.SelectedNodeId = items[0].ItemId;
        }

        /// <summary>The stored items of the selected entries; a missing one is reported.</summary>
        private List<IBaseItem> SelectedItems()
        {
            List<IBaseItem> items = new List<IBaseItem>();
            foreach (LogItem log in SelectedEntries())
            {
                IBaseItem item = DataAccessor.BaseItemGet(log.ItemId);
                // Each missing item shows its own dialog naming the logged item, so several
                // missing entries produce several dialogs.
                if (item == null)
                    TaskDialog.Show(this, new TaskDialogInfo(Text, eTaskDialogIcon.Exclamation, Properties.Resources.HistoryLog_ItemNotExistsTitle, log.ItemName, eTaskDialogButton.Ok));
                else
                    items.Add(item);
            }
            return items;
        }
    }
}
