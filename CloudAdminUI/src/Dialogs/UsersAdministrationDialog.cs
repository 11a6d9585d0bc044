/*
 * Lists every user name found in the security groups' member lists and among the console users,
 * one row per name compared without regard to case. The second column joins the security groups
 * that name belongs to. FillList rebuilds the rows from DataAccessor at construction and again
 * after each deletion. DeleteSelected asks for confirmation, removes the first selected name from
 * every security group member list it appears in, and then refills the list. Usernames reads the
 * names back from the rows as they currently stand.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using CloudAdminAPI.Security;
using CloudAdminCommon.Access;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;

namespace CloudAdminUI.Dialogs
{
    /// <summary>
    /// The users the environment knows: the members of its security groups and its console
    /// users, grouped by account type with the groups they belong to. Deleting a user (one at a
    /// time) takes it out of every security group.
    /// </summary>
    public class UsersAdministrationDialog : Office2007Form
    {
        /// <summary>
        /// Details view with full-row selection: the first column holds the user name, the second
        /// the comma-joined group names.
        /// </summary>
        private readonly ListViewEx m_List = new ListViewEx { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true, MultiSelect = true };

        public UsersAdministrationDialog()
        {
            Text = Properties.Resources.UserAdministration_Title;
            ClientSize = new Size(560, 400);
            StartPosition = FormStartPosition.CenterParent;
            ShowInTaskbar = false;
            m_List.Columns.Add(Properties.Resources.UserAdministration_Column_Username, 220);
            m_List.Columns.Add(Properties.Resources.DialogSecurityGroups_Title, 300);
            // The three groups are added in this order so their indexes 0, 1 and 2 match the
            // indexes FillList uses: a group member's UserType is cast to an index, and a console
            // user's index is chosen from its Sid and Domain.
            m_List.Groups.Add(new ListViewGroup(Properties.Resources.UserAdministration_Group_WindowsAccount));
            m_List.Groups.Add(new ListViewGroup(Properties.Resources.UserAdministration_Group_LocalAccount));
            m_List.Groups.Add(new ListViewGroup(Properties.Resources.UserAdministration_Group_InternalUser));

            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, AutoSize = true };
            ButtonX close = new ButtonX { Text = CloudAdminResources.Resources.ButtonClose, DialogResult = DialogResult.OK };
            // Any underscores in the resource text are removed, so for example "_Delete" shows as
            // "Delete".
            ButtonX delete = new ButtonX { Text = Properties.Resources.UserAdministration_Delete.Replace("_", string.Empty) };
            buttons.Controls.Add(close);
            buttons.Controls.Add(delete);
            // The fill control is added first and the top label and bottom bar after it; WinForms
            // docks the last-added controls first, so the label and buttons claim their edges and
            // the list fills what remains.
            Controls.Add(m_List);
            Controls.Add(new LabelX { Dock = DockStyle.Top, Text = Properties.Resources.UserAdministration_Info, Height = 32, WordWrap = true });
            Controls.Add(buttons);
            // Escape presses Close, whose DialogResult of OK closes the dialog.
            CancelButton = close;
            delete.Click += (s, e) => DeleteSelected();
            // The list is filled during construction, so the data is read before the dialog is
            // shown.
            FillList();
        }

        /// <summary>The listed user names (domain\name where there is a domain).</summary>
        public List<string> Usernames
        {
            get
            {
                // Built fresh on each read from the row texts, in row order, so it reflects the
                // last FillList.
                List<string> names = new List<string>();
                foreach (ListViewItem item in m_List.Items)
                    names.Add(item.Text);
                return names;
            }
        }

        private static string Name(string domain, string user)
        {
            // Example: domain "CORP" and user "alice" give "CORP\alice"; a null or empty domain
            // gives just "alice".
            return string.IsNullOrEmpty(domain) ? user : domain + "\\" + user;
        }

        private void FillList()
        {
            m_List.Items.Clear();
            // Keyed by display name, ignoring case, so "CORP\Alice" and "corp\alice" share one row
            // and gather all of their groups.
            Dictionary<string, ListViewItem> items = new Dictionary<string, ListViewItem>(StringComparer.OrdinalIgnoreCase);
            // A null result from DataAccessor is treated as an empty list.
            foreach (SecurityGroup group in DataAccessor.SecurityGroupGetAll() ?? new List<SecurityGroup>())
            {
                foreach (SecurityGroupUsers user in group.GroupUsers)
                {
                    string name = Name(user.Domain, user.Username);
                    ListViewItem item;
                    if (!items.TryGetValue(name, out item))
                    {
                        // The first sighting of a name creates its row, placed in the account-type
                        // group whose index is UserType cast to int. Tag keeps the name for
                        // DeleteSelected.
                        item = new ListViewItem(new[] { name, string.Empty }, m_List.Groups[(int)user.UserType]) { Tag = name };
                        items.Add(name, item);
                        m_List.Items.Add(item);
                    }
                    // Appends the group name, with a comma before every name after the first: a
                    // member of "Admins" and then "Ops" shows "Admins, Ops".
                    item.SubItems[1].Text += (item.SubItems[1].Text.Length > 0 ? ", " : string.Empty) + group.Groupname;
                }
            }
            foreach (ConsoleUser user in DataAccessor.ConsoleUserGetAll() ?? new List<ConsoleUser>())
            {
                string name = Name(user.Domain, user.Username);
                // A console user already seen as a group member keeps that row; any other console
                // user gets a new row with an empty groups column.
                if (!items.ContainsKey(name))
                {
                    // Group choice: no Sid gives index 2 (internal user); otherwise no domain
                    // gives index 1 (local account); otherwise index 0 (Windows account).
                    ListViewItem item = new ListViewItem(new[] { name, string.Empty }, m_List.Groups[string.IsNullOrEmpty(user.Sid) ? 2 : string.IsNullOrEmpty(user.Domain) ? 1 : 0]) { Tag = name };
                    items.Add(name, item);
                    m_List.Items.Add(item);
                }
            }
        }

        private void DeleteSelected()
        {
            // With nothing selected, no question is asked and nothing changes.
            if (m_List.SelectedItems.Count == 0)
                return;
            // The confirmation text is formatted with the number of selected rows.
            string question = string.Format(Properties.Resources.UserAdministration_DeleteDetails, m_List.SelectedItems.Count);
            // Any answer other than Yes, including closing the dialog, leaves the data untouched.
            if (TaskDialog.Show(this, new TaskDialogInfo(Text, eTaskDialogIcon.Delete, Properties.Resources.UserAdministration_DeleteTitle, question, eTaskDialogButton.Yes | eTaskDialogButton.No)) != eTaskDialogResult.Yes)
                return;
            // The name is read from the Tag of the first selected row.
            string name = (string)m_List.SelectedItems[0].Tag;
            foreach (SecurityGroup group in DataAccessor.SecurityGroupGetAll() ?? new List<SecurityGroup>())
            {
                // Iterates over a copy of the member list, so removing members does not alter the
                // collection being enumerated.
                foreach (SecurityGroupUsers user in new List<SecurityGroupUsers>(group.GroupUsers))
                    if (string.Equals(Name(user.Domain, user.Username), name, StringComparison.OrdinalIgnoreCase))
                        DataAccessor.SecurityGroupUsersRemove(user);
            }
            // Refills from stored data: a name that was only a group member disappears, while a
            // console user stays listed with an empty groups column.
            FillList();
        }
    }
}
