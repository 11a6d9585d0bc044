/*
 * Builds a toolbar-over-grid view for one log type; the subclasses only choose the type and two
 * column headers. RefreshData is the single path that loads data: the first Load, the Refresh
 * button, every filter change and every delete call it. Each time, it rebinds the grid to a new
 * DataTable whose column names match the grid columns' DataPropertyName values. The hidden LogId
 * column links each grid row back to its LogItem in Entries, and SelectedEntries and Delete
 * Selected depend on that link. The column layout is restored once after the columns are created,
 * and saved before each rebind and when the handle is destroyed.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CloudAdminCommon.Helper;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;

namespace CloudAdminUI.DockControls
{
    /// <summary>
    /// Lists the entries of one log (newest first) between the From and To dates, filtered by
    /// user; selected or all entries can be deleted and the list exported. The item name and
    /// details columns are named by each log.
    /// </summary>
    public abstract class LogListControl : UserControl, IFloatExtension
    {
        /// <summary>
        /// Chooses which log is read and deleted from.
        /// </summary>
        private readonly LogTypes m_LogType;
        private readonly DataGridViewXLayoutSaver m_LayoutSaver;
        private readonly CheckBoxX m_CheckFrom = new CheckBoxX { AutoSize = true };
        /// <summary>
        /// Both pickers start disabled and are enabled only while their check box is ticked; an
        /// unticked box means the picker's date is not used.
        /// </summary>
        private readonly DateTimePicker m_From = new DateTimePicker { Width = 110, Format = DateTimePickerFormat.Short, Enabled = false };
        private readonly CheckBoxX m_CheckTo = new CheckBoxX { AutoSize = true };
        private readonly DateTimePicker m_To = new DateTimePicker { Width = 110, Format = DateTimePickerFormat.Short, Enabled = false };
        private readonly TextBoxX m_User = new TextBoxX { Width = 110 };
        private readonly ButtonX m_DeleteSelected = new ButtonX { AutoSize = true };
        private readonly ButtonX m_DeleteAll = new ButtonX { AutoSize = true };

        protected LogListControl(LogTypes logType, string itemNameHeader, string detailsHeader)
        {
            m_LogType = logType;

            // Columns are defined by hand because AutoGenerateColumns is off, so only table
            // columns with a matching DataPropertyName are shown.
            Grid = new DataGridViewX { Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false, AllowUserToDeleteRows = false, SelectionMode = DataGridViewSelectionMode.FullRowSelect, RowHeadersVisible = false, AutoGenerateColumns = false };
            Toolbar = new FlowLayoutPanel { Dock = DockStyle.Top, AutoSize = true, WrapContents = true, Padding = new Padding(2) };

            m_CheckFrom.Text = Properties.Resources.Logs_From;
            m_CheckTo.Text = Properties.Resources.Logs_To;
            // These defaults are set before the ValueChanged handlers are attached below, so they
            // trigger no reload during construction.
            m_From.Value = DateTime.Today.AddDays(-7);
            m_To.Value = DateTime.Today;
            ButtonX refresh = new ButtonX { Text = Properties.Resources.Logs_Refresh, AutoSize = true, Image = CloudAdminResources.Images.document_refresh16 };
            ButtonX export = new ButtonX { Text = Properties.Resources.Logs_Export, AutoSize = true, Image = CloudAdminResources.Images.export16 };
            // Any underscore in the resource text is removed before the text is shown.
            m_DeleteSelected.Text = Properties.Resources.Logs_DeleteSelected.Replace("_", string.Empty);
            m_DeleteAll.Text = Properties.Resources.Logs_DeleteAll;

            Toolbar.Controls.Add(refresh);
            Toolbar.Controls.Add(m_CheckFrom);
            Toolbar.Controls.Add(m_From);
            Toolbar.Controls.Add(m_CheckTo);
            Toolbar.Controls.Add(m_To);
            Toolbar.Controls.Add(new Label { Text = Properties.Resources.Logs_User, AutoSize = true, Margin = new Padding(6, 6, 0, 0) });
            Toolbar.Controls.Add(m_User);
            Toolbar.Controls.Add(m_DeleteSelected);
            Toolbar.Controls.Add(m_DeleteAll);
            Toolbar.Controls.Add(export);
            // Because the toolbar is added last, WinForms docks it first at the top, and the Fill
            // grid takes the space left below it.
            Controls.Add(Grid);
            Controls.Add(Toolbar);

            // LogId and ItemId are hidden columns; SelectedEntries reads LogId back from the bound
            // row to find the selected entries.
            AddColumn("LogId", null, false);
            AddColumn("Timestamp", Properties.Resources.Logs_ColumnTimestamp, true);
            AddColumn("ItemId", null, false);
            AddColumn("ItemName", itemNameHeader, true);
            AddColumn("Details", detailsHeader, true).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            AddColumn("Username", Properties.Resources.Logs_ColumnUsername, true);
            AddColumn("Client", Properties.Resources.Logs_ColumnClient, true);
            // The layout is stored per log type, for example under "ErrorLog" for LogTypes.Error,
            // and is applied only after all columns exist.
            m_LayoutSaver = new DataGridViewXLayoutSaver(logType + "Log", Grid);
            m_LayoutSaver.SetGridLayout();
            HandleDestroyed += (s, e) => m_LayoutSaver.GetAndSaveLayout();

            refresh.Click += (s, e) => RefreshData();
            // Every filter change reloads the log at once, including each keystroke in the user
            // box.
            m_CheckFrom.CheckedChanged += (s, e) => { m_From.Enabled = m_CheckFrom.Checked; RefreshData(); };
            m_CheckTo.CheckedChanged += (s, e) => { m_To.Enabled = m_CheckTo.Checked; RefreshData(); };
            m_From.ValueChanged += (s, e) => RefreshData();
            m_To.ValueChanged += (s, e) => RefreshData();
            m_User.TextChanged += (s, e) => RefreshData();
            m_DeleteSelected.Click += (s, e) => Delete(SelectedLogIds(), Properties.Resources.Logs_DeleteSelectedQuestion);
            // Delete All passes null to LogsRemove where Delete Selected passes a list of ids.
            m_DeleteAll.Click += (s, e) => Delete(null, Properties.Resources.Logs_DeleteAllQuestion);
            export.Click += (s, e) => DataGridViewXHelper.ExportDataGrid(Grid, "(*.csv) | *.csv", true, 1, this);
            // The Delete Selected button follows both the current selection and the delete
            // permission.
            Grid.SelectionChanged += (s, e) => m_DeleteSelected.Enabled = CanDelete && Grid.SelectedRows.Count > 0;
        }

        protected DataGridViewX Grid { get; private set; }
        protected FlowLayoutPanel Toolbar { get; private set; }

        public Icon FloatWindowIcon { get; set; }

        /// <summary>The shown entries, newest first.</summary>
        public List<LogItem> Entries { get; private set; } = new List<LogItem>();

        /// <summary>
        /// The security check runs on every read, so a changed permission applies at the next
        /// refresh or selection change.
        /// </summary>
        private static bool CanDelete
        {
            get { return DataAccessor.SecurityItemIsAllowedForIdent(CloudAdminCommon.Security.SecurityIdents.LogbookDelete); }
        }

        /// <summary>Reads the log again for the chosen dates (the whole From and To days) and user.</summary>
        public void RefreshData()
        {
            // A ticked From starts at midnight of that day. A ticked To moves to midnight of the
            // following day, so a To of 5 March gives an upper bound of 6 March 00:00 and the
            // whole day is included.
            DateTime from = m_CheckFrom.Checked ? m_From.Value.Date : DateTime.MaxValue;
            DateTime to = m_CheckTo.Checked ? m_To.Value.Date.AddDays(1) : DateTime.MaxValue;
            // An empty user box is sent as null rather than as an empty string.
            Entries = DataAccessor.LogsGet(m_LogType, Guid.Empty, from, to, null, string.IsNullOrEmpty(m_User.Text) ? null : m_User.Text, null);
            // Sorting uses LogItem's own ordering.
            Entries.Sort();

            // The table's column names must equal the DataPropertyName values set in AddColumn;
            // the computer name goes into the Client column.
            DataTable table = new DataTable();
            table.Columns.Add("LogId", typeof(Guid));
            table.Columns.Add("Timestamp", typeof(DateTime));
            table.Columns.Add("ItemId", typeof(Guid));
            table.Columns.Add("ItemName", typeof(string));
            table.Columns.Add("Details", typeof(string));
            table.Columns.Add("Username", typeof(string));
            table.Columns.Add("Client", typeof(string));
            foreach (LogItem log in Entries)
                table.Rows.Add(log.LogId, log.Timestamp, log.ItemId, log.ItemName, log.Details, log.Username, log.Computername);

            // The current layout is saved before the data source is replaced, so the user's column
            // widths and order are stored first.
            m_LayoutSaver.GetAndSaveLayout();
            Grid.DataSource = table;

            // Delete All needs at least one loaded entry as well as the permission.
            m_DeleteAll.Enabled = CanDelete && Entries.Count > 0;
            m_DeleteSelected.Enabled = CanDelete && Grid.SelectedRows.Count > 0;
        }

        /// <summary>
        /// The first load happens at Load rather than in the constructor, after the control has
        /// been set up.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            RefreshData();
        }

        private DataGridViewColumn AddColumn(string name, string header, bool visible)
        {
            // Every column starts 130 pixels wide, and Name and DataPropertyName are both set to
            // the given name.
            DataGridViewTextBoxColumn column = new DataGridViewTextBoxColumn { Name = name, DataPropertyName = name, HeaderText = header, Visible = visible, Width = 130 };
            Grid.Columns.Add(column);
            return column;
        }

        /// <summary>The entries of the selected rows.</summary>
        protected List<LogItem> SelectedEntries()
        {
            List<LogItem> selected = new List<LogItem>();
            foreach (DataGridViewRow row in Grid.SelectedRows)
            {
                // The LogId is read from the bound DataRow and matched against Entries. Rows whose
                // id is not found are skipped, so the result can be shorter than the selection.
                Guid id = CommonHelper.Helper.Helper.GetGuidFromDataRow(((DataRowView)row.DataBoundItem).Row, "LogId");
                LogItem log = Entries.Find(cp => cp.LogId == id);
                if (log != null)
                    selected.Add(log);
            }
            return selected;
        }

        private List<Guid> SelectedLogIds()
        {
            return SelectedEntries().ConvertAll(cp => cp.LogId);
        }

        private void Delete(List<Guid> logIds, string question)
        {
            // Any answer other than Yes cancels the delete.
            if (TaskDialog.Show(this, new TaskDialogInfo(Text, eTaskDialogIcon.Delete, Properties.Resources.Logs_DeleteTitle, question, eTaskDialogButton.Yes | eTaskDialogButton.No)) != eTaskDialogResult.Yes)
                return;
            DataAccessor.LogsRemove(m_LogType, Guid.Empty, logIds);
            // Reloading after the delete also updates both delete buttons.
            RefreshData();
        }
    }

    /// <summary>The error log: the errors the program reported.</summary>
    public class ErrorLogControl : LogListControl
    {
        /// <summary>
        /// Error entries show the error type in the item name column and the message in the details
        /// column.
        /// </summary>
        public ErrorLogControl()
            : base(LogTypes.Error, Properties.Resources.ErrorLog_ColumnType, Properties.Resources.ErrorLog_ColumnMessage)
        {
        }
    }

    /// <summary>The change log: which item was changed how, by whom.</summary>
    public class ChangeLogControl : LogListControl
    {
        public ChangeLogControl()
            : base(LogTypes.Change, Properties.Resources.ChangeLog_Name, Properties.Resources.ChangeLog_Action)
        {
        }
    }

    /// <summary>The security log: logons and logoffs (the entry's details) by user and client.</summary>
    public class SecurityLogControl : LogListControl
    {
        public SecurityLogControl()
            : base(LogTypes.Security, Properties.Resources.Logs_ColumnItemName, Properties.Resources.SecurityLog_ColumnAction)
        {
        }
    }
}
