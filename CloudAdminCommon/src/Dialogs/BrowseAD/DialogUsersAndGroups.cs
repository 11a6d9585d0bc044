/*
 * Builds a dialog where names typed as DOMAIN\name or name@domain are parsed by AccountInfo.Parse
 * and added as rows, with their SID, to ListViewSelectedItems, which callers read after OK. Add
 * parses the text and appends a row, Delete removes the selected rows, and OK closes with no
 * check, even when the list is empty.
 */
using System.Drawing;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;

namespace CloudAdminCommon.Dialogs.BrowseAD
{
    public enum ADBrowseType
    {
        ActiveDirectory,
        LocalComputer
    }

    public enum SecurityObjectDisplayType
    {
        SAMName,
        DisplayName
    }

    /// <summary>A chosen user or group with its domain and SID.</summary>
    public class SecurityListViewItem : ListViewItem
    {
        /// <summary>
        /// The three sub-item texts follow the column order Name, Domain, SID; Sid is empty when
        /// the lookup failed.
        /// </summary>
        public SecurityListViewItem(AccountInfo account)
            : base(new[] { account.DisplayName, account.Domain, account.Sid })
        {
            DisplayName = account.DisplayName;
            Domain = account.Domain;
            Sid = account.Sid;
        }

        public string DisplayName { get; private set; }
        public string Domain { get; private set; }
        public string Sid { get; private set; }
    }

    /// <summary>
    /// Collects directory users and groups: each name typed as "DOMAIN\name" is added to the list
    /// (ListViewSelectedItems) with the SID the system finds for it. There is no directory to
    /// browse here, so names are typed rather than searched.
    /// </summary>
    public class DialogUsersAndGroups : Office2007Form
    {
        private readonly TextBoxX m_Name;

        public DialogUsersAndGroups(ADBrowseType browseType, bool multiSelect, SecurityObjectDisplayType displayType)
        {
            TableLayoutPanel table = DialogLayout.Begin(this, "Select Users or Groups", 320);
            m_Name = DialogLayout.Row(table, "Name (DOMAIN\\name):", new TextBoxX());
            ButtonX add = DialogLayout.Row(table, null, new ButtonX { Text = CloudAdminResources.Resources.ButtonAdd, Size = new Size(80, 24) });
            // Row docks every control to Fill, so resetting Dock lets the button keep its 80x24
            // size at the right edge.
            add.Dock = DockStyle.None;
            add.Anchor = AnchorStyles.Right;
            ListViewSelectedItems = DialogLayout.Row(table, null, new ListViewEx { View = View.Details, FullRowSelect = true, MultiSelect = true, Height = 140 });
            ListViewSelectedItems.Columns.Add("Name", 120);
            ListViewSelectedItems.Columns.Add("Domain", 90);
            ListViewSelectedItems.Columns.Add("SID", 200);
            // Text that names no user adds nothing and stays in the box. Without multiSelect the
            // list holds at most one entry, the newest. Entering the same name twice gives two
            // rows.
            add.Click += (s, e) =>
            {
                AccountInfo account = AccountInfo.Parse(m_Name.Text);
                if (account == null)
                    return;
                if (!multiSelect)
                    ListViewSelectedItems.Items.Clear();
                ListViewSelectedItems.Items.Add(new SecurityListViewItem(account));
                m_Name.Text = string.Empty;
            };
            // Delete removes every selected row; the text box and OK are not affected.
            ListViewSelectedItems.KeyDown += (s, e) =>
            {
                if (e.KeyCode == Keys.Delete)
                    foreach (ListViewItem item in ListViewSelectedItems.SelectedItems)
                        item.Remove();
            };
            DialogLayout.Buttons(this, table, null);
        }

        /// <summary>The chosen entries (SecurityListViewItem).</summary>
        public ListViewEx ListViewSelectedItems { get; private set; }
    }
}
