/*
 * Edits the connection and sync settings of a password-safe sync item inside a properties dialog,
 * and lets the user run that sync on demand. The host loads a settings object through the
 * Properties setter, which keeps clones of it and fills the designer controls. After that, each
 * control's LostFocus copies the control values back into the working copy, and the Properties
 * getter does the same. The host also sets ReadOnly, CreateItem, BaseItem and SaveOperator, which
 * decide which controls can be edited and whether a new item is saved before a sync.
 */
using System;
using System.Windows.Forms;
using CloudAdminCommon.Access;
using CloudAdminCommon.Dialogs;
using CloudAdminCommon.Helper;
using CloudAdminCommon.Interfaces;
using DevComponents.DotNetBar;
using PlugInPasswordSafe.DataObjects;
using PlugInPasswordSafe.Helper;
using CloudAdminAPI.Interfaces;
using CloudAdminResources;

namespace PlugInPasswordSafe.Controls
{
    public partial class FolderSyncPasswordSafe : UserControl, IPropertiesControl, IPropertiesItemCreate, IPropertiesItemAccessSave, INodeRolePropertiesBaseItemAccess
    {
        /// <summary>
        /// Working copy that GetProperties writes into and the Properties getter returns;
        /// m_OrgProperties keeps the values as they were loaded.
        /// </summary>
        private PasswordSafeSyncProperties m_Properties = null;
        private PasswordSafeSyncProperties m_OrgProperties = null;

        /// <summary>
        /// Its ItemId is passed to both the sync and the command-line dialog, so it must be set
        /// before either button is clicked.
        /// </summary>
        private IBaseItem m_BaseItem = null;
        private bool m_ReadOnly = false;
        /// <summary>
        /// When true, a sync first needs m_SaveOperator to save the new item successfully.
        /// </summary>
        private bool m_CreateItem = false;
        private ICustomPropertiesDialogSave m_SaveOperator = null;

        private DateTime m_LastSynced = DateTime.MinValue;

        public FolderSyncPasswordSafe()
        {
            // InitializeComponent must run first, because localizing and handler registration act
            // on the controls it creates.
            this.InitializeComponent();
            this.LocalizeControls();
            RegisterFocusLostHandlers(this.Controls);
        }

        /// <summary>
        /// Recurses depth-first, so controls nested inside tableLayoutPanel1 also get the handler;
        /// controls added after construction get no handler.
        /// </summary>
        private void RegisterFocusLostHandlers(System.Windows.Forms.Control.ControlCollection controls)
        {
            foreach (Control control in controls)
            {
                RegisterFocusLostHandlers(control.Controls);
                control.LostFocus += new System.EventHandler(this.ValueChanged);
            }
        }

        /// <summary>
        /// Any loss of focus refreshes m_Properties, so the working copy follows edits without
        /// waiting for the Properties getter.
        /// </summary>
        private void ValueChanged(object sender, EventArgs e)
        {
            this.GetProperties();
        }

        /// <summary>
        /// Order matters in both combo boxes, because GetProperties stores the selected index, cast
        /// to SyncDeleteOptions or kept as SyncType. For example, choosing the second type entry
        /// stores SyncType 1, and reordering these Add calls changes the stored values.
        /// </summary>
        private void LocalizeControls()
        {
            labelXGeneral.Text = global::PlugInPasswordSafe.Properties.Resources.Properties_General_Caption;
            labelHostIp.Text = global::PlugInPasswordSafe.Properties.Resources.Properties_HostAndPort;
            labelCredentials.Text = global::PlugInPasswordSafe.Properties.Resources.Properties_Username;
            labelDatabase.Text = global::PlugInPasswordSafe.Properties.Resources.Properties_Database;
            labelType.Text = global::PlugInPasswordSafe.Properties.Resources.Properties_SyncType;

            this.checkBoxFlat.Text = Resources.Sync_SyncFlat;
            this.buttonXSync.Text = Resources.Sync_SynchNow;
            this.buttonXCommandLine.Text = Resources.Button_CommandLineSync;

            labelDeleteObjects.Text = Resources.Sync_DeleteOptions;
            comboBoxExDeleteObjects.Items.Clear();
            comboBoxExDeleteObjects.Items.Add(Resources.Sync_DeleteOptionDelete);
            comboBoxExDeleteObjects.Items.Add(Resources.Sync_DeleteOptionShowDeleteIcon);
            comboBoxExDeleteObjects.Items.Add(Resources.Sync_DeleteOptionIgnore);

            comboBoxExType.Items.Clear();
            comboBoxExType.Items.Add(Resources.Properties_SyncType_Complete);
            comboBoxExType.Items.Add(Resources.Properties_SyncType_OnlyObjects);
            comboBoxExType.SelectedIndex = 0;
        }

        #region IPropertiesControl Member

        public object Properties
        {
            get
            {
                this.GetProperties();
                return m_Properties;
            }
            set
            {
                // A value of any other type, including null, gives default settings instead of
                // throwing.
                if (value is PasswordSafeSyncProperties)
                {
                    m_OrgProperties = (PasswordSafeSyncProperties)((PasswordSafeSyncProperties)value).Clone();
                }
                else
                {
                    m_OrgProperties = new PasswordSafeSyncProperties();
                }
                // A separate clone is edited, while m_OrgProperties keeps the loaded values.
                m_Properties = (PasswordSafeSyncProperties)m_OrgProperties.Clone();
                this.SetProperties(m_OrgProperties);
            }
        }

        /// <summary>
        /// Pushes each stored value into its control; indices are used directly, so SyncType 1
        /// selects the second type entry.
        /// </summary>
        private void SetProperties(PasswordSafeSyncProperties props)
        {
            textBoxHostIp.Text = props.HostIp;
            textBoxDatabase.Text = props.Database;
            comboBoxExType.SelectedIndex = props.SyncType;
            comboBoxExDeleteObjects.SelectedIndex = (int) props.DeleteOption;
            checkBoxFlat.Checked = props.FlatSync;

            // The credentials tree is refilled on every load before the stored CredentialsId is
            // selected, since selecting needs the nodes to exist.
            ComboTreeHelper.FillWithCredentials(comboTreeCredentials);
            ComboTreeHelper.SetItem(comboTreeCredentials, props.CredentialsId);

            CommonSyncHelper.SetLastSyncLabel(labelLastSync, props.LastSync);
            m_LastSynced = props.LastSync;

            this.CustomizeControls();
        }

        /// <summary>
        /// Creates the working copy if Properties was never set, then overwrites the fields it
        /// handles from the controls; LastSync is left as it was.
        /// </summary>
        private void GetProperties()
        {
            if (m_Properties == null)
            {
                m_Properties = new PasswordSafeSyncProperties();
            }
            m_Properties.HostIp = textBoxHostIp.Text;
            // Credential nodes carry their Guid in Tag, so this cast reads the id of the selected
            // node.
            m_Properties.CredentialsId = (Guid) comboTreeCredentials.SelectedNode.Tag;
            m_Properties.Database = textBoxDatabase.Text;
            m_Properties.SyncType = comboBoxExType.SelectedIndex;
            m_Properties.DeleteOption = (SyncOptions.SyncDeleteOptions) comboBoxExDeleteObjects.SelectedIndex;
            m_Properties.FlatSync = checkBoxFlat.Checked;
        }

        /// <summary>
        /// Text boxes become read-only, which keeps their text selectable, while the combo boxes,
        /// the tree and the check box are disabled.
        /// </summary>
        private void CustomizeControls()
        {
            labelHostIp.Enabled = !m_ReadOnly;
            textBoxHostIp.ReadOnly = m_ReadOnly;
            comboBoxExType.Enabled = !m_ReadOnly;
            labelType.Enabled = !m_ReadOnly;

            labelCredentials.Enabled = !m_ReadOnly;
            labelDatabase.Enabled = !m_ReadOnly;
            textBoxDatabase.ReadOnly = m_ReadOnly;
            comboTreeCredentials.Enabled = !m_ReadOnly;

            checkBoxFlat.Enabled = !m_ReadOnly;
            comboBoxExDeleteObjects.Enabled = !m_ReadOnly;
            labelDeleteObjects.Enabled = !m_ReadOnly;
        }

        #endregion

        private void checkBoxSetMasterPassword_CheckedChanged(object sender, EventArgs e)
        {
            this.CustomizeControls();
        }

        private async void buttonXSync_Click(object sender, EventArgs e)
        {
            // A free license ends the handler before any save or sync happens.
            if (ConfigDataAccessor.License.ProdLicType == CommonHelper.License.ProductType.FREE)
            {
                TaskDialog.Show(this, new TaskDialogInfo(ProgramName.Fullname, eTaskDialogIcon.Information,
                    CloudAdminResources.Resources.Information, Resources.Sync_Freeware_NotAllowed, eTaskDialogButton.Ok));
                return;
            }

            // For a new item, a missing save operator counts as a failed save; Save(false, false)
            // must succeed before the sync uses the item's ItemId.
            if (m_CreateItem && (m_SaveOperator == null || !m_SaveOperator.Save(false, false)))
            {
                TaskDialog.Show(this, new TaskDialogInfo("JALVOTRO-RemoteDesktop 2020", eTaskDialogIcon.Exclamation,
                    Resources.Sync_SaveFailedTitle, Resources.Sync_SaveFailedDetails, eTaskDialogButton.Ok));
                return;
            }

            // Reads the current control values so the sync uses edits that have not been saved
            // yet.
            this.GetProperties();
            // Cursor.Current gives immediate feedback, and this.Cursor keeps the wait cursor over
            // the control during the await.
            Cursor.Current = Cursors.WaitCursor;
            this.Cursor = Cursors.WaitCursor;
            var res = await PasswordSafeSync.SyncPasswordSafe(this, m_BaseItem.ItemId, m_Properties);
            this.Cursor = Cursors.Default;
            Cursor.Current = Cursors.Default;
            // The label and m_LastSynced are updated only on success, from the LastSync value in
            // m_Properties after the sync returns.
            if (res == true)
            {
                m_LastSynced = m_Properties.LastSync;
                CommonSyncHelper.SetLastSyncLabel(this.labelLastSync, m_Properties.LastSync);
            }
        }

        private void buttonXBrowse_Click(object sender, EventArgs e)
        {
            if (openFileDialog1.ShowDialog() == DialogResult.OK)
            {
                textBoxHostIp.Text = openFileDialog1.FileName;
            }
        }

        #region IPropertiesItemAccessSave Member

        /// <summary>
        /// Write-only; the new state is applied to the controls at once.
        /// </summary>
        public bool ReadOnly
        {
            set
            {
                m_ReadOnly = value;
                this.CustomizeControls();
            }
        }

        public IBaseItem BaseItem
        {
            get { return m_BaseItem; }
            set { m_BaseItem = value; }
        }

        public bool CreateItem
        {
            set
            {
                m_CreateItem = value;
            }
        }

        private void buttonXCommandLine_Click(object sender, EventArgs e)
        {
            // Opens the dialog modally with the type name "PasswordSafe" and the item's ID.
            var dlg = new SyncCommandLineInfo("PasswordSafe", m_BaseItem.ItemId);
            dlg.ShowDialog();
        }

        public ICustomPropertiesDialogSave SaveOperator
        {
            set { m_SaveOperator = value; }
        }

        #endregion
    }
}
