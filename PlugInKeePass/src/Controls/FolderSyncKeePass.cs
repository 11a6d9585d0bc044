/*
 * Edits one item's KeePassSyncProperties in a WinForms panel and can start a sync or show
 * command-line info for that item. The host sets Properties, which clones the input into
 * m_OrgProperties, writes it to the controls through SetProperties and keeps a second clone in
 * m_Properties for edits. GetProperties copies the controls back into m_Properties on every focus
 * loss and on each Properties read. ReadOnly, MultiEdit, BaseItem, CreateItem and SaveOperator are
 * set by the host and decide which controls are enabled and which item the buttons act on. The
 * sync-type permission is applied both when loading and when reading back.
 */
using CloudAdminAPI.Interfaces;
using CloudAdminAPI.UICommon.Helper.UISettings;
using CloudAdminCommon.Access;
using CloudAdminCommon.Helper;
using CloudAdminCommon.Interfaces;
using CloudAdminCommon.Security;
using CloudAdminResources;
using DevComponents.DotNetBar;
using PlugInKeePass.DataObjects;
using System;
using System.Windows.Forms;

namespace PlugInKeePass.Controls
{
    /// <summary>
    /// Settings panel that shows a KeePassSyncProperties in its controls and reads the controls
    /// back into m_Properties. m_OrgProperties keeps the values it was loaded with.
    /// </summary>
    public class FolderSyncKeePass : UserControl, IPropertiesControl, IPropertiesItemCreate, IPropertiesItemAccessSave, INodeRolePropertiesBaseItemAccess, IPropertiesControlMultiEditMode
    {
        /// <summary>
        /// Working copy that GetProperties overwrites from the controls and the Properties getter
        /// returns; the sync button passes it to the sync, whose result can change its LastSync.
        /// </summary>
        private KeePassSyncProperties m_Properties;
        /// <summary>
        /// Clone of the value last passed to the Properties setter; SetProperties may change its
        /// SyncType to 1 before m_Properties is cloned from it.
        /// </summary>
        private KeePassSyncProperties m_OrgProperties;
        /// <summary>
        /// Item whose ItemId both buttons use; stays null until the host sets BaseItem.
        /// </summary>
        private IBaseItem m_BaseItem = null;
        private bool m_ReadOnly = false;
        /// <summary>
        /// Set through MultiEdit; CustomizeControls reads it to disable the two buttons.
        /// </summary>
        private bool m_MultiEdit = false;
        /// <summary>
        /// When true, buttonXSync_Click saves the item before syncing.
        /// </summary>
        private bool m_CreateItem = false;
        /// <summary>
        /// Holds the LastSync value shown in labelLastSync; set on load and after a successful
        /// sync.
        /// </summary>
        private DateTime m_LastSynced = DateTime.MinValue;
        /// <summary>
        /// Used only by buttonXSync_Click for a new item; may be null.
        /// </summary>
        private ICustomPropertiesDialogSave m_SaveOperator;

        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        /// <summary>
        /// This and the other checkBoxX fields are hidden in InitializeComponent and carry Tags
        /// that start with MultiEdit:.
        /// </summary>
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX4;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX2;
        private DevComponents.DotNetBar.LabelX labelXGeneral;
        private System.Windows.Forms.Label labelFile;
        private System.Windows.Forms.CheckBox checkBoxSetMasterPassword;
        private System.Windows.Forms.TextBox textBoxFile;
        private DevComponents.DotNetBar.ButtonX buttonXBrowse;
        private DevComponents.DotNetBar.ButtonX buttonXSync;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX5;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX1;
        private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxExType;
        private System.Windows.Forms.Label labelType;
        private System.Windows.Forms.Label labelLastSync;
        private System.Windows.Forms.OpenFileDialog openFileDialog1;
        private DevComponents.DotNetBar.LabelX labelXOptions;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX3;
        private System.Windows.Forms.Label labelDeleteObjects;
        private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxExDeleteObjects;
        private System.Windows.Forms.CheckBox checkBoxFlat;
        private DevComponents.DotNetBar.ButtonX buttonXCommandLine;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX6;
        private DevComponents.DotNetBar.ButtonX buttonXBrowseKeyFile;
        private System.Windows.Forms.TextBox textBoxKeyFile;
        private System.Windows.Forms.CheckBox checkBoxUseWindowsAccount;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX7;
        private System.Windows.Forms.CheckBox checkBoxKeyFile;
        /// <summary>
        /// Nodes hold credential Guids in Tag; SetProperties refills the tree on every load.
        /// </summary>
        private DevComponents.DotNetBar.Controls.ComboTree comboTreeCredentials;

        public FolderSyncKeePass()
        {
            // Creates the controls, so captions, combo items and focus handlers can only be set
            // after it.
            InitializeComponent();
            LocalizeControls();

            // Every focus loss re-reads all controls, so m_Properties stays current without a save
            // button.
            RegisterFocusLostHandlers(Controls);
        }

        /// <summary>
        /// Walks the control tree depth-first, so controls nested in tableLayoutPanel1 get the
        /// handler too; controls added after construction are not covered.
        /// </summary>
        private void RegisterFocusLostHandlers(Control.ControlCollection controls)
        {
            foreach (Control control in controls)
            {
                // Recursion
                RegisterFocusLostHandlers(control.Controls);

                // Containers get the handler as well; a second call would attach it twice.
                control.LostFocus += new EventHandler(ValueChanged);
            }
        }

        private void ValueChanged(object sender, EventArgs e)
        {
            // Reads every control, not only the one that lost focus.
            GetProperties();
        }

        /// <summary>
        /// Sets captions from two resource sets and rebuilds both combo lists, whose item positions
        /// are the stored values that SetProperties and GetProperties use.
        /// </summary>
        private void LocalizeControls()
        {
            labelXGeneral.Text = PlugInKeePass.Properties.Resources.Properties_General_Caption;
            labelFile.Text = PlugInKeePass.Properties.Resources.Properties_File;
            checkBoxSetMasterPassword.Text = PlugInKeePass.Properties.Resources.Properties_SetMasterPassword;
            checkBoxKeyFile.Text = PlugInKeePass.Properties.Resources.Properties_KeyFile;
            checkBoxUseWindowsAccount.Text = PlugInKeePass.Properties.Resources.Properties_WindowsAcount;
            labelType.Text = PlugInKeePass.Properties.Resources.Properties_SyncType;
            checkBoxFlat.Text = Resources.Sync_SyncFlat;
            buttonXSync.Text = Resources.Sync_SynchNow;
            buttonXCommandLine.Text = Resources.Button_CommandLineSync;
            labelDeleteObjects.Text = Resources.Sync_DeleteOptions;
            // Clearing first keeps a repeated call from adding the items twice.
            comboBoxExDeleteObjects.Items.Clear();
            comboBoxExDeleteObjects.Items.Add(Resources.Sync_DeleteOptionDelete);
            comboBoxExDeleteObjects.Items.Add(Resources.Sync_DeleteOptionShowDeleteIcon);
            comboBoxExDeleteObjects.Items.Add(Resources.Sync_DeleteOptionIgnore);
            comboBoxExType.Items.Clear();
            // Index 0 is Complete and index 1 OnlyObjects; SyncType stores this index.
            comboBoxExType.Items.Add(Resources.Properties_SyncType_Complete);
            comboBoxExType.Items.Add(Resources.Properties_SyncType_OnlyObjects);
        }

        #region IPropertiesControl Members
        public object Properties
        {
            get
            {
                // Reads the controls first so the caller gets unsaved edits, not the last loaded
                // values.
                GetProperties();
                return m_Properties;
            }
            set
            {
                // Cloning keeps edits from reaching the caller's object. Null or any other type
                // falls back to defaults.
                if (value is KeePassSyncProperties) m_OrgProperties = (KeePassSyncProperties)((KeePassSyncProperties)value).Clone();
                else m_OrgProperties = new KeePassSyncProperties();

                // Loads the controls before cloning, so a SyncType forced to 1 in SetProperties
                // reaches m_Properties as well.
                SetProperties(m_OrgProperties);
                m_Properties = (KeePassSyncProperties)m_OrgProperties.Clone();
            }
        }
        #endregion

        /// <summary>
        /// Writes every field of props to the controls, refills the credential tree, updates the
        /// last-sync label and then reapplies the enabled states.
        /// </summary>
        private void SetProperties(KeePassSyncProperties props)
        {
            textBoxFile.Text = props.Filename;
            checkBoxSetMasterPassword.Checked = props.SetMasterPassword;
            checkBoxKeyFile.Checked = props.UseKeyFile;
            textBoxKeyFile.Text = props.KeyFile;
            checkBoxUseWindowsAccount.Checked = props.UseWindowsAccount;
            // Without the permission the type is forced to index 1 (OnlyObjects in
            // LocalizeControls' order). The choice is also disabled in CustomizeControls.
            if (!DataAccessor.SecurityItemIsAllowedForIdent(SecurityIdents.CredSyncChooseType)) props.SyncType = 1;
            // Needs the combo items, so LocalizeControls must run first, as the constructor does.
            // The index must be 0 or 1.
            comboBoxExType.SelectedIndex = props.SyncType;
            // The enum value is used as the combo index, so the item order in LocalizeControls
            // (Delete, ShowDeleteIcon, Ignore) must match the enum order.
            comboBoxExDeleteObjects.SelectedIndex = (int)props.DeleteOption;
            checkBoxFlat.Checked = props.FlatSync;
            // The tree must be filled before SetItem can select the stored credential in it.
            ComboTreeHelper.FillWithCredentials(comboTreeCredentials);
            ComboTreeHelper.SetItem(comboTreeCredentials, props.CredentialsId);
            // The label and m_LastSynced both take props.LastSync, so they match after a load.
            CommonSyncHelper.SetLastSyncLabel(labelLastSync, props.LastSync);
            m_LastSynced = props.LastSync;
            // Runs last, so the master-password checkbox already holds the loaded value when the
            // credential tree's enabled state is computed.
            CustomizeControls();
        }

        /// <summary>
        /// Copies the controls into m_Properties field by field; LastSync is never touched here, so
        /// it keeps what the setter or the last sync left.
        /// </summary>
        private void GetProperties()
        {
            // Created on demand because a focus loss can call this before Properties is ever set.
            if (m_Properties == null) m_Properties = new KeePassSyncProperties();
            m_Properties.Filename = textBoxFile.Text;
            m_Properties.SetMasterPassword = checkBoxSetMasterPassword.Checked;
            m_Properties.UseKeyFile = checkBoxKeyFile.Checked;
            m_Properties.KeyFile = textBoxKeyFile.Text;
            m_Properties.UseWindowsAccount = checkBoxUseWindowsAccount.Checked;
            // Repeats the forced type on the way out, so a value edited elsewhere cannot get past
            // the permission.
            if (!DataAccessor.SecurityItemIsAllowedForIdent(SecurityIdents.CredSyncChooseType)) m_Properties.SyncType = 1;
            else m_Properties.SyncType = comboBoxExType.SelectedIndex;
            // With no item selected, SelectedIndex is -1 and that value is cast to the enum
            // unchanged.
            m_Properties.DeleteOption = (SyncOptions.SyncDeleteOptions)comboBoxExDeleteObjects.SelectedIndex;
            m_Properties.FlatSync = checkBoxFlat.Checked;
            // Taken only from a selected node whose Tag is a Guid; otherwise the current value is kept.
            if (comboTreeCredentials.SelectedNode?.Tag is Guid credentialsId)
                m_Properties.CredentialsId = credentialsId;
        }

        /// <summary>
        /// Sets only enabled and read-only states, from m_ReadOnly, m_MultiEdit, the sync-type
        /// permission and the master-password checkbox; no values change.
        /// </summary>
        private void CustomizeControls()
        {
            labelFile.Enabled = !m_ReadOnly;

            // The file box uses ReadOnly rather than Enabled, so its text can still be selected
            // and copied.
            textBoxFile.ReadOnly = m_ReadOnly;
            buttonXBrowse.Enabled = !m_ReadOnly;
            checkBoxSetMasterPassword.Enabled = !m_ReadOnly;
            checkBoxKeyFile.Enabled = !m_ReadOnly;
            textBoxKeyFile.Enabled = !m_ReadOnly;
            buttonXBrowseKeyFile.Enabled = !m_ReadOnly;
            checkBoxUseWindowsAccount.Enabled = !m_ReadOnly;
            // Needs both edit access and the CredSyncChooseType permission.
            comboBoxExType.Enabled = !m_ReadOnly && DataAccessor.SecurityItemIsAllowedForIdent(SecurityIdents.CredSyncChooseType);

            labelType.Enabled = !m_ReadOnly;

            // The credential only applies to the master password.
            // checkBoxSetMasterPassword_CheckedChanged reruns this on each toggle.
            comboTreeCredentials.Enabled = checkBoxSetMasterPassword.Checked && !m_ReadOnly;

            checkBoxFlat.Enabled = !m_ReadOnly;
            comboBoxExDeleteObjects.Enabled = !m_ReadOnly;
            labelDeleteObjects.Enabled = !m_ReadOnly;
            // Both buttons act on the single m_BaseItem.ItemId, so they are off in multi-edit.
            buttonXCommandLine.Enabled = !m_ReadOnly && !m_MultiEdit;
            buttonXSync.Enabled = !m_ReadOnly && !m_MultiEdit;
        }

        private void checkBoxSetMasterPassword_CheckedChanged(object sender, EventArgs e)
        {
            CustomizeControls();
        }

        /// <summary>
        /// Runs a sync for m_BaseItem with the current control values; the checks run in order:
        /// licence, saving a new item, then the sync itself.
        /// </summary>
        private void buttonXSync_Click(object sender, EventArgs e)
        {
            // Nicht für Freeware-Edition
            if (ConfigDataAccessor.License.ProdLicType == CommonHelper.License.ProductType.Freeware)
            {
                // Freeware licences get an information dialog and no sync.
                TaskDialog.Show(this, new TaskDialogInfo(ProgramName.Fullname, eTaskDialogIcon.Information, Resources.Information, Resources.Sync_Freeware_NotAllowed, eTaskDialogButton.Ok));
                return;
            }

            // A new item is saved first so it has an ItemId the sync can target. The sync stops if
            // there is no save operator or the save fails.
            if (m_CreateItem)
            {
                // With no save operator the condition short-circuits and Save is never called.
                if (m_SaveOperator == null || !m_SaveOperator.Save(false, false))
                {
                    TaskDialog.Show(this, new TaskDialogInfo("JALVOTRO-RemoteDesktop 2020", eTaskDialogIcon.Exclamation, Resources.Sync_SaveFailedTitle, Resources.Sync_SaveFailedDetails, eTaskDialogButton.Ok));
                    return;
                }
            }

            // Reads the controls again so the sync uses the current values.
            GetProperties();
            // Needs BaseItem set. On success the label shows m_Properties.LastSync as it stands
            // after the call.
            if (Helper.KeePassSync.SyncKeePass(this, m_BaseItem.ItemId, m_Properties))
            {
                // No "isModified" because we don't want a regular save an overwrite the lastSync value
                m_LastSynced = m_Properties.LastSync;
                // we set the last sync label if sync was ok
                CommonSyncHelper.SetLastSyncLabel(labelLastSync, m_Properties.LastSync);
            }
        }

        private void buttonXBrowse_Click(object sender, EventArgs e)
        {
            // The same dialog serves both file fields. RestoreDirectory resets the working
            // directory after each pick.
            if (openFileDialog1.ShowDialog() == DialogResult.OK) textBoxFile.Text = openFileDialog1.FileName;
        }

        private void buttonXBrowseKeyFile_Click(object sender, EventArgs e)
        {
            // Only an OK result changes textBoxKeyFile; the new text reaches m_Properties at the
            // next focus loss or Properties read.
            if (openFileDialog1.ShowDialog() == DialogResult.OK) textBoxKeyFile.Text = openFileDialog1.FileName;
        }

        /// <summary>
        /// Write-only, so the host cannot read the state back.
        /// </summary>
        public bool ReadOnly
        {
            // The setter applies the enabled states right away.
            set
            {
                m_ReadOnly = value;
                CustomizeControls();
            }
        }

        #region IRolePropertiesItemAccessBaseItem
        /// <summary>
        /// The setter does not refresh the controls; the item is only read when a button is
        /// clicked.
        /// </summary>
        public IBaseItem BaseItem
        {
            get { return m_BaseItem; }
            set
            {
                m_BaseItem = value;
            }
        }
        #endregion

        #region IPropertiesItemCreate
        /// <summary>
        /// Read only by buttonXSync_Click to decide whether to save before syncing.
        /// </summary>
        public bool CreateItem
        {
            set
            {
                m_CreateItem = value;
            }
        }
        #endregion

        private void buttonXCommandLine_Click(object sender, EventArgs e)
        {
            // Needs BaseItem set. The button is disabled in multi-edit.
            CloudAdminCommon.Dialogs.SyncCommandLineInfo dlg = new CloudAdminCommon.Dialogs.SyncCommandLineInfo("KeePass", m_BaseItem.ItemId);
            // Modal; the dialog gets a fixed "KeePass" name and the current item's id.
            dlg.ShowDialog();
        }

        #region IPropertiesItemCreate Members
        /// <summary>
        /// Null is allowed; buttonXSync_Click then refuses to sync a new item.
        /// </summary>
        public ICustomPropertiesDialogSave SaveOperator
        {
            set { m_SaveOperator = value; }
        }
        #endregion

        #region IPropertiesControlMultiEditMode Members
        public bool MultiEdit
        {
            // Takes effect only at the next CustomizeControls call, for example through ReadOnly
            // or SetProperties.
            set { m_MultiEdit = value; }
        }
        #endregion

        /// <summary>
        /// Disposes designer components only when called through Dispose, not from the finalizer.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code
        /// <summary>
        /// Builds a 6-column table with 13 rows: a General header, then the file, master password
        /// with credential tree, key file, Windows account and type rows, an Options header, delete
        /// options, flat sync, the Sync and Command line buttons and the last-sync label. The
        /// checkBoxX controls sit hidden in column 0. LocalizeControls replaces most captions set
        /// here.
        /// </summary>
        private void InitializeComponent()
        {
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.buttonXBrowseKeyFile = new DevComponents.DotNetBar.ButtonX();
            this.textBoxKeyFile = new System.Windows.Forms.TextBox();
            this.checkBoxUseWindowsAccount = new System.Windows.Forms.CheckBox();
            this.checkBoxX7 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxKeyFile = new System.Windows.Forms.CheckBox();
            this.checkBoxX6 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.buttonXCommandLine = new DevComponents.DotNetBar.ButtonX();
            this.checkBoxFlat = new System.Windows.Forms.CheckBox();
            this.checkBoxX3 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.labelDeleteObjects = new System.Windows.Forms.Label();
            this.comboBoxExDeleteObjects = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.labelXOptions = new DevComponents.DotNetBar.LabelX();
            this.checkBoxX5 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX1 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.comboBoxExType = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.labelType = new System.Windows.Forms.Label();
            this.labelLastSync = new System.Windows.Forms.Label();
            this.buttonXSync = new DevComponents.DotNetBar.ButtonX();
            this.buttonXBrowse = new DevComponents.DotNetBar.ButtonX();
            this.checkBoxX4 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX2 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.labelXGeneral = new DevComponents.DotNetBar.LabelX();
            this.labelFile = new System.Windows.Forms.Label();
            this.comboTreeCredentials = new DevComponents.DotNetBar.Controls.ComboTree();
            this.checkBoxSetMasterPassword = new System.Windows.Forms.CheckBox();
            this.textBoxFile = new System.Windows.Forms.TextBox();
            this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.AutoScroll = true;
            this.tableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.tableLayoutPanel1.ColumnCount = 6;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.tableLayoutPanel1.Controls.Add(this.buttonXBrowseKeyFile, 4, 3);
            this.tableLayoutPanel1.Controls.Add(this.textBoxKeyFile, 2, 3);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxUseWindowsAccount, 1, 4);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX7, 0, 3);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxKeyFile, 1, 3);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX6, 0, 8);
            this.tableLayoutPanel1.Controls.Add(this.buttonXCommandLine, 3, 9);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxFlat, 1, 8);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX3, 0, 7);
            this.tableLayoutPanel1.Controls.Add(this.labelDeleteObjects, 1, 7);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxExDeleteObjects, 2, 7);
            this.tableLayoutPanel1.Controls.Add(this.labelXOptions, 0, 6);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX5, 0, 4);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX1, 0, 5);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxExType, 2, 5);
            this.tableLayoutPanel1.Controls.Add(this.labelType, 1, 5);
            this.tableLayoutPanel1.Controls.Add(this.labelLastSync, 2, 10);
            this.tableLayoutPanel1.Controls.Add(this.buttonXSync, 2, 9);
            this.tableLayoutPanel1.Controls.Add(this.buttonXBrowse, 4, 1);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX4, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX2, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.labelXGeneral, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.labelFile, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.comboTreeCredentials, 2, 2);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxSetMasterPassword, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.textBoxFile, 2, 1);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 13;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(806, 476);
            this.tableLayoutPanel1.TabIndex = 1;
            // 
            // buttonXBrowseKeyFile
            // 
            this.buttonXBrowseKeyFile.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXBrowseKeyFile.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXBrowseKeyFile.Location = new System.Drawing.Point(749, 92);
            this.buttonXBrowseKeyFile.Name = "buttonXBrowseKeyFile";
            this.buttonXBrowseKeyFile.Size = new System.Drawing.Size(24, 21);
            this.buttonXBrowseKeyFile.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXBrowseKeyFile.TabIndex = 43;
            this.buttonXBrowseKeyFile.Text = "...";
            this.buttonXBrowseKeyFile.Click += new System.EventHandler(this.buttonXBrowseKeyFile_Click);
            // 
            // textBoxKeyFile
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.textBoxKeyFile, 2);
            this.textBoxKeyFile.Dock = System.Windows.Forms.DockStyle.Fill;
            this.textBoxKeyFile.Location = new System.Drawing.Point(158, 92);
            this.textBoxKeyFile.Name = "textBoxKeyFile";
            this.textBoxKeyFile.Size = new System.Drawing.Size(585, 20);
            this.textBoxKeyFile.TabIndex = 42;
            // 
            // checkBoxUseWindowsAccount
            // 
            this.checkBoxUseWindowsAccount.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxUseWindowsAccount, 2);
            this.checkBoxUseWindowsAccount.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxUseWindowsAccount.Location = new System.Drawing.Point(28, 119);
            this.checkBoxUseWindowsAccount.Name = "checkBoxUseWindowsAccount";
            this.checkBoxUseWindowsAccount.Size = new System.Drawing.Size(635, 21);
            this.checkBoxUseWindowsAccount.TabIndex = 41;
            this.checkBoxUseWindowsAccount.Text = "Windows User Account";
            this.checkBoxUseWindowsAccount.UseVisualStyleBackColor = true;
            // 
            // checkBoxX7
            // 
            this.checkBoxX7.BackColor = System.Drawing.Color.FromArgb(255, 192, 128);
            this.checkBoxX7.BackgroundStyle.Class = "";
            this.checkBoxX7.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX7.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX7.Location = new System.Drawing.Point(3, 92);
            this.checkBoxX7.Name = "checkBoxX7";
            this.checkBoxX7.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX7.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX7.TabIndex = 40;
            this.checkBoxX7.Tag = "MultiEdit:IcaFontSizing";
            this.checkBoxX7.Visible = false;
            // 
            // checkBoxKeyFile
            // 
            this.checkBoxKeyFile.AutoSize = true;
            this.checkBoxKeyFile.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxKeyFile.Location = new System.Drawing.Point(28, 92);
            this.checkBoxKeyFile.Name = "checkBoxKeyFile";
            this.checkBoxKeyFile.Size = new System.Drawing.Size(124, 21);
            this.checkBoxKeyFile.TabIndex = 39;
            this.checkBoxKeyFile.Text = "Key File";
            this.checkBoxKeyFile.UseVisualStyleBackColor = true;
            // 
            // checkBoxX6
            // 
            this.checkBoxX6.BackColor = System.Drawing.Color.FromArgb(255, 192, 128);
            this.checkBoxX6.BackgroundStyle.Class = "";
            this.checkBoxX6.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX6.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX6.Location = new System.Drawing.Point(3, 235);
            this.checkBoxX6.Name = "checkBoxX6";
            this.checkBoxX6.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX6.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX6.TabIndex = 38;
            this.checkBoxX6.Tag = "MultiEdit:";
            this.checkBoxX6.Visible = false;
            // 
            // buttonXCommandLine
            // 
            this.buttonXCommandLine.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXCommandLine.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.tableLayoutPanel1.SetColumnSpan(this.buttonXCommandLine, 2);
            this.buttonXCommandLine.Dock = System.Windows.Forms.DockStyle.Right;
            this.buttonXCommandLine.Location = new System.Drawing.Point(669, 262);
            this.buttonXCommandLine.Name = "buttonXCommandLine";
            this.buttonXCommandLine.Size = new System.Drawing.Size(104, 21);
            this.buttonXCommandLine.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXCommandLine.TabIndex = 37;
            this.buttonXCommandLine.Text = "Command line";
            this.buttonXCommandLine.Click += new System.EventHandler(this.buttonXCommandLine_Click);
            // 
            // checkBoxFlat
            // 
            this.checkBoxFlat.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxFlat, 4);
            this.checkBoxFlat.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxFlat.Location = new System.Drawing.Point(28, 235);
            this.checkBoxFlat.Name = "checkBoxFlat";
            this.checkBoxFlat.Size = new System.Drawing.Size(745, 21);
            this.checkBoxFlat.TabIndex = 36;
            this.checkBoxFlat.Text = "Sync all objects to this folder (flat sync)";
            this.checkBoxFlat.UseVisualStyleBackColor = true;
            // 
            // checkBoxX3
            // 
            this.checkBoxX3.BackColor = System.Drawing.Color.FromArgb(255, 192, 128);
            this.checkBoxX3.BackgroundStyle.Class = "";
            this.checkBoxX3.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX3.Location = new System.Drawing.Point(3, 208);
            this.checkBoxX3.Name = "checkBoxX3";
            this.checkBoxX3.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX3.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX3.TabIndex = 32;
            this.checkBoxX3.Tag = "MultiEdit:";
            this.checkBoxX3.Visible = false;
            // 
            // labelDeleteObjects
            // 
            this.labelDeleteObjects.AutoSize = true;
            this.labelDeleteObjects.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelDeleteObjects.Location = new System.Drawing.Point(28, 205);
            this.labelDeleteObjects.Name = "labelDeleteObjects";
            this.labelDeleteObjects.Size = new System.Drawing.Size(124, 27);
            this.labelDeleteObjects.TabIndex = 33;
            this.labelDeleteObjects.Text = "Delete objects";
            this.labelDeleteObjects.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // comboBoxExDeleteObjects
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.comboBoxExDeleteObjects, 3);
            this.comboBoxExDeleteObjects.DisplayMember = "Text";
            this.comboBoxExDeleteObjects.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboBoxExDeleteObjects.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.comboBoxExDeleteObjects.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxExDeleteObjects.FormattingEnabled = true;
            this.comboBoxExDeleteObjects.ItemHeight = 14;
            this.comboBoxExDeleteObjects.Location = new System.Drawing.Point(158, 208);
            this.comboBoxExDeleteObjects.Name = "comboBoxExDeleteObjects";
            this.comboBoxExDeleteObjects.Size = new System.Drawing.Size(615, 20);
            this.comboBoxExDeleteObjects.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.comboBoxExDeleteObjects.TabIndex = 34;
            // 
            // labelXOptions
            // 
            this.labelXOptions.BackgroundStyle.Class = "";
            this.labelXOptions.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tableLayoutPanel1.SetColumnSpan(this.labelXOptions, 5);
            this.labelXOptions.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelXOptions.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelXOptions.Location = new System.Drawing.Point(3, 173);
            this.labelXOptions.Name = "labelXOptions";
            this.labelXOptions.Size = new System.Drawing.Size(770, 29);
            this.labelXOptions.TabIndex = 31;
            this.labelXOptions.Text = "Options";
            // 
            // checkBoxX5
            // 
            this.checkBoxX5.BackColor = System.Drawing.Color.FromArgb(255, 192, 128);
            this.checkBoxX5.BackgroundStyle.Class = "";
            this.checkBoxX5.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX5.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX5.Location = new System.Drawing.Point(3, 119);
            this.checkBoxX5.Name = "checkBoxX5";
            this.checkBoxX5.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX5.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX5.TabIndex = 30;
            this.checkBoxX5.Tag = "MultiEdit:KeePassFontSizing";
            this.checkBoxX5.Visible = false;
            // 
            // checkBoxX1
            // 
            this.checkBoxX1.BackColor = System.Drawing.Color.FromArgb(255, 192, 128);
            this.checkBoxX1.BackgroundStyle.Class = "";
            this.checkBoxX1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX1.Location = new System.Drawing.Point(3, 146);
            this.checkBoxX1.Name = "checkBoxX1";
            this.checkBoxX1.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX1.TabIndex = 29;
            this.checkBoxX1.Tag = "MultiEdit:IcaFontSizing";
            this.checkBoxX1.Visible = false;
            // 
            // comboBoxExType
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.comboBoxExType, 3);
            this.comboBoxExType.DisplayMember = "Text";
            this.comboBoxExType.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboBoxExType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.comboBoxExType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxExType.DropDownWidth = 300;
            this.comboBoxExType.FormattingEnabled = true;
            this.comboBoxExType.ItemHeight = 16;
            this.comboBoxExType.Location = new System.Drawing.Point(158, 146);
            this.comboBoxExType.Name = "comboBoxExType";
            this.comboBoxExType.Size = new System.Drawing.Size(615, 22);
            this.comboBoxExType.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.comboBoxExType.TabIndex = 28;
            // 
            // labelType
            // 
            this.labelType.AutoSize = true;
            this.labelType.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelType.Location = new System.Drawing.Point(28, 143);
            this.labelType.Name = "labelType";
            this.labelType.Size = new System.Drawing.Size(124, 27);
            this.labelType.TabIndex = 27;
            this.labelType.Text = "Type";
            this.labelType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelLastSync
            // 
            this.labelLastSync.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.labelLastSync, 3);
            this.labelLastSync.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelLastSync.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelLastSync.Location = new System.Drawing.Point(158, 286);
            this.labelLastSync.Name = "labelLastSync";
            this.labelLastSync.Size = new System.Drawing.Size(615, 27);
            this.labelLastSync.TabIndex = 26;
            this.labelLastSync.Text = "Last sync:";
            this.labelLastSync.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // buttonXSync
            // 
            this.buttonXSync.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXSync.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXSync.Location = new System.Drawing.Point(158, 262);
            this.buttonXSync.Name = "buttonXSync";
            this.buttonXSync.Size = new System.Drawing.Size(120, 21);
            this.buttonXSync.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXSync.TabIndex = 17;
            this.buttonXSync.Text = "Sync";
            this.buttonXSync.Click += new System.EventHandler(this.buttonXSync_Click);
            // 
            // buttonXBrowse
            // 
            this.buttonXBrowse.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXBrowse.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXBrowse.Location = new System.Drawing.Point(749, 38);
            this.buttonXBrowse.Name = "buttonXBrowse";
            this.buttonXBrowse.Size = new System.Drawing.Size(24, 21);
            this.buttonXBrowse.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXBrowse.TabIndex = 15;
            this.buttonXBrowse.Text = "...";
            this.buttonXBrowse.Click += new System.EventHandler(this.buttonXBrowse_Click);
            // 
            // checkBoxX4
            // 
            this.checkBoxX4.BackColor = System.Drawing.Color.FromArgb(255, 192, 128);
            this.checkBoxX4.BackgroundStyle.Class = "";
            this.checkBoxX4.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX4.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX4.Location = new System.Drawing.Point(3, 65);
            this.checkBoxX4.Name = "checkBoxX4";
            this.checkBoxX4.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX4.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX4.TabIndex = 11;
            this.checkBoxX4.Tag = "MultiEdit:IcaFontSizing";
            this.checkBoxX4.Visible = false;
            // 
            // checkBoxX2
            // 
            this.checkBoxX2.BackColor = System.Drawing.Color.FromArgb(255, 192, 128);
            this.checkBoxX2.BackgroundStyle.Class = "";
            this.checkBoxX2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX2.Location = new System.Drawing.Point(3, 38);
            this.checkBoxX2.Name = "checkBoxX2";
            this.checkBoxX2.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX2.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX2.TabIndex = 8;
            this.checkBoxX2.Tag = "MultiEdit:IcaColorDepth";
            this.checkBoxX2.Visible = false;
            // 
            // labelXGeneral
            // 
            this.labelXGeneral.BackgroundStyle.Class = "";
            this.labelXGeneral.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tableLayoutPanel1.SetColumnSpan(this.labelXGeneral, 5);
            this.labelXGeneral.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelXGeneral.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelXGeneral.Location = new System.Drawing.Point(3, 3);
            this.labelXGeneral.Name = "labelXGeneral";
            this.labelXGeneral.Size = new System.Drawing.Size(770, 29);
            this.labelXGeneral.TabIndex = 0;
            this.labelXGeneral.Text = "General";
            // 
            // labelFile
            // 
            this.labelFile.AutoSize = true;
            this.labelFile.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelFile.Location = new System.Drawing.Point(28, 35);
            this.labelFile.Name = "labelFile";
            this.labelFile.Size = new System.Drawing.Size(124, 27);
            this.labelFile.TabIndex = 9;
            this.labelFile.Text = "File";
            this.labelFile.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // comboTreeCredentials
            // 
            this.comboTreeCredentials.BackColor = System.Drawing.SystemColors.Window;
            this.comboTreeCredentials.BackgroundStyle.Class = "TextBoxBorder";
            this.comboTreeCredentials.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.comboTreeCredentials.ButtonDropDown.Visible = true;
            this.tableLayoutPanel1.SetColumnSpan(this.comboTreeCredentials, 3);
            this.comboTreeCredentials.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboTreeCredentials.LicenseKey = "YOUR-DOTNETBAR-LICENSE-KEY";
            this.comboTreeCredentials.Location = new System.Drawing.Point(158, 65);
            this.comboTreeCredentials.Name = "comboTreeCredentials";
            this.comboTreeCredentials.Size = new System.Drawing.Size(615, 21);
            this.comboTreeCredentials.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.comboTreeCredentials.TabIndex = 44;
            // 
            // checkBoxSetMasterPassword
            // 
            this.checkBoxSetMasterPassword.AutoSize = true;
            this.checkBoxSetMasterPassword.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxSetMasterPassword.Location = new System.Drawing.Point(28, 65);
            this.checkBoxSetMasterPassword.Name = "checkBoxSetMasterPassword";
            this.checkBoxSetMasterPassword.Size = new System.Drawing.Size(124, 21);
            this.checkBoxSetMasterPassword.TabIndex = 12;
            this.checkBoxSetMasterPassword.Text = "Master Password";
            this.checkBoxSetMasterPassword.UseVisualStyleBackColor = true;
            this.checkBoxSetMasterPassword.CheckedChanged += new System.EventHandler(this.checkBoxSetMasterPassword_CheckedChanged);
            // 
            // textBoxFile
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.textBoxFile, 2);
            this.textBoxFile.Dock = System.Windows.Forms.DockStyle.Fill;
            this.textBoxFile.Location = new System.Drawing.Point(158, 38);
            this.textBoxFile.Name = "textBoxFile";
            this.textBoxFile.Size = new System.Drawing.Size(585, 20);
            this.textBoxFile.TabIndex = 14;
            // 
            // openFileDialog1
            // 
            this.openFileDialog1.RestoreDirectory = true;
            // 
            // FolderSyncKeePass
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "FolderSyncKeePass";
            this.Size = new System.Drawing.Size(806, 476);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);
        }
        #endregion
    }
}
