/*
 * Lists every public static field of SecurityIdents as a checkable right, checked when the group
 * already holds it. On OK it writes the checked set back as the group's global assignment under
 * item id Guid.Empty. The constructor loads both the rights and the held list, so the list
 * reflects storage as it was when the dialog was created. Cancel closes without saving, while OK
 * calls Save, which stores the rights, sets DialogResult.OK and closes.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using CloudAdminAPI.Security;
using CloudAdminCommon.Access;
using CloudAdminCommon.Security;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;

namespace CloudAdminUI.Dialogs
{
    /// <summary>
    /// The global rights (SecurityIdents) of one security group: each right is checked when the
    /// group holds it; OK stores the checked ones as the group's global assignment.
    /// </summary>
    public class SecurityGlobalAssignments : Office2007Form
    {
        private readonly Guid m_GroupId;
        private readonly string m_GroupName;
        private readonly ListViewEx m_List = new ListViewEx { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true, CheckBoxes = true };

        public SecurityGlobalAssignments(Guid groupId, string groupName)
        {
            m_GroupId = groupId;
            m_GroupName = groupName;
            Text = Properties.Resources.DialogSecurityGroupAssignments_Title + " - " + groupName;
            ClientSize = new Size(420, 480);
            StartPosition = FormStartPosition.CenterParent;
            ShowInTaskbar = false;
            m_List.Columns.Add(Properties.Resources.DialogSecurityGroupAssignments_ColumnAction, 380);

            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, AutoSize = true };
            ButtonX cancel = new ButtonX { Text = CloudAdminResources.Resources.ButtonCancel, DialogResult = DialogResult.Cancel };
            // OK has no DialogResult of its own; Save sets it after storing, so the form reports
            // OK only once the write has been made.
            ButtonX ok = new ButtonX { Text = CloudAdminResources.Resources.ButtonOK };
            buttons.Controls.Add(cancel);
            buttons.Controls.Add(ok);
            Controls.Add(m_List);
            Controls.Add(buttons);
            CancelButton = cancel;
            ok.Click += (s, e) => Save();

            // Guid.Empty as item id selects the global assignment, the same key Save writes. A
            // null result counts as holding nothing, so every box starts unchecked.
            List<string> held = DataAccessor.SecurityAssignmentsGroupItemGet(groupId, Guid.Empty) ?? new List<string>();
            foreach (FieldInfo field in typeof(SecurityIdents).GetFields(BindingFlags.Public | BindingFlags.Static))
            {
                // Each public static field of SecurityIdents is read as a string and used as both
                // the item text and its Tag. Membership in held is an exact, case-sensitive
                // Contains.
                string ident = (string)field.GetValue(null);
                m_List.Items.Add(new ListViewItem(ident) { Tag = ident, Checked = held.Contains(ident) });
            }
        }

        /// <summary>The checked rights.</summary>
        public List<string> CheckedIdents
        {
            get
            {
                // Built anew on each read, in list order, from the Tag values of the checked rows.
                List<string> idents = new List<string>();
                foreach (ListViewItem item in m_List.Items)
                    if (item.Checked)
                        idents.Add((string)item.Tag);
                return idents;
            }
        }

        private void Save()
        {
            DataAccessor.SecurityIdentsOfGroupSet(new SecurityGroupAssignments { GroupId = m_GroupId, GroupName = m_GroupName, ItemId = Guid.Empty, SecurityIdents = CheckedIdents });
            DialogResult = DialogResult.OK;
            Close();
        }
    }
}
