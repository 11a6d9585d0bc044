using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;

namespace CloudAdminUI.Dialogs
{
    /// <summary>
    /// The items a multi-edit changes: the selected items and, under a selected folder, the
    /// items of the same type below it. Unchecking an item leaves it out (GetAffectedItemIds).
    /// </summary>
    public class MultiEditItems : Office2007Form
    {
        private readonly ListViewEx m_List = new ListViewEx { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true, CheckBoxes = true };

        public MultiEditItems(INodeType nodeType)
        {
            Text = Properties.Resources.MultiEdit_AffectedItems + (nodeType == null ? string.Empty : " - " + nodeType.Text);
            ClientSize = new Size(480, 360);
            StartPosition = FormStartPosition.CenterParent;
            ShowInTaskbar = false;
            m_List.Columns.Add(Properties.Resources.DialogSecurityGroups_ColumnName, 200);
            m_List.Columns.Add(Properties.Resources.AffectedItems_Description, 240);
            Button close = new ButtonX { Text = CloudAdminResources.Resources.ButtonOK, Dock = DockStyle.Bottom, DialogResult = DialogResult.OK };
            Controls.Add(m_List);
            Controls.Add(close);
            AcceptButton = close;
        }

        /// <summary>
        /// Adds the item (once) and, recursively, the items below it that have its node type;
        /// level is the depth below the first item. A null list is created.
        /// </summary>
        public static void AddChildIdsForMultiEdit(ref List<Guid> ids, Guid itemId, int level)
        {
            if (ids == null)
                ids = new List<Guid>();
            if (!ids.Contains(itemId))
                ids.Add(itemId);
            IBaseItem item = DataAccessor.BaseItemGet(itemId);
            if (item == null)
                return;
            foreach (IBaseItem child in DataAccessor.BaseItemGetChilds(itemId))
            {
                if (child.NodeTypeId == item.NodeTypeId && child.ItemId != itemId)
                    AddChildIdsForMultiEdit(ref ids, child.ItemId, level + 1);
            }
        }

        /// <summary>Lists the affected items, checked; the selected ones first.</summary>
        public void ShowAffectedItemsInTree(List<Guid> startItemIds, List<Guid> affectedItemIds)
        {
            m_List.Items.Clear();
            List<Guid> ids = new List<Guid>(startItemIds ?? new List<Guid>());
            foreach (Guid id in affectedItemIds ?? new List<Guid>())
                if (!ids.Contains(id))
                    ids.Add(id);
            foreach (Guid id in ids)
            {
                IBaseItem item = DataAccessor.BaseItemGet(id);
                m_List.Items.Add(new ListViewItem(new[] { item == null ? id.ToString() : item.Text, item == null ? string.Empty : item.Description }) { Tag = id, Checked = true });
            }
        }

        public List<Guid> GetAffectedItemIds()
        {
            List<Guid> ids = new List<Guid>();
            foreach (ListViewItem item in m_List.Items)
                if (item.Checked)
                    ids.Add((Guid)item.Tag);
            return ids;
        }
    }
}
