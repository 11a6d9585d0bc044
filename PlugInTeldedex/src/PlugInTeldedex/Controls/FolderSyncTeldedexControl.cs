/*
 * Hosts a properties panel for folder sync settings. It copies a TeldedexSyncProperties object
 * into checkboxes and a delete-option combo box, and reads the controls back whenever any control
 * loses focus or Properties is read. It also runs a sync on demand. The host sets ReadOnly,
 * BaseItem, CreateItem and SaveOperator. The sync button uses BaseItem and, for a new item,
 * SaveOperator to store it first. The sync path stops on a free license, gathers the current
 * control values, calls TeldedexSync for folders and the rotating password as selected, and
 * refreshes the last-sync label.
 */
using System;
using System.Windows.Forms;
using PlugInTeldedex.DataObjects;
using PlugInTeldedex.Helper;
using PlugInTeldedex.Properties;
using CloudAdminCommon.Helper;
using CloudAdminCommon.Access;
using CloudAdminCommon.Interfaces;
using CloudAdminAPI.Interfaces;
using CloudAdminAPI.Access;
using DevComponents.DotNetBar;

namespace PlugInTeldedex.Controls
{
    public partial class FolderSyncTeldedexControl : UserControl, IPropertiesControl, IPropertiesItemCreate, IPropertiesItemAccessSave, INodeRolePropertiesBaseItemAccess
    {
        /// <summary>
        /// Working copy handed out by the Properties getter; GetProperties overwrites its option
        /// fields from the controls, while LastSync survives from the loaded values or from the
        /// sync button.
        /// </summary>
        private TeldedexSyncProperties m_Properties;
        /// <summary>
        /// Unmodified clone of the values last assigned through Properties; the controls are filled
        /// from it, and nothing in this class writes to it afterwards.
        /// </summary>
        private TeldedexSyncProperties m_OrgProperties;
        private IBaseItem m_BaseItem;
        /// <summary>
        /// Drives CustomizeControls: true disables every option checkbox, the combo box and its
        /// label.
        /// </summary>
        private bool m_ReadOnly = false;
        /// <summary>
        /// When true, the sync button must save the item through m_SaveOperator before it may sync
        /// against m_BaseItem.ItemId.
        /// </summary>
        private bool m_CreateItem;
        private ICustomPropertiesDialogSave m_SaveOperator;
        /// <summary>
        /// Mirrors the LastSync value last shown on labelLastSync; it stays MinValue until
        /// SetProperties or a successful sync sets it.
        /// </summary>
        private DateTime m_LastSynced = DateTime.MinValue;
        private DateTime m_LastPwd = DateTime.MinValue;

        public FolderSyncTeldedexControl()
        {
            InitializeComponent();
            LocalizeControls();

            //Register the ValueChanged handler for the LostFocus event of all controls
            RegisterFocusLostHandlers(this.Controls);
        }

        /// <summary>
        /// Walks depth first, subscribing each child before its parent, so every control in the
        /// tree, including the table layout panel itself, pushes its values into m_Properties when
        /// it loses focus.
        /// </summary>
        private void RegisterFocusLostHandlers(Control.ControlCollection controls)
        {
            foreach (Control item in controls)
            {
                //Recursive registration
                RegisterFocusLostHandlers(item.Controls);

                item.LostFocus += new EventHandler(ValueChanged);
            }
        }

        private void ValueChanged(object sender, EventArgs e)
        {
            GetProperties();
        }

        private void LocalizeControls()
        {
            checkBoxSyncPublic.Text = Resources.Properties_SyncPublic;
            checkBoxSyncPrivate.Text = Resources.Properties_SyncPrivate;
            checkBoxRotatingPwd.Text = Resources.Properties_RotatingPwd;
            checkBoxFlat.Text = CloudAdminResources.Resources.Sync_SyncFlat;

            buttonXSync.Text = CloudAdminResources.Resources.Sync_SynchNow;
            labelDeleteObjects.Text = CloudAdminResources.Resources.Sync_DeleteOptions;
            // The selected index is cast straight to SyncDeleteOptions in GetProperties and back
            // from it in SetProperties, so the order of these Add calls decides which option is
            // saved; Clear keeps the list at exactly three entries.
            comboBoxExDeleteObjects.Items.Clear();
            comboBoxExDeleteObjects.Items.Add(CloudAdminResources.Resources.Sync_DeleteOptionDelete);
            comboBoxExDeleteObjects.Items.Add(CloudAdminResources.Resources.Sync_DeleteOptionShowDeleteIcon);
            comboBoxExDeleteObjects.Items.Add(CloudAdminResources.Resources.Sync_DeleteOptionIgnore);
        }

        public Object Properties
        {
            get
            {
                // Pulls the latest control state first, since a value edited without a later focus
                // loss would otherwise be missing; the same instance is returned on every call.
                GetProperties();

                return (m_Properties);
            }
            set
            {
                // The incoming object is cloned so edits in the panel never touch the caller's
                // instance; anything that is not TeldedexSyncProperties, including null, falls back
                // to defaults.
                if (value is TeldedexSyncProperties)
                    m_OrgProperties = (TeldedexSyncProperties)((TeldedexSyncProperties)value).Clone();
                else
                    m_OrgProperties = new TeldedexSyncProperties();

                // A second clone, so the working copy and the original never share an instance.
                m_Properties = (TeldedexSyncProperties)m_OrgProperties.Clone();
                SetProperties(m_OrgProperties);
            }
        }

        private void SetProperties(TeldedexSyncProperties props)
        {
            comboBoxExDeleteObjects.SelectedIndex = (int)props.DeleteOption;
            checkBoxFlat.Checked = props.FlatSync;
            checkBoxSyncPublic.Checked = props.SyncPublicObjects;
            checkBoxSyncPrivate.Checked = props.SyncPrivateObjects;
            checkBoxRotatingPwd.Checked = props.SyncRotatingPwd;

            CommonSyncHelper.SetLastSyncLabel(labelLastSync, props.LastSync);
            m_LastSynced = props.LastSync;

            // The designer creates every option control disabled; this call is what enables them
            // when the panel is not read-only.
            CustomizeControls();
        }

        private void GetProperties()
        {
            // m_Properties is a copy of the loaded values (defaults before any) and is reused, so the
            // object returned by Properties keeps LastSync and reflects the controls at each read.
            if (m_Properties == null)
                m_Properties = new TeldedexSyncProperties();

            m_Properties.DeleteOption = (SyncOptions.SyncDeleteOptions)comboBoxExDeleteObjects.SelectedIndex;
            m_Properties.FlatSync = checkBoxFlat.Checked;
            m_Properties.SyncPublicObjects = checkBoxSyncPublic.Checked;
            m_Properties.SyncPrivateObjects = checkBoxSyncPrivate.Checked;
            m_Properties.SyncRotatingPwd = checkBoxRotatingPwd.Checked;

        }

        private void CustomizeControls()
        {
            checkBoxFlat.Enabled = !m_ReadOnly;
            checkBoxSyncPublic.Enabled = !m_ReadOnly;
            checkBoxSyncPrivate.Enabled = !m_ReadOnly;
            checkBoxRotatingPwd.Enabled = !m_ReadOnly;

            comboBoxExDeleteObjects.Enabled = !m_ReadOnly;
            labelDeleteObjects.Enabled = !m_ReadOnly;
        }

        private void checkBoxSetMasterPassword_CheckedChanged(object sender, EventArgs e)
        {
            CustomizeControls();
        }

        private void buttonXSync_Click(object sender, EventArgs e)
        {
            bool success = false;
            string pwd = string.Empty;

            //Check if it is not the freeware version
            if (ConfigDataAccessor.License.ProdLicType == CommonHelper.License.ProductType.Free)
            {
                TaskDialog.Show(this, new TaskDialogInfo(ProgramName.Fullname, eTaskDialogIcon.Information, CloudAdminResources.Resources.Information, CloudAdminResources.Resources.Sync_Freeware_NotAllowed, eTaskDialogButton.Ok));
                return;
            }

            //Check whether the item has been created already. If not, store it first
            if (m_CreateItem)
            {
                // A null save operator counts as a failed save; either way the method returns, so
                // syncing never proceeds for an item that was not stored.
                if (m_SaveOperator == null || m_SaveOperator.Save(false, false) == false)
                {
                    TaskDialog.Show(this, new TaskDialogInfo("JALVOTRO-RemoteDesktop 2020", eTaskDialogIcon.Exclamation, CloudAdminResources.Resources.Sync_SaveFailedTitle, CloudAdminResources.Resources.Sync_SaveFailedDetails, eTaskDialogButton.Ok));

                    return;
                }
            }

            // Reads the controls again so the sync uses exactly the values on screen, including a
            // change that has not yet raised LostFocus.
            GetProperties();

            Cursor.Current = Cursors.WaitCursor;
            Cursor = Cursors.WaitCursor;

            TeldedexSync teldedex = new TeldedexSync(this);

            // With neither folder option selected the folder sync is skipped and treated as
            // successful, so a rotating-password-only run can still proceed.
            if (m_Properties.SyncPublicObjects || m_Properties.SyncPrivateObjects)
                success = teldedex.SyncTeldedex(m_BaseItem.ItemId, m_Properties);
            else
                success = true;

            // Example: with public and rotating both checked and SyncTeldedex returning false,
            // this block is skipped, pwd stays empty and the label below is left unchanged. Only
            // this branch writes the change-log entry and stamps LastSync with UTC time.
            if (success && m_Properties.SyncRotatingPwd)
            {
                pwd = teldedex.GetRotatingPwd();
                teldedex.SaveRotatingPwdinCreds(pwd);

                //Notify user              
                if (!m_Properties.SyncPublicObjects && !m_Properties.SyncPrivateObjects)
                    MessagesAccessor.Messages.AddMessage(this, MessageTypes.Information, Resources.Sync_Finished, Resources.Sync_Successful);

                DataAccessor.AddChangeLogItem(m_BaseItem.ItemId, m_BaseItem.Text, "SyncSuccessful", null);
                m_Properties.LastSync = DateTime.UtcNow;
            }

            Cursor = Cursors.Default;
            Cursor.Current = Cursors.Default;

            // A non-empty pwd implies success is already true, so the label refreshes exactly when
            // success is true; on the folder-only path it shows whatever LastSync holds after
            // SyncTeldedex returns.
            if (success == true || !string.IsNullOrEmpty(pwd))
            {
                m_LastSynced = m_Properties.LastSync;

                CommonSyncHelper.SetLastSyncLabel(labelLastSync, m_Properties.LastSync);
            }
        }

        #region IPropertiesItemAccessSave Members

        /// <summary>
        /// Write-only; setting it immediately enables or disables the option controls.
        /// </summary>
        public bool ReadOnly
        {
            set
            {
                m_ReadOnly = value;
                CustomizeControls();
            }
        }

        #endregion

        #region IPropertiesItemCreate Members

        public IBaseItem BaseItem
        {
            get { return m_BaseItem; }
            set { m_BaseItem = value; }
        }

        /// <summary>
        /// Write-only flag read by the sync button; see m_CreateItem.
        /// </summary>
        public bool CreateItem
        {
            set { m_CreateItem = value; }
        }


        /// <summary>
        /// Consulted only by the sync button, and only when CreateItem is set.
        /// </summary>
        public ICustomPropertiesDialogSave SaveOperator
        {
            set { m_SaveOperator = value; }
        }
        #endregion
    }
}
