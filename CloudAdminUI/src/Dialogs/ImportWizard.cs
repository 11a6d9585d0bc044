/*
 * Reads an RDE file into an XmlDataStruct, shows how many items, logs, security groups and
 * settings it holds as four checkable rows, and on OK writes the checked parts into the current
 * data store. ReadFile runs when a file is browsed, or from Import when only a path was typed;
 * m_Data holds the last successful read and is cleared at the start of each attempt. ImportData
 * does the writing inside one DataAccessor transaction and is static, so it also works without the
 * form.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using CloudAdminAPI.Access;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminAPI.Security;
using CloudAdminCommon.Access;
using CloudAdminCommon.Dialogs;
using CloudAdminDataAccess;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;
using BaseItem = CloudAdminAPI.DataObjects.BaseItem;

namespace CloudAdminUI.Dialogs
{
    /// <summary>
    /// Imports an RDE file (as the export wizard writes it; a protected one asks for its
    /// password): its items with their properties, usages and roles, and as chosen its logs,
    /// security groups and settings. An item that exists already is kept unless "Overwrite
    /// existing data" is checked. OK means something was imported.
    /// </summary>
    public class ImportWizard : Office2007Form
    {
        private readonly TextBoxX m_File = new TextBoxX();
        /// <summary>
        /// Rows are added in a fixed order (items, logs, security, settings), and Import reads
        /// their checkboxes by index.
        /// </summary>
        private readonly ListViewEx m_Parts = new ListViewEx { View = View.Details, CheckBoxes = true, FullRowSelect = true, Height = 120 };
        private readonly CheckBoxX m_Overwrite = new CheckBoxX { Text = Properties.Resources.ImportWizard_OverwriteExistingData };
        /// <summary>
        /// Null until a file has been read successfully.
        /// </summary>
        private XmlDataStruct m_Data;

        public ImportWizard()
        {
            TableLayoutPanel table = DialogLayout.Begin(this, Properties.Resources.ImportWizard_Title, 360);
            DialogLayout.Row(table, null, new LabelX { Text = Properties.Resources.ImportWizard_ImportRDE, WordWrap = true, Height = 48 });
            DialogLayout.Row(table, Properties.Resources.ImportWizard_SourceFile, m_File);
            ButtonX browse = DialogLayout.Row(table, null, new ButtonX { Text = CloudAdminResources.Resources.ButtonBrowse, AutoSize = true });
            browse.Dock = DockStyle.None;
            browse.Anchor = AnchorStyles.Right;
            DialogLayout.Row(table, Properties.Resources.ImportWizard_StatusTitle, m_Parts);
            m_Parts.Columns.Add(Properties.Resources.ImportWizard_StatusColumHeader_Type, 200);
            m_Parts.Columns.Add(Properties.Resources.ImportWizard_StatusColumHeader_Count, 80);
            DialogLayout.Row(table, null, m_Overwrite);
            DialogLayout.Buttons(this, table, Import);
            browse.Click += (s, e) => Browse();
        }

        private void Browse()
        {
            using (OpenFileDialog dialog = new OpenFileDialog { Filter = Properties.Resources.ExportWizard_FileFilter_RDE })
            {
                if (dialog.ShowDialog(this) == DialogResult.OK)
                {
                    m_File.Text = dialog.FileName;
                    ReadFile();
                }
            }
        }

        /// <summary>Reads the file, asking for the password of a protected one, and lists what it holds.</summary>
        private bool ReadFile()
        {
            // Clearing first means a failed or cancelled read leaves no stale data or rows behind.
            m_Data = null;
            m_Parts.Items.Clear();
            string password = string.Empty;
            SettingsData settings = SettingsHelper.LoadSettingsData(this, m_File.Text);
            // When the header cannot be read, no password is asked and the read below is tried
            // with an empty one.
            if (settings != null && settings.Encrypted)
            {
                PasswordDialog dialog = new PasswordDialog(false) { CustomTitle = m_File.Text };
                // Cancelling the password prompt aborts without an error message.
                if (dialog.ShowDialog(this) != DialogResult.OK)
                    return false;
                password = dialog.Password;
            }
            m_Data = ReadRdeFile(this, m_File.Text, password);
            if (m_Data == null)
            {
                TaskDialog.Show(this, new TaskDialogInfo(Text, eTaskDialogIcon.Stop, Properties.Resources.Import_Error, Properties.Resources.Import_LoadError, eTaskDialogButton.Ok));
                return false;
            }
            // Settings are not a separate list: they are the properties stored under
            // ConfigDataAccessor.SettingsId.
            int settingsCount = m_Data.Properties.FindAll(cp => cp.ItemId == ConfigDataAccessor.SettingsId).Count;
            AddPart(Properties.Resources.ImportWizard_ListView_BaseItems, m_Data.BaseItems.Count);
            AddPart(Properties.Resources.ImportWizard_ListView_Logs, m_Data.Logs.Count);
            AddPart(Properties.Resources.ImportWizard_ListView_Security, m_Data.SecurityGroups.Count);
            AddPart(Properties.Resources.ImportWizard_ListView_Settings, settingsCount);
            return true;
        }

        private void AddPart(string name, int count)
        {
            // A part with nothing in it starts unchecked.
            m_Parts.Items.Add(new ListViewItem(new[] { name, count.ToString() }) { Checked = count > 0 });
        }

        private bool Import()
        {
            // A typed path that was never browsed is read now; an empty path or a failed read
            // returns false.
            if (m_Data == null && (m_File.Text.Trim().Length == 0 || !ReadFile()))
                return false;
            try
            {
                ImportData(m_Data, m_Parts.Items[0].Checked, m_Parts.Items[1].Checked, m_Parts.Items[2].Checked, m_Parts.Items[3].Checked, m_Overwrite.Checked);
                return true;
            }
            catch (Exception ex)
            {
                MessagesAccessor.Messages.AddMessage(this, MessageTypes.Error, Properties.Resources.Import_Error, ex);
                return false;
            }
        }

        /// <summary>The data of an RDE file; null when it cannot be read or the password is wrong.</summary>
        public static XmlDataStruct ReadRdeFile(IWin32Window owner, string file, string password)
        {
            int version;
            bool readError;
            // The version and read-error outputs are discarded; callers see only null on failure.
            return SettingsHelper.LoadDataFromSettingsFile(owner, file, password ?? string.Empty, false, out version, out readError);
        }

        /// <summary>
        /// Stores the chosen parts of the data in the current environment, in one transaction;
        /// existing items (and groups) are replaced only when overwrite. Returns the number of
        /// items imported.
        /// </summary>
        public static int ImportData(XmlDataStruct data, bool items, bool logs, bool security, bool settings, bool overwrite)
        {
            // Stays 0 when items are not imported.
            int count = 0;
            DataAccessor.StartTransaction();
            // Set only after every chosen part was written, so an exception ends the transaction
            // with false.
            bool ok = false;
            try
            {
                if (items)
                {
                    // Holds only the items actually written. Properties, usages and roles below
                    // are applied only to these, so the data of skipped existing items is left
                    // untouched.
                    List<Guid> imported = new List<Guid>();
                    foreach (BaseItem item in data.BaseItems)
                    {
                        if (!overwrite && DataAccessor.BaseItemGet(item.ItemId) != null)
                            continue;
                        DataAccessor.BaseItemSet(item);
                        imported.Add(item.ItemId);
                    }
                    foreach (PropertiesItemData property in data.Properties)
                        if (imported.Contains(property.ItemId))
                            DataAccessor.PropertiesSet(property);
                    foreach (PropertiesItemUsage usage in data.PropertiesUsage)
                        if (imported.Contains(usage.ItemId))
                            DataAccessor.PropertiesUsageSet(usage);
                    foreach (BaseItemRoleAssignments roles in data.Roles)
                    {
                        if (!imported.Contains(roles.ItemId))
                            continue;
                        // Roles are merged: existing assignments stay and only missing ones are
                        // added, even with overwrite.
                        List<Guid> existing = DataAccessor.BaseItemRolesGet(roles.ItemId) ?? new List<Guid>();
                        foreach (Guid roleId in roles.RoleIds)
                            if (!existing.Contains(roleId))
                                DataAccessor.BaseItemRolesAdd(roles.ItemId, roleId);
                    }
                    count = imported.Count;
                }
                if (logs)
                {
                    foreach (LogItem log in data.Logs)
                    {
                        log.SetTimestampByCode = true;
                        DataAccessor.LogsAdd(log);
                    }
                }
                if (security)
                {
                    foreach (SecurityGroup group in data.SecurityGroups)
                        if (overwrite || DataAccessor.SecurityGroupGet(group.GroupId) == null)
                            DataAccessor.SecurityGroupSet(group);
                    foreach (SecurityGroupAssignments assignments in data.SecurityGroupAssignments)
                        if (overwrite || DataAccessor.SecurityAssignmentsGroupItemGet(assignments.GroupId, assignments.ItemId).Count == 0)
                            DataAccessor.SecurityIdentsOfGroupSet(assignments);
                }
                if (settings)
                {
                    foreach (PropertiesItemData property in data.Properties)
                        if (property.ItemId == ConfigDataAccessor.SettingsId && (property.UserId == Guid.Empty || property.UserId == DataAccessor.UserId))
                            DataAccessor.PropertiesSet(property);
                }
                ok = true;
            }
            finally
            {
                DataAccessor.EndTransaction(ok);
            }
            return count;
        }
    }
}
