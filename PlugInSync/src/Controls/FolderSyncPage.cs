/*
 * Base of the sync property pages: lays out labelled fields in a two-column table and handles the
 * sync-now button. A subclass adds its own rows through AddRow, then calls AddSyncRows, and
 * supplies Properties, Sync and LastSync. A click on the button first checks the licence. It then
 * saves a folder that is still being created, through the save operator, and calls Sync. On
 * success it refreshes the last-sync label from LastSync.
 */
using System;
using System.Windows.Forms;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon;
using CloudAdminCommon.Access;
using CloudAdminCommon.Helper;
using CloudAdminCommon.Interfaces;
using DevComponents.DotNetBar;

namespace PlugInSync.Controls
{
    /// <summary>
    /// What the CSV and Active Directory sync pages share: a two-column table of labelled fields,
    /// the delete option, the last-sync label and the "synchronize now" button, which refuses the
    /// freeware licence and saves a new folder before it syncs.
    /// </summary>
    public abstract class FolderSyncPage : UserControl, IPropertiesControl, IPropertiesItemCreate, IPropertiesItemAccessSave, INodeRolePropertiesBaseItemAccess
    {
        /// <summary>
        /// The first column is a fixed 180 pixels for labels and the second takes the rest of the
        /// width. Controls fill the cells in the order they are added.
        /// </summary>
        protected readonly TableLayoutPanel m_Table = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2, AutoScroll = true };
        protected readonly ComboBox m_DeleteOption = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly Label m_LastSync = new Label { AutoSize = true };
        private readonly Button m_SyncButton = new Button { AutoSize = true };
        private bool m_CreateItem;
        private ICustomPropertiesDialogSave m_SaveOperator;

        protected FolderSyncPage(string caption)
        {
            m_Table.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 180F));
            m_Table.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            Controls.Add(m_Table);
            // The caption row comes first, in bold, spanning both columns.
            AddRow(null, new Label { Text = caption, AutoSize = true, Font = new System.Drawing.Font(Font, System.Drawing.FontStyle.Bold) });
            m_DeleteOption.Items.AddRange(new object[] { CloudAdminResources.Resources.Sync_DeleteOptionDelete, CloudAdminResources.Resources.Sync_DeleteOptionShowDeleteIcon, CloudAdminResources.Resources.Sync_DeleteOptionIgnore });
            m_SyncButton.Text = CloudAdminResources.Resources.Sync_SynchNow;
            m_SyncButton.Click += SyncButton_Click;
        }

        public IBaseItem BaseItem { get; set; }

        public bool CreateItem
        {
            set { m_CreateItem = value; }
        }

        public ICustomPropertiesDialogSave SaveOperator
        {
            set { m_SaveOperator = value; }
        }

        /// <summary>
        /// In read-only mode every control in the table is disabled, the generated labels included.
        /// The last-sync label is the exception and stays enabled either way.
        /// </summary>
        public bool ReadOnly
        {
            set
            {
                foreach (Control control in m_Table.Controls)
                    control.Enabled = !value || control == m_LastSync;
            }
        }

        public abstract object Properties { get; set; }

        /// <summary>Runs the sync of BaseItem with the page's values; true when it succeeded.</summary>
        protected abstract bool Sync();

        protected abstract DateTime LastSync { get; }

        /// <summary>
        /// A labelled row puts the label in the first column and the control in the second; with a
        /// null label the control spans both columns. Labels, check boxes and buttons keep their
        /// own size, and other controls fill their cell.
        /// </summary>
        protected T AddRow<T>(string label, T control) where T : Control
        {
            if (label != null)
                m_Table.Controls.Add(new Label { Text = label, AutoSize = true, Anchor = AnchorStyles.Left });
            m_Table.Controls.Add(control);
            m_Table.SetColumnSpan(control, label == null ? 2 : 1);
            control.Dock = control is Label || control is CheckBox || control is Button ? DockStyle.None : DockStyle.Fill;
            return control;
        }

        /// <summary>Adds the delete option, the sync button and the last-sync label below the page's own fields.</summary>
        protected void AddSyncRows()
        {
            AddRow(CloudAdminResources.Resources.Sync_DeleteOptions, m_DeleteOption);
            AddRow(null, m_SyncButton);
            AddRow(null, m_LastSync);
        }

        protected void ShowLastSync(DateTime lastSync)
        {
            CommonSyncHelper.SetLastSyncLabel(m_LastSync, lastSync);
        }

        private void SyncButton_Click(object sender, EventArgs e)
        {
            // With a freeware licence the click only shows a notice and never syncs.
            if (ConfigDataAccessor.License.ProdLicType == CommonHelper.License.ProductType.Freeware)
            {
                TaskDialog.Show(this, new TaskDialogInfo(ProgramName.Fullname, eTaskDialogIcon.Information, CloudAdminResources.Resources.Information, CloudAdminResources.Resources.Sync_Freeware_NotAllowed, eTaskDialogButton.Ok));
                return;
            }
            // A folder still being created has to be saved first. With no save operator, or a save
            // that fails, nothing is synced.
            if (m_CreateItem && (m_SaveOperator == null || !m_SaveOperator.Save(false, false)))
            {
                TaskDialog.Show(this, new TaskDialogInfo(ProgramName.Fullname, eTaskDialogIcon.Exclamation, CloudAdminResources.Resources.Sync_SaveFailedTitle, CloudAdminResources.Resources.Sync_SaveFailedDetails, eTaskDialogButton.Ok));
                return;
            }
            // When Sync returns false the last-sync label keeps its old text.
            if (Sync())
                ShowLastSync(LastSync);
        }
    }
}
