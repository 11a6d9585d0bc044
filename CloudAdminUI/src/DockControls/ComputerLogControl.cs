/*
 * Shows the logbook entries of one computer in a grid and lets the user add, replace, delete and
 * export them. SetCurrentItem stores the item's id and display text. RefreshData then fetches that
 * item's computer logs for the chosen date range into the cached list. FilterCachedData narrows
 * that list by the user and details text boxes, rebinds the grid and restores sort and layout.
 * Every add, update or delete goes through DataAccessor and then calls RefreshData, and each
 * action button is enabled only when the LogbookEdit or LogbookDelete permission allows it. Filter
 * settings are read in the constructor and written back in DockControlClosing.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using CloudAdminAPI.Interfaces;

using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Helper;
using CommonHelper.Helper;
using DevComponents.DotNetBar;

namespace CloudAdminUI.DockControls
{
    public partial class ComputerLogControl : UserControl, IFloatExtension, CloudAdminCommon.Interfaces.IDockControlClose
    {
        #region Fields

        /// <summary>
        /// Log entries from the last RefreshData call; FilterCachedData filters this cache, so text
        /// filters work on it while date changes reload it.
        /// </summary>
        private List<LogItem> logs = null;

        private Icon m_Icon = null;
        /// <summary>
        /// Guid.Empty means no item is selected; FilterCachedData then disables editing and leaves
        /// the grid as it was.
        /// </summary>
        private Guid m_CurrentItemId = Guid.Empty;
        private string m_CurrentItemText = String.Empty;
        /// <summary>
        /// Keeps the grid's column layout under the key "ComputerLog"; it is created before the
        /// filter defaults are set, and FilterCachedData saves and reapplies the layout around each
        /// rebind.
        /// </summary>
        private DataGridViewXLayoutSaver m_LayoutSaver = null;

        /// <summary>
        /// Reentrancy guard for the date pickers: their handlers change the picker's own Value,
        /// which raises ValueChanged again.
        /// </summary>
        private bool m_DoNotRefresh = false;

        #endregion Fields

        #region Constructor

        public ComputerLogControl()
        {
            InitializeComponent();
            LocalizeControls();

            // Setting the picker values below raises ValueChanged, so the handlers normalise the
            // time of day and call RefreshData while no item is set yet.
            m_LayoutSaver = new DataGridViewXLayoutSaver("ComputerLog", dataGridViewX1);

            /* set default filter settings */
            dateTimePickerTo.Value = DateTime.Now;
            dateTimePickerFrom.Value = new DateTime(2000, 1, 1);

            dataGridViewX1.SelectionChanged += new EventHandler(dataGridViewX1_SelectionChanged);
            // Called once by hand so the delete and update buttons start in a state that matches
            // the empty grid.
            dataGridViewX1_SelectionChanged(null, null);

            buttonItemDeleteAll.Enabled = DataAccessor.SecurityItemIsAllowedForIdent(CloudAdminCommon.Security.SecurityIdents.LogbookDelete);
            buttonXAddLog.Enabled = DataAccessor.SecurityItemIsAllowedForIdent(CloudAdminCommon.Security.SecurityIdents.LogbookEdit);

            // Runs after the defaults so saved dates, when present and parseable, replace them.
            LoadFilterSettings();

            this.HelpRequested += new HelpEventHandler(ComputerLogControl_HelpRequested);
        }

        #endregion Constructor

        #region Methods

        /// <summary>
        /// Entry point for showing another item; it always reloads from the data source instead of
        /// filtering the cache.
        /// </summary>
        public void SetCurrentItem(Guid id, String text)
        {
            m_CurrentItemId = id;
            m_CurrentItemText = text;

            RefreshData();
        }

        /// <summary>
        /// Reads the stored filter, a list of strings each tagged with a prefix such as "#From:" or
        /// "#User:"; DockControlClosing writes the same format.
        /// </summary>
        void LoadFilterSettings()
        {
            InternalSettings settings = ConfigDataAccessor.InternalSettings;

            /* set filter controls */
            commandFilter.Checked = settings.ShowComputerLogFilter;
            panelEx2.Visible = commandFilter.Checked;

            buttonItemSaveFilter.Checked = settings.SaveComputerLogFilter;

            // Strings with an unknown prefix are ignored, and a missing prefix leaves that control
            // at its default.
            foreach (String filterSetting in settings.ComputerLogFilterData)
            {
                if (filterSetting.StartsWith("#From:"))
                {
                    checkBoxXFrom.Checked = true;
                    // The checkbox is checked before parsing, so a date that cannot be parsed
                    // leaves the filter on with the picker's previous value, and the exception is
                    // swallowed.
                    try
                    {
                        dateTimePickerFrom.Value = Convert.ToDateTime(filterSetting.Replace("#From:", String.Empty));
                    }
                    catch (Exception)
                    { }
                }
                else if (filterSetting.StartsWith("#To:"))
                {
                    checkBoxXTo.Checked = true;
                    try
                    {
                        dateTimePickerTo.Value = Convert.ToDateTime(filterSetting.Replace("#To:", String.Empty));
                    }
                    catch (Exception)
                    { }
                }
                else if (filterSetting.StartsWith("#Details:"))
                {
                    textBoxDetails.Text = filterSetting.Replace("#Details:", String.Empty);
                }
                else if (filterSetting.StartsWith("#User:"))
                {
                    textBoxUser.Text = filterSetting.Replace("#User:", String.Empty);
                }
            }

            // Set here as well, since the CheckedChanged handlers run only when the checked state
            // actually changes.
            dateTimePickerFrom.Enabled = checkBoxXFrom.Checked;
            dateTimePickerTo.Enabled = checkBoxXTo.Checked;
        }

        void ComputerLogControl_HelpRequested(object sender, HelpEventArgs hlpevent)
        {
            HelpFileCaller.OpenHelpTopic(HelpTopicIds.Using_Computers_Logbook);
        }

        void LocalizeControls()
        {
            labelLogText.Text = Properties.Resources.Logbook_LogText;

            labelItemCurrentItem.Text = Properties.Resources.Logbook_CurrentItem;

            buttonItemDeleteSelected.Text = Properties.Resources.Logs_DeleteSelected;
            buttonItemDeleteAll.Text = Properties.Resources.Logs_DeleteAll;

            buttonXAddLog.Text = Properties.Resources.Logbook_AddLog;
            buttonXUpdateLog.Text = Properties.Resources.Logbook_UpdateLog;

            commandRefresh.Text = Properties.Resources.Logs_Refresh;
            commandFilter.Text = Properties.Resources.Logs_Filter;
            buttonItemSaveFilter.Text = Properties.Resources.Logs_SaveFilter;

            checkBoxXFrom.Text = Properties.Resources.Logs_From;
            checkBoxXTo.Text = Properties.Resources.Logs_To;
            labelUser.Text = Properties.Resources.Logs_User;
            labelDetails.Text = Properties.Resources.Logbook_Details;

            /* button images */
            buttonItemDeleteSelected.Image = CloudAdminResources.Images.document_delete16;
            buttonItemDeleteAll.Image = CloudAdminResources.Images.document_delete16;
            buttonItemExport.Image = CloudAdminResources.Images.export16;
            commandFilter.Image = CloudAdminResources.Images.document_find16;
            commandRefresh.Image = CloudAdminResources.Images.document_refresh16;
        }

        #endregion Methods

        /// <summary>
        /// Also called directly with null arguments after each rebind. Setting textBoxLogText.Text
        /// raises TextChanged, so selecting a row also re-evaluates the Add log button.
        /// </summary>
        void dataGridViewX1_SelectionChanged(object sender, EventArgs e)
        {
            buttonItemDeleteSelected.Enabled = (dataGridViewX1.Rows.Count > 0) && DataAccessor.SecurityItemIsAllowedForIdent(CloudAdminCommon.Security.SecurityIdents.LogbookDelete);

            if (dataGridViewX1.SelectedRows.Count == 1)
            {
                // The grid is bound to a DataTable in FilterCachedData, so each row's
                // DataBoundItem is a DataRowView.
                DataRow row = ((DataRowView)dataGridViewX1.SelectedRows[0].DataBoundItem).Row;

                // Loads the selected entry's text so it can be edited and sent back with Update
                // log; Update is enabled only when exactly one row is selected.
                textBoxLogText.Text = CommonHelper.Helper.Helper.GetStringFromDataRow(row, "Details");
                buttonXUpdateLog.Enabled = DataAccessor.SecurityItemIsAllowedForIdent(CloudAdminCommon.Security.SecurityIdents.LogbookEdit);
            }
            else
            {
                textBoxLogText.Text = String.Empty;
                buttonXUpdateLog.Enabled = false;
            }
        }

        #region IDockWindow Member

        public Icon FloatWindowIcon
        {
            get
            {
                return m_Icon;
            }
            set
            {
                m_Icon = value;
            }
        }

        /// <summary>
        /// An unchecked date box widens that side of the range to a fixed far bound, so the query
        /// always gets both ends.
        /// </summary>
        public void RefreshData()
        {
            Cursor = Cursors.WaitCursor;

            DateTime fromDate = dateTimePickerFrom.Value;
            DateTime toDate = dateTimePickerTo.Value;
            if (!checkBoxXFrom.Checked)
                fromDate = new DateTime(2000, 1, 1);
            if (!checkBoxXTo.Checked)
                toDate = new DateTime(2500, 1, 1);

            // Replaces the cache entirely; the user and details filters are applied afterwards,
            // locally, in FilterCachedData.
            logs = DataAccessor.LogsGet(LogTypes.Computer, m_CurrentItemId, fromDate, toDate);

            FilterCachedData();

            Cursor = Cursors.Default;
        }

        /// <summary>
        /// Rebuilds the grid from the cache without contacting the data source, using the current
        /// user and details text.
        /// </summary>
        void FilterCachedData()
        {
            Cursor = Cursors.WaitCursor;

            // With no item selected, all editing controls are disabled and the grid is not
            // rebound.
            if (m_CurrentItemId.Equals(Guid.Empty))
            {
                textBoxItemCurrent.Text = String.Empty;

                buttonXAddLog.Enabled = false;
                buttonItemDeleteAll.Enabled = false;
                buttonItemDeleteSelected.Enabled = false;
                textBoxLogText.Enabled = false;

                // Called to reset the log text box and the update button after the controls above
                // are disabled.
                dataGridViewX1_SelectionChanged(null, null);
            }
            else
            {
                buttonXAddLog.Enabled = DataAccessor.SecurityItemIsAllowedForIdent(CloudAdminCommon.Security.SecurityIdents.LogbookEdit);
                buttonItemDeleteAll.Enabled = DataAccessor.SecurityItemIsAllowedForIdent(CloudAdminCommon.Security.SecurityIdents.LogbookDelete);
                textBoxLogText.Enabled = true;

                textBoxItemCurrent.Text = m_CurrentItemText;

                // Builds the table with columns LogId, Timestamp, Username and Details, which the
                // column setup below looks up by name.
                DataTable dt = LogHelper.GetComputerLogDataTable(logs, textBoxUser.Text, textBoxDetails.Text);

                // The current layout is stored before rebinding, because replacing the DataSource
                // regenerates the columns.
                m_LayoutSaver.GetAndSaveLayout();

                // The sort column and direction are captured now because rebinding drops them; -1
                // means the grid was unsorted.
                int selectedColumn = -1;

                if (dataGridViewX1.SortedColumn != null)
                    selectedColumn = dataGridViewX1.SortedColumn.Index;

                SortOrder sortOder = dataGridViewX1.SortOrder;

                /* fill the grid */
                dataGridViewX1.SuspendLayout();
                // Clearing the source first makes the grid drop the old columns before binding the
                // new table.
                dataGridViewX1.DataSource = null;
                dataGridViewX1.DataSource = dt;

                // An exception while sizing is swallowed, so the header, visibility and sort steps
                // below still run.
                try
                {
                    dataGridViewX1.Columns["Username"].Width = 160;
                    dataGridViewX1.Columns["Timestamp"].Width = 160;

                    dataGridViewX1.Columns["Details"].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                    dataGridViewX1.Columns["Details"].MinimumWidth = 100;
                }
                catch (Exception)
                { }

                dataGridViewX1.Columns["Timestamp"].HeaderText = Properties.Resources.Logbook_ColumnTimestamp;
                dataGridViewX1.Columns["Username"].HeaderText = Properties.Resources.Logbook_ColumnUsername;
                dataGridViewX1.Columns["Details"].HeaderText = Properties.Resources.Logbook_ColumnDetails;

                dataGridViewX1.Columns["LogId"].Visible = false;

                dataGridViewX1.Columns["Timestamp"].ReadOnly = true;
                dataGridViewX1.Columns["Username"].ReadOnly = true;
                dataGridViewX1.Columns["Details"].ReadOnly = true;

                // Restores the previous sort; if there was none, shows the newest entries first,
                // sorted by Timestamp descending.
                if (selectedColumn > -1)
                    dataGridViewX1.Sort(dataGridViewX1.Columns[selectedColumn], sortOder == SortOrder.Ascending ? ListSortDirection.Ascending : ListSortDirection.Descending);
                else
                    dataGridViewX1.Sort(dataGridViewX1.Columns["Timestamp"], ListSortDirection.Descending);

                // Reapplies the saved layout after the sort, so stored widths and order win over
                // the widths set above.
                m_LayoutSaver.SetGridLayout();

                dataGridViewX1.ResumeLayout();

                // Rebinding changes the selection, so button states and the log text box are
                // updated again.
                dataGridViewX1_SelectionChanged(null, null);
            }

            Cursor = Cursors.Default;
        }

        #endregion
        private void buttonXAddLog_Click(object sender, EventArgs e)
        {
            Cursor = Cursors.WaitCursor;

            DataAccessor.AddLogbookItem(m_CurrentItemId, textBoxLogText.Text);

            RefreshData();

            Cursor = Cursors.Default;
        }

        /// <summary>
        /// Add log is usable only with non-empty text and edit permission.
        /// </summary>
        private void textBoxLogText_TextChanged(object sender, EventArgs e)
        {
            buttonXAddLog.Enabled = (textBoxLogText.Text.Length > 0) && DataAccessor.SecurityItemIsAllowedForIdent(CloudAdminCommon.Security.SecurityIdents.LogbookEdit);
        }

        /// <summary>
        /// Asks for confirmation, then removes the LogId of every selected row in one call.
        /// </summary>
        private void buttonItemDeleteSelected_Click(object sender, EventArgs e)
        {
            if (TaskDialog.Show(this, new TaskDialogInfo("JALVOTRO-RemoteDesktop 2020", eTaskDialogIcon.Delete, Properties.Resources.Logs_DeleteTitle, Properties.Resources.Logs_DeleteQuestion, eTaskDialogButton.Yes | eTaskDialogButton.No)) == eTaskDialogResult.Yes)
            {
                Cursor = Cursors.WaitCursor;

                List<Guid> logIds = new List<Guid>();

                foreach (DataGridViewRow row in dataGridViewX1.SelectedRows)
                {
                    DataRow dataRow = ((DataRowView)row.DataBoundItem).Row;
                    logIds.Add(CommonHelper.Helper.Helper.GetGuidFromDataRow(dataRow, "LogId"));
                }

                DataAccessor.LogsRemove(LogTypes.Computer, m_CurrentItemId, logIds);

                RefreshData();

                Cursor = Cursors.Default;
            }
        }

        private void buttonItemDeleteAll_Click(object sender, EventArgs e)
        {
            if (TaskDialog.Show(this, new TaskDialogInfo("JALVOTRO-RemoteDesktop 2020", eTaskDialogIcon.Delete, Properties.Resources.Logs_DeleteTitle, Properties.Resources.Logs_DeleteQuestion, eTaskDialogButton.Yes | eTaskDialogButton.No)) == eTaskDialogResult.Yes)
            {
                Cursor = Cursors.WaitCursor;
                // Passes null instead of an id list, which is different from the per-row path in
                // the delete-selected handler.
                DataAccessor.LogsRemove(LogTypes.Computer, m_CurrentItemId, null);

                RefreshData();
                Cursor = Cursors.Default;
            }
        }

        /// <summary>
        /// Replaces the selected entry: the old entry is removed by its LogId and the text box
        /// content is added as a new entry.
        /// </summary>
        private void buttonXUpdateLog_Click(object sender, EventArgs e)
        {
            Cursor = Cursors.WaitCursor;

            // Assumes one selected row; the button is enabled only when SelectedRows.Count is 1.
            DataRow row = ((DataRowView)dataGridViewX1.SelectedRows[0].DataBoundItem).Row;
            Guid id = CommonHelper.Helper.Helper.GetGuidFromDataRow(row, "LogId");

            DataAccessor.LogsRemove(LogTypes.Computer, m_CurrentItemId, new List<Guid>() { id });
            DataAccessor.AddLogbookItem(m_CurrentItemId, textBoxLogText.Text);

            RefreshData();

            Cursor = Cursors.Default;
        }

        private void buttonItemExport_Click(object sender, EventArgs e)
        {
            // Hands the visible grid to the shared export helper with a CSV file filter.
            DataGridViewXHelper.ExportDataGrid(dataGridViewX1, "(*.csv) | *.csv", true, 1, null);
        }

        /// <summary>
        /// Called when the dock window closes, and is the counterpart of LoadFilterSettings.
        /// </summary>
        public void DockControlClosing()
        {
            m_LayoutSaver.GetAndSaveLayout();

            /* write/save filter settings */
            InternalSettings settings = ConfigDataAccessor.InternalSettings;

            settings.ShowComputerLogFilter = commandFilter.Checked;
            settings.SaveComputerLogFilter = buttonItemSaveFilter.Checked;

            // The list is replaced on every close, so turning off Save Filter also drops a
            // previously stored filter.
            settings.ComputerLogFilterData = new List<String>();

            // Only filters that are in use are stored: a checked date box, or a non-empty text
            // box.
            if (settings.SaveComputerLogFilter)
            {
                if (checkBoxXFrom.Checked)
                    settings.ComputerLogFilterData.Add("#From:" + dateTimePickerFrom.Value.ToString());
                if (checkBoxXTo.Checked)
                    settings.ComputerLogFilterData.Add("#To:" + dateTimePickerTo.Value.ToString());
                if (!String.IsNullOrEmpty(textBoxDetails.Text))
                    settings.ComputerLogFilterData.Add("#Details:" + textBoxDetails.Text);
                if (!String.IsNullOrEmpty(textBoxUser.Text))
                    settings.ComputerLogFilterData.Add("#User:" + textBoxUser.Text);
            }

            ConfigDataAccessor.InternalSettings = settings;
        }

        /// <summary>
        /// The command does not toggle itself, so the handler flips Checked and shows or hides the
        /// filter panel to match.
        /// </summary>
        private void commandFilter_Executed(object sender, EventArgs e)
        {
            commandFilter.Checked = !commandFilter.Checked;
            panelEx2.Visible = commandFilter.Checked;
        }

        private void commandRefresh_Executed(object sender, EventArgs e)
        {
            RefreshData();
        }

        /// <summary>
        /// Each keystroke reloads the logs from the data source and filters them again.
        /// </summary>
        private void textBoxUser_TextChanged(object sender, EventArgs e)
        {
            RefreshData();
        }

        private void textBoxDetails_TextChanged(object sender, EventArgs e)
        {
            RefreshData();
        }

        /// <summary>
        /// Moves the From value to the start of its day, so the whole day is included. For example,
        /// a pick at 14:30 becomes 00:00:01 on the same day.
        /// </summary>
        private void dateTimePickerFrom_ValueChanged(object sender, EventArgs e)
        {
            if (m_DoNotRefresh)
                return;

            // Set before assigning Value so the nested ValueChanged returns at once, avoiding a
            // second RefreshData.
            m_DoNotRefresh = true;

            DateTime time = new DateTime(dateTimePickerFrom.Value.Year, dateTimePickerFrom.Value.Month, dateTimePickerFrom.Value.Day, 0, 0, 1);
            dateTimePickerFrom.Value = time;

            m_DoNotRefresh = false;

            RefreshData();
        }

        /// <summary>
        /// Moves the To value to the end of its day; a pick at 09:15 becomes 23:59:59 on the same
        /// day, guarded against reentry like the From handler.
        /// </summary>
        private void dateTimePickerTo_ValueChanged(object sender, EventArgs e)
        {
            if (m_DoNotRefresh)
                return;

            m_DoNotRefresh = true;

            DateTime time = new DateTime(dateTimePickerTo.Value.Year, dateTimePickerTo.Value.Month, dateTimePickerTo.Value.Day, 23, 59, 59);
            dateTimePickerTo.Value = time;

            m_DoNotRefresh = false;

            RefreshData();
        }

        /// <summary>
        /// Only enables or disables the picker; the new range takes effect at the next RefreshData.
        /// </summary>
        private void checkBoxXFrom_CheckedChanged(object sender, EventArgs e)
        {
            dateTimePickerFrom.Enabled = checkBoxXFrom.Checked;
        }

        private void checkBoxXTo_CheckedChanged(object sender, EventArgs e)
        {
            dateTimePickerTo.Enabled = checkBoxXTo.Checked;
        }
    }
}
