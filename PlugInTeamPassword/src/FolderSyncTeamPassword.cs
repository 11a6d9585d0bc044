/*
 * Provides a WinForms panel for editing a TeamPassword folder sync setup: API URL, user name,
 * password, sync type, delete handling and the flat-sync flag. The host assigns Properties, which
 * clones the given object and fills the controls through SetProperties. Reading Properties, or any
 * control losing focus, runs GetProperties, which copies the controls into a separate working
 * object and re-encrypts the password. ReadOnly switches the inputs' editability. CreateItem,
 * SaveOperator and BaseItem feed the Sync button, which may save a new item first, then passes the
 * item id and working object to TeamPasswordSync and shows the new last-sync time.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon;
using CloudAdminCommon.Access;
using CloudAdminCommon.Dialogs;
using CloudAdminCommon.Helper;
using CloudAdminCommon.Interfaces;
using PlugInTeamPassword.DataObjects;
using PlugInTeamPassword.Helper;
using PlugInTeamPassword.Properties;
using DotNetBarTaskDialog = DevComponents.DotNetBar.TaskDialog;
using DotNetBarTaskDialogInfo = DevComponents.DotNetBar.TaskDialogInfo;
using CommonSyncHelper = CloudAdminCommon.Helper.CommonSyncHelper;

namespace PlugInTeamPassword.Controls
{
    /// <summary>
    /// Serves as a properties page through the implemented interfaces; the host sets BaseItem,
    /// CreateItem, SaveOperator, ReadOnly and Properties, and reads Properties back.
    /// </summary>
    public class FolderSyncTeamPassword : UserControl, IPropertiesControl, IPropertiesItemCreate, IPropertiesItemAccessSave, INodeRolePropertiesBaseItemAccess
    {
        /// <summary>
        /// Working copy handed out by the Properties getter; GetProperties creates it from a clone
        /// of m_OrgProperties on first use and keeps the same instance afterwards.
        /// </summary>
        private TeamPasswordSyncProperties m_Properties;
        /// <summary>
        /// Clone of the object the host assigned; it seeds m_Properties and the controls but is
        /// never written back from the controls.
        /// </summary>
        private TeamPasswordSyncProperties m_OrgProperties;
        /// <summary>
        /// Both buttons read ItemId from this reference without a null check.
        /// </summary>
        private IBaseItem m_BaseItem;
        private bool m_ReadOnly;
        /// <summary>
        /// When true, a Sync click saves the item through m_SaveOperator before syncing.
        /// </summary>
        private bool m_CreateItem;
        private ICustomPropertiesDialogSave m_SaveOperator;
        private IContainer components;
        private TableLayoutPanel tableLayoutPanel1;
        /// <summary>
        /// These CheckBoxX fields sit hidden in the narrow first column, each tagged with a
        /// "MultiEdit:" prefix.
        /// </summary>
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX4;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX2;
        private DevComponents.DotNetBar.LabelX labelXGeneral;
        private Label labelAPIUrl;
        private Label labelPassword;
        private TextBox textBoxPassword;
        private DevComponents.DotNetBar.ButtonX buttonXSync;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX5;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX1;
        private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxExType;
        private Label labelType;
        private Label labelLastSync;
        private OpenFileDialog openFileDialog1;
        private DevComponents.DotNetBar.LabelX labelXOptions;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX3;
        private Label labelDeleteObjects;
        private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxExDeleteObjects;
        private CheckBox checkBoxFlat;
        private DevComponents.DotNetBar.ButtonX buttonXCommandLine;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX6;
        private TextBox textBoxUsername;
        private Label labelUsername;
        private DevComponents.DotNetBar.Controls.TextBoxX textBoxApiUrl;
        /// <summary>
        /// Starts at DateTime.MinValue and is updated on load and after each sync, matching the
        /// time passed to the last-sync label.
        /// </summary>
        private DateTime m_LastSynced = DateTime.MinValue;

        /// <summary>
        /// InitializeComponent has to run first, because the two later calls use the controls it
        /// creates.
        /// </summary>
        public FolderSyncTeamPassword()
        {
            InitializeComponent();
            LocalizeControls();
            RegisterFocusLostHandlers(this.Controls);
        }

        private void RegisterFocusLostHandlers(Control.ControlCollection controls)
        {
            // Recursion comes first so children inside containers such as the table layout are
            // hooked as well as the container itself.
            foreach (Control subControl in controls)
            {
                    RegisterFocusLostHandlers(subControl.Controls);
                // Every control, nested ones included, pulls its values into the properties object
                // when it loses focus, so the model follows the screen without per-field handlers.
                subControl.LostFocus += new EventHandler(ValueChanged);
            }
        }

        /// <summary>
        /// Fires on every control's LostFocus, labels and buttons included, so each focus change
        /// also re-encrypts the password text.
        /// </summary>
        private void ValueChanged(object sender, EventArgs e)
        {
            GetProperties();
        }

        /// <summary>
        /// Replaces designer texts with resource strings and rebuilds both combo lists. The item
        /// order is the value mapping. Delete entries are Delete, ShowDeleteIcon and Ignore at
        /// indices 0, 1 and 2, so a DeleteOption with integer value 2 selects Ignore. Type entries
        /// are Complete at 0 and OnlyObjects at 1.
        /// </summary>
        private void LocalizeControls()
        {
            labelXGeneral.Text = Resources.Properties_General_Caption;
            labelAPIUrl.Text = Resources.Properties_ApiUrl;
            labelUsername.Text = Resources.Properties_Username;
            labelPassword.Text = Resources.Properties_Password;
            labelType.Text = Resources.Properties_SyncType;
            checkBoxFlat.Text = CloudAdminResources.Resources.Sync_SyncFlat;
            buttonXSync.Text = CloudAdminResources.Resources.Sync_SynchNow;
            buttonXCommandLine.Text = CloudAdminResources.Resources.Button_CommandLineSync;
            labelDeleteObjects.Text = CloudAdminResources.Resources.Sync_DeleteOptions;
            comboBoxExDeleteObjects.Items.Clear();
            comboBoxExDeleteObjects.Items.Add(CloudAdminResources.Resources.Sync_DeleteOptionDelete);
            comboBoxExDeleteObjects.Items.Add(CloudAdminResources.Resources.Sync_DeleteOptionShowDeleteIcon);
            comboBoxExDeleteObjects.Items.Add(CloudAdminResources.Resources.Sync_DeleteOptionIgnore);
            comboBoxExType.Items.Clear();
            comboBoxExType.Items.Add(CloudAdminResources.Resources.Properties_SyncType_Complete);
            comboBoxExType.Items.Add(CloudAdminResources.Resources.Properties_SyncType_OnlyObjects);
            // Starting at the first type keeps the index valid before any properties are assigned.
            comboBoxExType.SelectedIndex = 0;
        }

        #region IPropertiesControl Members

        /// <summary>
        /// The getter returns the live working object rather than a copy, so later edits in the
        /// panel keep changing what the host holds.
        /// </summary>
        public object Properties
        {
            get
            {
                this.GetProperties();
                return m_Properties;
            }
            set
            {
                if (value is TeamPasswordSyncProperties)
                {
                    // The stored object is cloned so edits in this panel never touch the caller's
                    // instance; any other value, including null, starts from fresh defaults.
                    m_OrgProperties = (TeamPasswordSyncProperties) ((TeamPasswordSyncProperties) value).Clone();
                }
                else
                {
                    m_OrgProperties = new TeamPasswordSyncProperties();
                }
                this.SetProperties(m_OrgProperties);
            }
        }

        /// <summary>
        /// Only the controls are filled here; m_Properties, if it already exists, keeps its
        /// instance and takes these values on its next GetProperties call.
        /// </summary>
        private void SetProperties(TeamPasswordSyncProperties props)
        {
            textBoxApiUrl.Text = props.Url;
            textBoxUsername.Text = props.Username;
            // The indices must match the order of the items added in LocalizeControls: the type
            // combo has two entries, the delete combo has three, and DeleteOption is cast straight
            // to an index.
            comboBoxExType.SelectedIndex = props.SyncType;
            comboBoxExDeleteObjects.SelectedIndex = (int)props.DeleteOption;
            checkBoxFlat.Checked = props.FlatSync;
            try
            {
                // A password that cannot be decrypted is swallowed, leaving the box at its
                // previous text instead of failing the whole panel load.
                textBoxPassword.Text = prileno.vSIT2.vSecureIT2.GetClearTextPassword(props.Password);
            }
            catch (Exception)
            {
            }
            CommonSyncHelper.SetLastSyncLabel(labelLastSync, props.LastSync);
            // The field and the label both take the stored time, so a new item with the default
            // LastSync shows the helper's text for DateTime.MinValue.
            m_LastSynced = props.LastSync;
            // Runs last so the read-only state is applied after the controls are loaded.
            CustomizeControls();
        }

        private void GetProperties()
        {
            // The properties object is created lazily on the first read and then reused, so
            // callers holding the returned reference see later edits.
            if (this.m_Properties == null)
            {
                this.m_Properties = m_OrgProperties != null ? (TeamPasswordSyncProperties)m_OrgProperties.Clone() : new TeamPasswordSyncProperties();
            }
            m_Properties.Url = textBoxApiUrl.Text;
            m_Properties.Username = textBoxUsername.Text;
            // With the current items, SyncType is 0 for a complete sync and 1 for objects only.
            m_Properties.SyncType = comboBoxExType.SelectedIndex;
            // The selected index is cast to the enum, so the delete-option item order must stay
            // aligned with the enum's values.
            m_Properties.DeleteOption = (SyncOptions.SyncDeleteOptions)comboBoxExDeleteObjects.SelectedIndex;
            m_Properties.FlatSync = checkBoxFlat.Checked;
            // The password is re-encrypted from the text box on every read, so the stored value
            // always comes from what the box currently shows.
            m_Properties.Password = prileno.vSIT2.vSecureIT2.SetClearTextPassword(textBoxPassword.Text);
        }
        #endregion
        /// <summary>
        /// Only the editable inputs follow the read-only flag; the sync and command-line buttons
        /// stay active.
        /// </summary>
        private void CustomizeControls()
        {
            labelAPIUrl.Enabled = !m_ReadOnly;
            textBoxApiUrl.ReadOnly = m_ReadOnly;
            comboBoxExType.Enabled = !m_ReadOnly;
            labelType.Enabled = !m_ReadOnly;
            labelUsername.Enabled = !m_ReadOnly;
            textBoxUsername.ReadOnly = m_ReadOnly;
            labelPassword.Enabled = !m_ReadOnly;
            textBoxPassword.ReadOnly = m_ReadOnly;
            checkBoxFlat.Enabled = !m_ReadOnly;
            comboBoxExDeleteObjects.Enabled = !m_ReadOnly;
            labelDeleteObjects.Enabled = !m_ReadOnly;
        }

        private void checkBoxSetMasterPassword_CheckedChanged(object sender, EventArgs e)
        {
            CustomizeControls();
        }

        private void buttonXSync_Click(object sender, EventArgs e)
        {
            // Free editions stop here before any save or network work takes place.
            if (ConfigDataAccessor.License.ProdLicType == CommonHelper.License.ProductType.Freeware)
            {
                DotNetBarTaskDialog.Show(this, new DotNetBarTaskDialogInfo(ProgramName.Fullname, DevComponents.DotNetBar.eTaskDialogIcon.Seal,
                    CloudAdminResources.Resources.Information, CloudAdminResources.Resources.Sync_Freeware_NotAllowed, DevComponents.DotNetBar.eTaskDialogButton.Ok));
                return;
            }
            // A new item has no stored identity yet, so it must be saved before a sync can refer
            // to its item id; a missing save operator counts as a failed save.
            if (m_CreateItem)
            {
                // The || short-circuits, so Save is only called when an operator exists;
                // m_CreateItem stays set after a successful save, so each later click saves again
                // before syncing.
                if (m_SaveOperator == null || m_SaveOperator.Save(false, false) == false)
                {
                    DotNetBarTaskDialog.Show(this, new DotNetBarTaskDialogInfo("JALVOTRO-RemoteDesktop 2018", DevComponents.DotNetBar.eTaskDialogIcon.DataWarning,
                        CloudAdminResources.Resources.Sync_SaveFailedTitle, CloudAdminResources.Resources.Sync_SaveFailedDetails, DevComponents.DotNetBar.eTaskDialogButton.Ok));
                    return;
                }
            }
            // Values are pulled from the controls right before syncing, so edits in a field that
            // has not lost focus are still used.
            this.GetProperties();
            // The same working object the Properties getter returns is passed in, so anything the
            // sync writes into it is also visible to the host.
            TeamPasswordSync.SyncTeamPassword(this, m_BaseItem.ItemId, m_Properties);
            // The sync is expected to write the new last-sync time into the properties object,
            // which is then shown in the label.
            m_LastSynced = m_Properties.LastSync;
            CommonSyncHelper.SetLastSyncLabel(labelLastSync, m_Properties.LastSync);
        }

        private void buttonXBrowse_Click(object sender, EventArgs e)
        {
            if (openFileDialog1.ShowDialog() == DialogResult.OK)
            {
                textBoxApiUrl.Text = openFileDialog1.FileName;
            }
        }

        #region IPropertiesControl, IPropertiesItemCreate Member
        /// <summary>
        /// Setting the flag reapplies it at once, so it works whether it is set before or after the
        /// properties.
        /// </summary>
        public bool ReadOnly
        {
            set
            {
                m_ReadOnly = value;
                CustomizeControls();
            }
        }

        public IBaseItem BaseItem
        {
            get
            {
                return m_BaseItem;
            }
            set
            {
                m_BaseItem = value;
            }
        }

        /// <summary>
        /// Write-only; read only by the Sync button to decide whether to save first.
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
            // The command-line dialog needs an item id, so BaseItem has to be assigned before this
            // button is used.
            SyncCommandLineInfo dlg = new SyncCommandLineInfo("TeamPassword", m_BaseItem.ItemId);
            dlg.ShowDialog();
        }

        /// <summary>
        /// Write-only, and only consulted when CreateItem is true.
        /// </summary>
        public ICustomPropertiesDialogSave SaveOperator
        {
            set
            {
                m_SaveOperator = value;
            }
        }

        /// <summary>
        /// Follows the designer pattern: managed components are released only when disposing is
        /// true, and the base class always runs.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds a six-column, twelve-row table. Column 0 (25 px) holds the hidden checkboxes,
        /// column 1 (150 px) the labels, and column 2 stretches for the inputs, which span three
        /// columns. Section headers get 35 px rows and input rows 27 px. Layout is suspended while
        /// the controls are added and resumed at the end.
        /// </summary>
        private void InitializeComponent()
        {
            this.tableLayoutPanel1 = new TableLayoutPanel();
            this.textBoxApiUrl = new DevComponents.DotNetBar.Controls.TextBoxX();
            this.textBoxUsername = new TextBox();
            this.labelUsername = new Label();
            this.checkBoxX6 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.buttonXCommandLine = new DevComponents.DotNetBar.ButtonX();
            this.checkBoxFlat = new CheckBox();
            this.checkBoxX3 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.labelDeleteObjects = new Label();
            this.comboBoxExDeleteObjects = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.labelXOptions = new DevComponents.DotNetBar.LabelX();
            this.checkBoxX5 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX1 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.comboBoxExType = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.labelType = new Label();
            this.labelLastSync = new Label();
            this.buttonXSync = new DevComponents.DotNetBar.ButtonX();
            this.textBoxPassword = new TextBox();
            this.labelPassword = new Label();
            this.checkBoxX4 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX2 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.labelXGeneral = new DevComponents.DotNetBar.LabelX();
            this.labelAPIUrl = new Label();
            this.openFileDialog1 = new OpenFileDialog();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.AutoScroll = true;
            this.tableLayoutPanel1.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            this.tableLayoutPanel1.ColumnCount = 6;
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 25F));
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 150F));
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 80F));
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 30F));
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
            this.tableLayoutPanel1.Controls.Add(this.textBoxApiUrl, 2, 1);
            this.tableLayoutPanel1.Controls.Add(this.textBoxUsername, 2, 2);
            this.tableLayoutPanel1.Controls.Add(this.labelUsername, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX6, 0, 7);
            this.tableLayoutPanel1.Controls.Add(this.buttonXCommandLine, 3, 8);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxFlat, 1, 7);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX3, 0, 6);
            this.tableLayoutPanel1.Controls.Add(this.labelDeleteObjects, 1, 6);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxExDeleteObjects, 2, 6);
            this.tableLayoutPanel1.Controls.Add(this.labelXOptions, 0, 5);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX5, 0, 3);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX1, 0, 4);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxExType, 2, 4);
            this.tableLayoutPanel1.Controls.Add(this.labelType, 1, 4);
            this.tableLayoutPanel1.Controls.Add(this.labelLastSync, 2, 9);
            this.tableLayoutPanel1.Controls.Add(this.buttonXSync, 2, 8);
            this.tableLayoutPanel1.Controls.Add(this.textBoxPassword, 2, 3);
            this.tableLayoutPanel1.Controls.Add(this.labelPassword, 1, 3);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX4, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX2, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.labelXGeneral, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.labelAPIUrl, 1, 1);
            this.tableLayoutPanel1.Dock = DockStyle.Fill;
            this.tableLayoutPanel1.Location = new Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 12;
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 35F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 35F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanel1.Size = new Size(806, 476);
            this.tableLayoutPanel1.TabIndex = 0;
            // 
            // textBoxApiUrl
            // 
            this.textBoxApiUrl.Border.Class = "TextBoxBorder";
            this.textBoxApiUrl.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tableLayoutPanel1.SetColumnSpan(this.textBoxApiUrl, 3);
            this.textBoxApiUrl.Dock = DockStyle.Fill;
            this.textBoxApiUrl.Location = new Point(178, 38);
            this.textBoxApiUrl.Name = "textBoxApiUrl";
            this.textBoxApiUrl.Size = new Size(625, 20);
            this.textBoxApiUrl.TabIndex = 3;
            this.textBoxApiUrl.WatermarkText = "http://servername/teampasswordmanager/index.php";
            // 
            // textBoxUsername
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.textBoxUsername, 3);
            this.textBoxUsername.Dock = DockStyle.Fill;
            this.textBoxUsername.Location = new Point(178, 65);
            this.textBoxUsername.Name = "textBoxUsername";
            this.textBoxUsername.Size = new Size(625, 20);
            this.textBoxUsername.TabIndex = 6;
            // 
            // labelUsername
            // 
            this.labelUsername.AutoSize = true;
            this.labelUsername.Dock = DockStyle.Fill;
            this.labelUsername.Location = new Point(28, 62);
            this.labelUsername.Name = "labelUsername";
            this.labelUsername.Size = new Size(144, 27);
            this.labelUsername.TabIndex = 5;
            this.labelUsername.Text = "User name";
            this.labelUsername.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // checkBoxX6
            // 
            this.checkBoxX6.BackColor = Color.FromArgb(255, 192, 128);
            this.checkBoxX6.BackgroundStyle.Class = "";
            this.checkBoxX6.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX6.Dock = DockStyle.Fill;
            this.checkBoxX6.Location = new Point(3, 208);
            this.checkBoxX6.Name = "checkBoxX6";
            this.checkBoxX6.Size = new Size(19, 21);
            this.checkBoxX6.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX6.TabIndex = 17;
            this.checkBoxX6.Tag = "MultiEdit:";
            this.checkBoxX6.Visible = false;
            // 
            // buttonXCommandLine
            // 
            this.buttonXCommandLine.AccessibleRole = AccessibleRole.PushButton;
            this.buttonXCommandLine.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.tableLayoutPanel1.SetColumnSpan(this.buttonXCommandLine, 2);
            this.buttonXCommandLine.Dock = DockStyle.Right;
            this.buttonXCommandLine.Location = new Point(699, 235);
            this.buttonXCommandLine.Name = "buttonXCommandLine";
            this.buttonXCommandLine.Size = new Size(104, 21);
            this.buttonXCommandLine.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXCommandLine.TabIndex = 20;
            this.buttonXCommandLine.Text = "Command line";
            this.buttonXCommandLine.Click += new EventHandler(this.buttonXCommandLine_Click);
            // 
            // checkBoxFlat
            // 
            this.checkBoxFlat.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxFlat, 4);
            this.checkBoxFlat.Dock = DockStyle.Fill;
            this.checkBoxFlat.Location = new Point(28, 208);
            this.checkBoxFlat.Name = "checkBoxFlat";
            this.checkBoxFlat.Size = new Size(775, 21);
            this.checkBoxFlat.TabIndex = 18;
            this.checkBoxFlat.Text = "Sync all objects to this folder (flat sync)";
            this.checkBoxFlat.UseVisualStyleBackColor = true;
            // 
            // checkBoxX3
            // 
            this.checkBoxX3.BackColor = Color.FromArgb(255, 192, 128);
            this.checkBoxX3.BackgroundStyle.Class = "";
            this.checkBoxX3.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX3.Dock = DockStyle.Fill;
            this.checkBoxX3.Location = new Point(3, 181);
            this.checkBoxX3.Name = "checkBoxX3";
            this.checkBoxX3.Size = new Size(19, 21);
            this.checkBoxX3.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX3.TabIndex = 14;
            this.checkBoxX3.Tag = "MultiEdit:";
            this.checkBoxX3.Visible = false;
            // 
            // labelDeleteObjects
            // 
            this.labelDeleteObjects.AutoSize = true;
            this.labelDeleteObjects.Dock = DockStyle.Fill;
            this.labelDeleteObjects.Location = new Point(28, 178);
            this.labelDeleteObjects.Name = "labelDeleteObjects";
            this.labelDeleteObjects.Size = new Size(144, 27);
            this.labelDeleteObjects.TabIndex = 15;
            this.labelDeleteObjects.Text = "Delete objects";
            this.labelDeleteObjects.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // comboBoxExDeleteObjects
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.comboBoxExDeleteObjects, 3);
            this.comboBoxExDeleteObjects.DisplayMember = "Text";
            this.comboBoxExDeleteObjects.Dock = DockStyle.Fill;
            this.comboBoxExDeleteObjects.DrawMode = DrawMode.OwnerDrawFixed;
            this.comboBoxExDeleteObjects.DropDownStyle = ComboBoxStyle.DropDownList;
            this.comboBoxExDeleteObjects.FormattingEnabled = true;
            this.comboBoxExDeleteObjects.ItemHeight = 14;
            this.comboBoxExDeleteObjects.Location = new Point(178, 181);
            this.comboBoxExDeleteObjects.Name = "comboBoxExDeleteObjects";
            this.comboBoxExDeleteObjects.Size = new Size(625, 20);
            this.comboBoxExDeleteObjects.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.comboBoxExDeleteObjects.TabIndex = 16;
            // 
            // labelXOptions
            // 
            this.labelXOptions.BackgroundStyle.Class = "";
            this.labelXOptions.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tableLayoutPanel1.SetColumnSpan(this.labelXOptions, 3);
            this.labelXOptions.Dock = DockStyle.Fill;
            this.labelXOptions.Font = new Font("Tahoma", 9.75F, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
            this.labelXOptions.Location = new Point(3, 146);
            this.labelXOptions.Name = "labelXOptions";
            this.labelXOptions.Size = new Size(690, 29);
            this.labelXOptions.TabIndex = 13;
            this.labelXOptions.Text = "Options";
            // 
            // checkBoxX5
            // 
            this.checkBoxX5.BackColor = Color.FromArgb(255, 192, 128);
            this.checkBoxX5.BackgroundStyle.Class = "";
            this.checkBoxX5.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX5.Dock = DockStyle.Fill;
            this.checkBoxX5.Location = new Point(3, 92);
            this.checkBoxX5.Name = "checkBoxX5";
            this.checkBoxX5.Size = new Size(19, 21);
            this.checkBoxX5.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX5.TabIndex = 7;
            this.checkBoxX5.Tag = "MultiEdit:IcaFontSizing";
            this.checkBoxX5.Visible = false;
            // 
            // checkBoxX1
            // 
            this.checkBoxX1.BackColor = Color.FromArgb(255, 192, 128);
            this.checkBoxX1.BackgroundStyle.Class = "";
            this.checkBoxX1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX1.Dock = DockStyle.Fill;
            this.checkBoxX1.Location = new Point(3, 119);
            this.checkBoxX1.Name = "checkBoxX1";
            this.checkBoxX1.Size = new Size(19, 21);
            this.checkBoxX1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX1.TabIndex = 10;
            this.checkBoxX1.Tag = "MultiEdit:IcaFontSizing";
            this.checkBoxX1.Visible = false;
            // 
            // comboBoxExType
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.comboBoxExType, 3);
            this.comboBoxExType.DisplayMember = "Text";
            this.comboBoxExType.Dock = DockStyle.Fill;
            this.comboBoxExType.DrawMode = DrawMode.OwnerDrawFixed;
            this.comboBoxExType.DropDownStyle = ComboBoxStyle.DropDownList;
            this.comboBoxExType.DropDownWidth = 300;
            this.comboBoxExType.FormattingEnabled = true;
            this.comboBoxExType.ItemHeight = 16;
            this.comboBoxExType.Location = new Point(178, 119);
            this.comboBoxExType.Name = "comboBoxExType";
            this.comboBoxExType.Size = new Size(625, 22);
            this.comboBoxExType.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.comboBoxExType.TabIndex = 12;
            // 
            // labelType
            // 
            this.labelType.AutoSize = true;
            this.labelType.Dock = DockStyle.Fill;
            this.labelType.Location = new Point(28, 116);
            this.labelType.Name = "labelType";
            this.labelType.Size = new Size(144, 27);
            this.labelType.TabIndex = 11;
            this.labelType.Text = "Type";
            this.labelType.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // labelLastSync
            // 
            this.labelLastSync.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.labelLastSync, 3);
            this.labelLastSync.Dock = DockStyle.Fill;
            this.labelLastSync.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Italic, GraphicsUnit.Point, (byte)0);
            this.labelLastSync.Location = new Point(178, 259);
            this.labelLastSync.Name = "labelLastSync";
            this.labelLastSync.Size = new Size(625, 27);
            this.labelLastSync.TabIndex = 21;
            this.labelLastSync.Text = "Last sync:";
            this.labelLastSync.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // buttonXSync
            // 
            this.buttonXSync.AccessibleRole = AccessibleRole.PushButton;
            this.buttonXSync.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXSync.Location = new Point(178, 235);
            this.buttonXSync.Name = "buttonXSync";
            this.buttonXSync.Size = new Size(120, 21);
            this.buttonXSync.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXSync.TabIndex = 19;
            this.buttonXSync.Text = "Sync";
            this.buttonXSync.Click += new EventHandler(this.buttonXSync_Click);
            // 
            // textBoxPassword
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.textBoxPassword, 3);
            this.textBoxPassword.Dock = DockStyle.Fill;
            this.textBoxPassword.Location = new Point(178, 92);
            this.textBoxPassword.Name = "textBoxPassword";
            this.textBoxPassword.Size = new Size(625, 20);
            this.textBoxPassword.TabIndex = 9;
            this.textBoxPassword.UseSystemPasswordChar = true;
            // 
            // labelPassword
            // 
            this.labelPassword.AutoSize = true;
            this.labelPassword.Dock = DockStyle.Fill;
            this.labelPassword.Location = new Point(28, 89);
            this.labelPassword.Name = "labelPassword";
            this.labelPassword.Size = new Size(144, 27);
            this.labelPassword.TabIndex = 8;
            this.labelPassword.Text = "Password";
            this.labelPassword.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // checkBoxX4
            // 
            this.checkBoxX4.BackColor = Color.FromArgb(255, 192, 128);
            this.checkBoxX4.BackgroundStyle.Class = "";
            this.checkBoxX4.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX4.Dock = DockStyle.Fill;
            this.checkBoxX4.Location = new Point(3, 65);
            this.checkBoxX4.Name = "checkBoxX4";
            this.checkBoxX4.Size = new Size(19, 21);
            this.checkBoxX4.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX4.TabIndex = 4;
            this.checkBoxX4.Tag = "MultiEdit:IcaFontSizing";
            this.checkBoxX4.Visible = false;
            // 
            // checkBoxX2
            // 
            this.checkBoxX2.BackColor = Color.FromArgb(255, 192, 128);
            this.checkBoxX2.BackgroundStyle.Class = "";
            this.checkBoxX2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX2.Dock = DockStyle.Fill;
            this.checkBoxX2.Location = new Point(3, 38);
            this.checkBoxX2.Name = "checkBoxX2";
            this.checkBoxX2.Size = new Size(19, 21);
            this.checkBoxX2.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX2.TabIndex = 1;
            this.checkBoxX2.Tag = "MultiEdit:IcaColorDepth";
            this.checkBoxX2.Visible = false;
            // 
            // labelXGeneral
            // 
            this.labelXGeneral.BackgroundStyle.Class = "";
            this.labelXGeneral.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tableLayoutPanel1.SetColumnSpan(this.labelXGeneral, 3);
            this.labelXGeneral.Dock = DockStyle.Fill;
            this.labelXGeneral.Font = new Font("Tahoma", 9.75F, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
            this.labelXGeneral.Location = new Point(3, 3);
            this.labelXGeneral.Name = "labelXGeneral";
            this.labelXGeneral.Size = new Size(690, 29);
            this.labelXGeneral.TabIndex = 0;
            this.labelXGeneral.Text = "General";
            // 
            // labelAPIUrl
            // 
            this.labelAPIUrl.AutoSize = true;
            this.labelAPIUrl.Dock = DockStyle.Fill;
            this.labelAPIUrl.Location = new Point(28, 35);
            this.labelAPIUrl.Name = "labelAPIUrl";
            this.labelAPIUrl.Size = new Size(144, 27);
            this.labelAPIUrl.TabIndex = 2;
            this.labelAPIUrl.Text = "API Url:";
            this.labelAPIUrl.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // openFileDialog1
            // 
            this.openFileDialog1.RestoreDirectory = true;
            // 
            // FolderSyncTeamPassword
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "FolderSyncTeamPassword";
            this.Size = new Size(806, 476);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);
        }
    }
}
