/*
 * Lets the user pick items from a checkbox tree built from the data store and exports them either
 * as an RDE file or as a CSV of connections. ExportOptions carries the extras chosen in the check
 * list into GetExportData, which collects every item below each selected one plus its ancestors,
 * properties, usages, roles, logs, security data and settings; ExportToFile hands that to
 * SettingsHelper to write. The CSV path instead expands each selection into connection ids through
 * CsvExportHelper. The two static methods work without the form, given ids and options.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using CloudAdminAPI.Access;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminAPI.Security;
using CloudAdminCommon.Access;
using CloudAdminCommon.Dialogs;
using CloudAdminCommon.Helper;
using CloudAdminDataAccess;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;

namespace CloudAdminUI.Dialogs
{
    /// <summary>What an RDE export holds besides the chosen items.</summary>
    public class ExportOptions
    {
        /// <summary>
        /// Filled in check-list order; each entry adds the logs of that type to the export.
        /// </summary>
        public List<LogTypes> Logs = new List<LogTypes>();
        public bool Security;
        public bool EnvironmentSettings;
        public bool UserSettings;
    }

    /// <summary>
    /// Exports the checked items (with everything below them) to an RDE file, optionally
    /// password protected, with the chosen logs, security groups and settings; or the
    /// connections below them to a CSV file. The item selected in the navigation tree is
    /// checked at the start.
    /// </summary>
    public class ExportWizard : Office2007Form
    {
        private readonly RadioButton m_TypeRde = new RadioButton { Text = Properties.Resources.ExportWizard_SelectType_RDE, Checked = true, AutoSize = true };
        private readonly RadioButton m_TypeCsv = new RadioButton { Text = Properties.Resources.ExportWizard_SelectType_CSV, AutoSize = true };
        /// <summary>
        /// Each node's Tag holds the item's Guid, which CollectChecked casts back.
        /// </summary>
        private readonly TreeView m_Tree = new TreeView { CheckBoxes = true, Height = 220 };
        /// <summary>
        /// Item positions are fixed: 0 to 4 are logs, 5 security, 6 environment settings, 7 user
        /// settings. Export reads them by index, so the order of the Add calls below must not
        /// change.
        /// </summary>
        private readonly CheckedListBox m_Include = new CheckedListBox { Height = 130, CheckOnClick = true };
        private readonly TextBoxX m_File = new TextBoxX();
        private readonly TextBoxX m_Password = new TextBoxX { UseSystemPasswordChar = true };
        private readonly TextBoxX m_Confirm = new TextBoxX { UseSystemPasswordChar = true };

        public ExportWizard()
        {
            TableLayoutPanel table = DialogLayout.Begin(this, Properties.Resources.ExportWizard_Title, 380);
            FlowLayoutPanel type = DialogLayout.Row(table, Properties.Resources.ExportWizard_SelectType_Title, new FlowLayoutPanel { AutoSize = true });
            type.Controls.Add(m_TypeRde);
            type.Controls.Add(m_TypeCsv);
            DialogLayout.Row(table, Properties.Resources.ExportWizard_SourceSelectionTitle, m_Tree);
            DialogLayout.Row(table, Properties.Resources.ExportWizard_Settings, m_Include);
            m_Include.Items.Add(Properties.Resources.ExportWizard_LogLogBook);
            m_Include.Items.Add(Properties.Resources.ExportWizard_LogChange);
            m_Include.Items.Add(Properties.Resources.ExportWizard_LogConnectionHistory);
            m_Include.Items.Add(Properties.Resources.ExportWizard_LogError);
            m_Include.Items.Add(Properties.Resources.ExportWizard_LogSecurity);
            m_Include.Items.Add(Properties.Resources.ExportWizard_Security);
            m_Include.Items.Add(Properties.Resources.ExportWizard_Settings_Environment);
            m_Include.Items.Add(Properties.Resources.ExportWizard_Settings_User);
            DialogLayout.Row(table, Properties.Resources.ExportWizard_DestinationFile, m_File);
            ButtonX browse = DialogLayout.Row(table, null, new ButtonX { Text = CloudAdminResources.Resources.ButtonBrowse, AutoSize = true });
            browse.Dock = DockStyle.None;
            browse.Anchor = AnchorStyles.Right;
            DialogLayout.Row(table, Properties.Resources.DatabaseWizard_Password, m_Password);
            DialogLayout.Row(table, Properties.Resources.DatabaseWizard_ConfirmPassword, m_Confirm);
            DialogLayout.Buttons(this, table, Export);

            browse.Click += (s, e) => Browse();
            // Logs, security, settings and password apply only to RDE, so CSV disables them; their
            // values stay, and Export still compares the two password fields.
            m_TypeRde.CheckedChanged += (s, e) => m_Include.Enabled = m_Password.Enabled = m_Confirm.Enabled = m_TypeRde.Checked;
            m_Tree.AfterCheck += (s, e) =>
            {
                // Only user clicks (Action not Unknown) push the state down. Setting child.Checked
                // raises AfterCheck again with Action Unknown, so only direct children follow;
                // deeper levels need no update because a checked node already stands for its whole
                // subtree.
                if (e.Action != TreeViewAction.Unknown)
                    foreach (TreeNode child in e.Node.Nodes)
                        child.Checked = e.Node.Checked;
            };
            FillTree();
        }

        private void FillTree()
        {
            // Without a desktop interface Guid.Empty is used, so normally nothing starts checked.
            Guid selected = DesktopAccessor.DesktopInterface == null ? Guid.Empty : DesktopAccessor.DesktopInterface.SelectedNodeId;
            foreach (IBaseItem root in DataAccessor.GetRootItems())
                m_Tree.Nodes.Add(Node(root, selected));
        }

        /// <summary>
        /// Builds the node and its whole subtree recursively; the tree is read once when the form
        /// opens.
        /// </summary>
        private static TreeNode Node(IBaseItem item, Guid selected)
        {
            TreeNode node = new TreeNode(item.Text) { Tag = item.ItemId, Checked = item.ItemId == selected };
            foreach (IBaseItem child in DataAccessor.BaseItemGetChilds(item.ItemId))
            {
                // An item listed among its own children is skipped, so the recursion cannot loop
                // on it.
                if (child.ItemId != item.ItemId)
                    node.Nodes.Add(Node(child, selected));
            }
            return node;
        }

        /// <summary>The checked items whose parent is not checked (each stands for its subtree).</summary>
        public List<Guid> SelectedItemIds
        {
            get
            {
                List<Guid> ids = new List<Guid>();
                CollectChecked(m_Tree.Nodes, ids);
                return ids;
            }
        }

        /// <summary>
        /// Walks depth-first and stops descending at a checked node. Example: folder A checked with
        /// B and C below it yields only A; with A unchecked and B checked it yields B.
        /// </summary>
        private static void CollectChecked(TreeNodeCollection nodes, List<Guid> ids)
        {
            foreach (TreeNode node in nodes)
            {
                if (node.Checked)
                    ids.Add((Guid)node.Tag);
                else
                    CollectChecked(node.Nodes, ids);
            }
        }

        private void Browse()
        {
            // No overwrite prompt here; Export asks instead, so the question also covers a typed
            // path.
            using (SaveFileDialog dialog = new SaveFileDialog { Filter = m_TypeRde.Checked ? Properties.Resources.ExportWizard_FileFilter_RDE : Properties.Resources.ExportWizard_FileFilter_CSV, FileName = m_File.Text, OverwritePrompt = false })
            {
                if (dialog.ShowDialog(this) == DialogResult.OK)
                    m_File.Text = dialog.FileName;
            }
        }

        private bool Export()
        {
            string file = m_File.Text.Trim();
            List<Guid> ids = SelectedItemIds;
            // A missing file name or an empty selection just returns false, without a message.
            if (file.Length == 0 || ids.Count == 0)
                return false;
            if (m_Password.Text != m_Confirm.Text)
            {
                DialogLayout.Warn(this, Properties.Resources.ErrorSetPassword);
                return false;
            }
            // Any answer but Yes cancels the export.
            if (File.Exists(file) && TaskDialog.Show(this, new TaskDialogInfo(Text, eTaskDialogIcon.Exclamation, Properties.Resources.ExportWizard_OverwriteFile_Header, Properties.Resources.ExportWizard_OverwriteFile_Text, eTaskDialogButton.Yes | eTaskDialogButton.No)) != eTaskDialogResult.Yes)
                return false;

            try
            {
                if (m_TypeCsv.Checked)
                {
                    CsvExportHelper csv = new CsvExportHelper();
                    // Connections reached from more than one selected item are listed once, in
                    // first-seen order.
                    List<Guid> connections = new List<Guid>();
                    foreach (Guid id in ids)
                        foreach (Guid connection in csv.GetIdListForExportCsv(id))
                            if (!connections.Contains(connection))
                                connections.Add(connection);
                    csv.ExportCsv(file, connections, ConfigDataAccessor.InternalSettings.CsvColumns);
                    TaskDialog.Show(this, new TaskDialogInfo(Text, eTaskDialogIcon.Information, Properties.Resources.ExportWizard_ExportTitle, Properties.Resources.ExportWizard_ExportCSVDone, eTaskDialogButton.Ok));
                }
                else
                {
                    ExportOptions options = new ExportOptions
                    {
                        Security = m_Include.GetItemChecked(5),
                        EnvironmentSettings = m_Include.GetItemChecked(6),
                        UserSettings = m_Include.GetItemChecked(7)
                    };
                    // Array positions match check-list rows 0 to 4.
                    LogTypes[] logs = { LogTypes.Computer, LogTypes.Change, LogTypes.ConnectionHistory, LogTypes.Error, LogTypes.Security };
                    for (int i = 0; i < logs.Length; i++)
                        if (m_Include.GetItemChecked(i))
                            options.Logs.Add(logs[i]);
                    ExportToFile(this, file, m_Password.Text, ids, options);
                    TaskDialog.Show(this, new TaskDialogInfo(Text, eTaskDialogIcon.Information, Properties.Resources.ExportWizard_ExportTitle, Properties.Resources.ExportWizard_ExportRDEDone, eTaskDialogButton.Ok));
                }
                return true;
            }
            catch (Exception ex)
            {
                // The CSV case has its own message text; the RDE case uses the dialog title.
                MessagesAccessor.Messages.AddMessage(this, MessageTypes.Error, m_TypeCsv.Checked ? Properties.Resources.ExportWizard_ErrorExportCSV : Text, ex);
                return false;
            }
        }

        /// <summary>
        /// The data of the items (with their subtrees, properties, usages and roles; their parent
        /// folders up to the root as plain items, so an import can place them) and the chosen extras.
        /// </summary>
        public static XmlDataStruct GetExportData(List<Guid> itemIds, ExportOptions options)
        {
            // AddSubtree fills ids depth-first with each selected item and everything below it,
            // once each. Only these ids get properties, usages and roles.
            XmlDataStruct data = new XmlDataStruct();
            List<Guid> ids = new List<Guid>();
            foreach (Guid id in itemIds)
                AddSubtree(id, ids);

            List<IBaseItem> items = new List<IBaseItem>();
            foreach (Guid id in ids)
            {
                items.Add(DataAccessor.BaseItemGet(id));
                data.Properties.AddRange(ExportHelper.ConvertIPropertiesItemDataList(DataAccessor.PropertiesGetAll(id)));
                data.PropertiesUsage.AddRange(ExportHelper.ConvertIPropertiesItemUsageList(DataAccessor.PropertiesUsageGet(id)));
                List<Guid> roles = DataAccessor.BaseItemRolesGet(id);
                // Items without a role list get no entry.
                if (roles != null)
                    data.Roles.Add(new BaseItemRoleAssignments { ItemId = id, RoleIds = new List<Guid>(roles) });
            }
            // Then each selected item's ancestors are added up to the root, stopping early at one
            // already collected. Example: exporting Server inside Folder B inside Root adds B and
            // Root as bare items without their properties. A root is recognised by a parent id
            // equal to its own id.
            foreach (Guid id in itemIds)
            {
                IBaseItem parent = DataAccessor.BaseItemGet(DataAccessor.BaseItemGet(id).ParentItemId);
                while (parent != null && !ids.Contains(parent.ItemId))
                {
                    // Ancestors also join ids, so the security loop below reads their assignments
                    // too.
                    ids.Add(parent.ItemId);
                    items.Add(parent);
                    parent = parent.ParentItemId == parent.ItemId ? null : DataAccessor.BaseItemGet(parent.ParentItemId);
                }
            }
            data.BaseItems = ExportHelper.ConvertIBaseItemList(items);

            foreach (LogTypes logType in options.Logs)
                data.Logs.AddRange(DataAccessor.LogsGet(logType, Guid.Empty, DateTime.MaxValue, DateTime.MaxValue));
            if (options.Security)
            {
                data.SecurityGroups.AddRange(DataAccessor.SecurityGroupGetAll());
                // Assignments are read for Guid.Empty as well as for every collected id.
                data.SecurityGroupAssignments.AddRange(DataAccessor.SecurityAssignmentsItemGet(Guid.Empty));
                foreach (Guid id in ids)
                    data.SecurityGroupAssignments.AddRange(DataAccessor.SecurityAssignmentsItemGet(id));
            }
            foreach (IPropertiesItemData setting in DataAccessor.PropertiesGetAll(ConfigDataAccessor.SettingsId))
            {
                // Settings are properties of ConfigDataAccessor.SettingsId: those with an empty
                // UserId count as environment settings, those of the current user as user
                // settings, and other users' settings are never exported.
                if ((options.EnvironmentSettings && setting.UserId == Guid.Empty) || (options.UserSettings && setting.UserId != Guid.Empty && setting.UserId == DataAccessor.UserId))
                    data.Properties.Add(ExportHelper.ConvertIPropertiesItemDataList(new List<IPropertiesItemData> { setting })[0]);
            }
            return data;
        }

        /// <summary>Writes the export as an RDE file, encrypted when a password is given.</summary>
        public static void ExportToFile(IWin32Window owner, string file, string password, List<Guid> itemIds, ExportOptions options)
        {
            XmlDataStruct data = GetExportData(itemIds, options);
            // Encryption is on exactly when the password is non-empty; a null password is passed
            // as empty.
            SettingsHelper.SaveDataToSettings(owner, data, new SettingsData { SchemeVersion = 4 }, !string.IsNullOrEmpty(password), password ?? string.Empty, file);
        }

        private static void AddSubtree(Guid id, List<Guid> ids)
        {
            // Skips ids already collected, which guards against cycles and overlapping selections,
            // and ids that no longer resolve to an item, together with anything below them.
            if (ids.Contains(id) || DataAccessor.BaseItemGet(id) == null)
                return;
            ids.Add(id);
            foreach (IBaseItem child in DataAccessor.BaseItemGetChilds(id))
                AddSubtree(child.ItemId, ids);
        }
    }
}
