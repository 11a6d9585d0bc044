/*
 * Shows and edits the rights each security group holds on one item, as a grid with a row per group
 * and a check box column per right. The Properties setter rebuilds the rows from every group
 * DataAccessor returns and ticks the rights found in the given assignments. The getter turns the
 * ticked cells back into assignments on BaseItem's id. A hidden tagged box records whether the
 * user changed any cell.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using CloudAdminAPI.Interfaces;
using CloudAdminAPI.Security;
using CloudAdminCommon.Access;
using CloudAdminCommon.Interfaces;
using DevComponents.DotNetBar.Controls;

namespace CloudAdminCommon.Roles
{
    /// <summary>
    /// The security page: per security group the rights it holds on the item. Properties is the
    /// list of the groups' assignments on the item (groups without rights are left out).
    /// </summary>
    public class BaseSecurity : UserControl, IPropertiesControl, INodeRolePropertiesBaseItemAccess
    {
        /// <summary>The rights on an item, in the order of the columns.</summary>
        public static readonly string[] ItemIdents = { "_Read_", "_Edit_", "_EditPer_", "_Delete_", "_CreateSubItems_", "_Private_" };
        /// <summary>
        /// Matched to ItemIdents by index, so both arrays must keep the same order and length.
        /// </summary>
        private static readonly string[] ColumnTexts = { "Read", "Edit", "Edit personal", "Delete", "Create sub items", "Private" };

        private readonly DataGridView m_Grid = new DataGridView { Dock = DockStyle.Fill, AllowUserToAddRows = false, AllowUserToDeleteRows = false, RowHeadersVisible = false };
        private readonly CheckBoxX m_MultiEditSecurity = new CheckBoxX { Tag = "MultiEdit:Security", Visible = false, Text = "Change the security", Dock = DockStyle.Top };

        public BaseSecurity()
        {
            m_Grid.Columns.Add(new DataGridViewTextBoxColumn { HeaderText = "Group", ReadOnly = true, AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill });
            foreach (string text in ColumnTexts)
                m_Grid.Columns.Add(new DataGridViewCheckBoxColumn { HeaderText = text, AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells });
            m_Grid.CellValueChanged += (s, e) => m_MultiEditSecurity.Checked = true;
            // A check box cell otherwise commits its value only when the current cell moves, so
            // CellValueChanged would lag behind the click; committing on the dirty state makes
            // each click count at once.
            m_Grid.CurrentCellDirtyStateChanged += (s, e) => { if (m_Grid.IsCurrentCellDirty) m_Grid.CommitEdit(DataGridViewDataErrorContexts.Commit); };
            Controls.Add(m_Grid);
            Controls.Add(m_MultiEditSecurity);
        }

        public IBaseItem BaseItem { get; set; }

        public object Properties
        {
            get
            {
                List<SecurityGroupAssignments> list = new List<SecurityGroupAssignments>();
                foreach (DataGridViewRow row in m_Grid.Rows)
                {
                    // The setter stores each row's SecurityGroup in its Tag.
                    SecurityGroup group = (SecurityGroup)row.Tag;
                    SecurityGroupAssignments assignments = new SecurityGroupAssignments { GroupId = group.GroupId, GroupName = group.Groupname, ItemId = BaseItem == null ? Guid.Empty : BaseItem.ItemId };
                    for (int i = 0; i < ItemIdents.Length; i++)
                    {
                        // Right i lives in cell i+1 because cell 0 holds the group name; Equals
                        // treats a null cell value as not granted.
                        if (Equals(row.Cells[i + 1].Value, true))
                            assignments.SecurityIdents.Add(ItemIdents[i]);
                    }
                    if (assignments.SecurityIdents.Count > 0)
                        list.Add(assignments);
                }
                return list;
            }
            set
            {
                // A null or differently typed value loads as an empty list, leaving every box
                // clear.
                List<SecurityGroupAssignments> list = value as List<SecurityGroupAssignments> ?? new List<SecurityGroupAssignments>();
                m_Grid.Rows.Clear();
                // Rows come from the full group list rather than from the value, so assignments
                // for groups not returned here are neither shown nor returned by the next get.
                foreach (SecurityGroup group in DataAccessor.SecurityGroupGetAll())
                {
                    SecurityGroupAssignments assignments = list.Find(cp => cp.GroupId == group.GroupId);
                    object[] cells = new object[ItemIdents.Length + 1];
                    cells[0] = group.Groupname;
                    for (int i = 0; i < ItemIdents.Length; i++)
                        cells[i + 1] = assignments != null && assignments.SecurityIdents != null && assignments.SecurityIdents.Contains(ItemIdents[i]);
                    int index = m_Grid.Rows.Add(cells);
                    m_Grid.Rows[index].Tag = group;
                }
                // Reset after loading so that the loaded state counts as unchanged.
                m_MultiEditSecurity.Checked = false;
            }
        }

        public bool ReadOnly
        {
            set { m_Grid.ReadOnly = value; }
        }
    }
}
