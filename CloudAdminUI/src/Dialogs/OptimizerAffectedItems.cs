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
    /// <summary>Lists the items a data optimizer check found: id, name, type and description.</summary>
    public class OptimizerAffectedItems : Office2007Form
    {
        private readonly ListViewEx m_List = new ListViewEx { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true };

        public OptimizerAffectedItems()
        {
            Text = Properties.Resources.OptimizerAffectedItems_Title;
            ClientSize = new Size(640, 360);
            StartPosition = FormStartPosition.CenterParent;
            ShowInTaskbar = false;
            m_List.Columns.Add(Properties.Resources.AffectedItems_ItemId, 240);
            m_List.Columns.Add(Properties.Resources.DialogSecurityGroups_ColumnName, 150);
            m_List.Columns.Add(Properties.Resources.AffectedItems_Type, 100);
            m_List.Columns.Add(Properties.Resources.AffectedItems_Description, 150);
            Button close = new ButtonX { Text = CloudAdminResources.Resources.ButtonClose, Dock = DockStyle.Bottom, DialogResult = DialogResult.OK };
            Controls.Add(m_List);
            Controls.Add(close);
            CancelButton = close;
        }

        /// <summary>One row for each id, with the item's name, type and description where it still exists.</summary>
        public void FillList(List<Guid> ids)
        {
            m_List.Items.Clear();
            foreach (Guid id in ids ?? new List<Guid>())
            {
                IBaseItem item = DataAccessor.BaseItemGet(id);
                INodeType type = item == null ? null : NodeTypesAccessor.GetNodeType(item.NodeTypeId);
                m_List.Items.Add(new ListViewItem(new[]
                {
                    id.ToString(),
                    item == null ? string.Empty : item.Text,
                    type == null ? string.Empty : type.Text,
                    item == null ? string.Empty : item.Description
                }));
            }
        }
    }
}
