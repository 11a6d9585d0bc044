/*
 * A WinForms property page edits a PleasantSyncProperties object. The Properties setter clones the
 * incoming object into m_OrgProperties, and SetProperties copies its fields into the controls.
 * GetProperties copies the controls back into m_Properties, a working clone created on first use.
 * GetProperties runs from the Properties getter, from every control's LostFocus, and before the
 * sync and folder-browse actions, so m_Properties follows the screen. The folder selection has no
 * editor of its own and lives in m_SyncFolderIds, which only SetProperties and the browse dialog
 * replace. The CredSyncChooseType right is checked in SetProperties, GetProperties and
 * CustomizeControls, and without it the sync type is pinned to 1.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CloudAdminCommon.Dialogs;
using CloudAdminCommon.Helper;
using CloudAdminCommon.Interfaces;
using CloudAdminCommon.Security;
using CommonHelper.Helper;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;
using PlugInPleasant.Dialogs;
using PlugInPleasant.Helper;
using Resources = PlugInPleasant.Properties.Resources;

namespace PlugInPleasant.Controls
{
    using CloudAdminResources = CloudAdminResources.Resources;

    /// <summary>
    /// Property page for one folder's sync with the password server. The host passes values in
    /// through Properties, reads them back through the same property, and can start a sync or show
    /// the matching command line.
    /// </summary>
    public class FolderSyncPleasant : UserControl, IPropertiesControl, IPropertiesItemCreate, IPropertiesItemAccessSave, INodeRolePropertiesBaseItemAccess
    {
        /// <summary>
        /// Working object handed to the host. It is null until GetProperties first clones it from
        /// m_OrgProperties, and it is reset to null whenever Properties is set.
        /// </summary>
        private DataObjects.PleasantSyncProperties m_Properties;
        private IContainer components;
        private TableLayoutPanel tableLayoutPanel1;
        /// <summary>
        /// Like the other checkBoxX fields, this box starts hidden and carries a MultiEdit: tag
        /// assigned in InitializeComponent.
        /// </summary>
        private CheckBoxX checkBoxX4;
        private CheckBoxX checkBoxX2;
        private LabelX labelXGeneral;
        private Label labelAPIUrl;
        /// <summary>
        /// Clone of the value last passed to Properties. It is the base that m_Properties is cloned
        /// from.
        /// </summary>
        private DataObjects.PleasantSyncProperties m_OrgProperties;
        private IBaseItem m_BaseItem;
        private ButtonX buttonXSync;
        private CheckBoxX checkBoxX1;
        private ComboBoxEx comboBoxExType;
        private Label labelType;
        private Label labelLastSync;
        /// <summary>
        /// Starts at DateTime.MinValue. It is set from LastSync in SetProperties and again after
        /// each sync.
        /// </summary>
        private DateTime m_LastSynced = DateTime.MinValue;
        /// <summary>
        /// Changed only through the ReadOnly setter and read by CustomizeControls.
        /// </summary>
        private bool m_ReadOnly;
        private OpenFileDialog openFileDialog1;
        private LabelX labelXOptions;
        private CheckBoxX checkBoxX3;
        private Label labelDeleteObjects;
        private ComboBoxEx comboBoxExDeleteObjects;
        private CheckBox checkBoxFlat;
        private ButtonX buttonXCommandLine;
        private CheckBoxX checkBoxX6;
        /// <summary>
        /// Set by the host through CreateItem. When true, the sync button saves through
        /// m_SaveOperator before syncing.
        /// </summary>
        private bool m_CreateItem;
        private ICustomPropertiesDialogSave m_SaveOperator;
        private Label labelCredentials;
        private TextBoxX textBoxApiUrl;
        private ComboTree comboTreeCredentials;
        private CheckBoxX checkBoxX5;
        /// <summary>
        /// Folder selection keyed by Guid, with a CheckState per folder. It is the same dictionary
        /// instance as the one on the properties object that last supplied it.
        /// </summary>
        private SerializableDictionary<Guid, CheckState> m_SyncFolderIds;
        private Label labelSyncFolders;
        private TextBox textBoxSyncFolders;
        private ButtonX buttonXBrwoseSyncFolders;

        public FolderSyncPleasant()
        {
            // The controls must exist before they are localized and before focus handlers are
            // attached to them.
            InitializeComponent();

            // Replaces designer captions with resource strings and fills both combo lists.
            // SetProperties relies on these lists for its index mapping.
            LocalizeControls();

            // The top-level Controls holds only tableLayoutPanel1, so the recursion is what
            // reaches the editors inside it.
            RegisterFocusLostHandlers(Controls);
        }

        /// <summary>
        /// Walks the control tree depth first, so children get their handler before their parent
        /// does.
        /// </summary>
        private void RegisterFocusLostHandlers(Control.ControlCollection controls)
        {
            foreach (Control control in controls)
            {
                RegisterFocusLostHandlers(control.Controls);
                // Every control, including nested ones, pulls the edited values into m_Properties
                // when it loses focus. This keeps m_Properties current without a separate save
                // step.
                control.LostFocus += ValueChanged;
            }
        }

        /// <summary>
        /// Shared LostFocus handler. The sender is ignored because the whole page is read again
        /// each time.
        /// </summary>
        private void ValueChanged(object sender, EventArgs e)
        {
            GetProperties();
        }

        private void LocalizeControls()
        {
            labelXGeneral.Text = Resources.Properties_General_Caption;
            labelAPIUrl.Text = Resources.Properties_ApiUrl;
            labelCredentials.Text = Resources.Properties_Credentials;
            labelType.Text = Resources.Properties_SyncType;
            checkBoxFlat.Text = CloudAdminResources.Sync_SyncFlat;
            buttonXSync.Text = CloudAdminResources.Sync_SynchNow;
            buttonXCommandLine.Text = CloudAdminResources.Button_CommandLineSync;
            labelDeleteObjects.Text = CloudAdminResources.Sync_DeleteOptions;

            // Clears the lists first so repeated calls do not add duplicate entries, which would
            // shift the index mapping.
            comboBoxExDeleteObjects.Items.Clear();
            comboBoxExDeleteObjects.Items.Add(CloudAdminResources.Sync_DeleteOptionDelete);
            comboBoxExDeleteObjects.Items.Add(CloudAdminResources.Sync_DeleteOptionShowDeleteIcon);
            comboBoxExDeleteObjects.Items.Add(CloudAdminResources.Sync_DeleteOptionIgnore);

            comboBoxExType.Items.Clear();
            comboBoxExType.Items.Add(CloudAdminResources.Properties_SyncType_Complete);
            comboBoxExType.Items.Add(CloudAdminResources.Properties_SyncType_OnlyObjects);
            // Default choice, shown until SetProperties selects the stored type.
            comboBoxExType.SelectedIndex = 0;
        }

        #region IPropertieControl

        /// <summary>
        /// The getter returns the working object itself, not a copy, so later edits on the page
        /// keep changing the object the host already holds.
        /// </summary>
        public object Properties
        {
            get
            {
                GetProperties();

                return m_Properties;
            }
            set
            {
                // Clones the incoming object so edits made here never change the caller's
                // instance. Anything that is not PleasantSyncProperties, including null, starts
                // from defaults.
                if (value is DataObjects.PleasantSyncProperties)
                    m_OrgProperties = (DataObjects.PleasantSyncProperties) ((DataObjects.PleasantSyncProperties) value).Clone();
                else
                    m_OrgProperties = new DataObjects.PleasantSyncProperties();

                // Drops the previous working copy so the next GetProperties clones the new
                // original instead of editing the old one.
                m_Properties = null;
                SetProperties(m_OrgProperties);
            }
        }

        /// <summary>
        /// Writes into props as well as into the controls: the sync type override changes
        /// m_OrgProperties itself.
        /// </summary>
        private void SetProperties(DataObjects.PleasantSyncProperties props)
        {
            textBoxApiUrl.Text = props.Url;

            // Without the choose-type right, the sync type is forced to 1, the second entry in
            // comboBoxExType (objects only). GetProperties applies the same rule, so the saved
            // value stays 1 even if the combo was changed.
            if (DataAccessor.SecurityItemIsAllowedForIdent(SecurityIdents.CredSyncChooseType) == false)
                props.SyncType = 1; //only sync objects (no foldres are able to sync)

            // SyncType is used as an index into the two items added in LocalizeControls. Only 0
            // and 1 are valid.
            comboBoxExType.SelectedIndex = props.SyncType;
            // The enum value is used directly as the list index, so the item order in
            // LocalizeControls (Delete, ShowDeleteIcon, Ignore) must match the order of
            // SyncDeleteOptions.
            comboBoxExDeleteObjects.SelectedIndex = (int) props.DeleteOption;
            checkBoxFlat.Checked = props.FlatSync;

            // The tree is filled before the selection is made, so SetItem can find the node
            // matching CredentialsId.
            ComboTreeHelper.FillWithCredentials(comboTreeCredentials);
            ComboTreeHelper.SetItem(comboTreeCredentials, props.CredentialsId);
            CommonSyncHelper.SetLastSyncLabel(labelLastSync, props.LastSync);
            m_LastSynced = props.LastSync;

            // A null selection and an empty selection both show the "no folders" text.
            if (props.SyncFolderIds == null || props.SyncFolderIds.Count == 0)
                textBoxSyncFolders.Text = Resources.Properties_NoFoldersSelected;
            else
                textBoxSyncFolders.Text = string.Format(Resources.Properties_FoldersSelectedCount, props.SyncFolderIds.Count);
            // Keeps the same dictionary reference, not a copy. GetProperties hands this dictionary
            // back to m_Properties.
            m_SyncFolderIds = props.SyncFolderIds;

            // Applies the read-only and permission state after the values are in place.
            CustomizeControls();
        }

        /// <summary>
        /// Creates m_Properties if needed, then overwrites each field that has an editor. Fields
        /// without one, such as LastSync, keep whatever m_Properties already held.
        /// </summary>
        private void GetProperties()
        {
            if (m_Properties == null)
                m_Properties = m_OrgProperties != null
                    ? (DataObjects.PleasantSyncProperties) m_OrgProperties.Clone()
                    : new DataObjects.PleasantSyncProperties();

            m_Properties.Url = textBoxApiUrl.Text;

            if (DataAccessor.SecurityItemIsAllowedForIdent(SecurityIdents.CredSyncChooseType) == false)
                m_Properties.SyncType = 1; //only sync objects (no foldres are able to sync)
            else
                m_Properties.SyncType = comboBoxExType.SelectedIndex;

            // Example: SelectedIndex 2 (the Ignore entry) casts to the third member of
            // SyncDeleteOptions.
            m_Properties.DeleteOption = (SyncOptions.SyncDeleteOptions) comboBoxExDeleteObjects.SelectedIndex;
            m_Properties.FlatSync = checkBoxFlat.Checked;
            // Expects a selected credentials node whose Tag holds a Guid. FillWithCredentials and
            // SetItem in SetProperties are relied on to provide it.
            m_Properties.CredentialsId = (Guid) comboTreeCredentials.SelectedNode.Tag;
            // Passes on the shared dictionary, so a selection made in the browse dialog survives
            // later reads.
            m_Properties.SyncFolderIds = m_SyncFolderIds;
        }

        /// <summary>
        /// Runs after every property load and every ReadOnly change. It only toggles Enabled or
        /// ReadOnly and never changes values.
        /// </summary>
        private void CustomizeControls()
        {
            labelAPIUrl.Enabled = !m_ReadOnly;
            textBoxApiUrl.ReadOnly = m_ReadOnly;

            // Enabled only when the page is editable and the user may choose the sync type.
            comboBoxExType.Enabled = !m_ReadOnly && DataAccessor.SecurityItemIsAllowedForIdent(SecurityIdents.CredSyncChooseType);
            // The label follows only m_ReadOnly, so it stays enabled while the combo is disabled
            // for lack of the right.
            labelType.Enabled = !m_ReadOnly;

            labelCredentials.Enabled = !m_ReadOnly;
            comboTreeCredentials.Enabled = !m_ReadOnly;

            checkBoxFlat.Enabled = !m_ReadOnly;

            comboBoxExDeleteObjects.Enabled = !m_ReadOnly;
            labelDeleteObjects.Enabled = !m_ReadOnly;
        }

        #endregion

        private void checkBoxSetMasterPassword_CheckedChanged(object sender, EventArgs e)
        {
            CustomizeControls();
        }

        /// <summary>
        /// Steps run in order: license check, save for a new item, read the controls, run the sync,
        /// then refresh the last-sync display.
        /// </summary>
        private void buttonXSync_Click(object sender, EventArgs e)
        {
            // Freeware is rejected before anything is saved or synced.
            if (ConfigDataAccessor.License.ProdLicType == CommonHelper.License.ProductType.Freeware)
            {
                // Informational dialog; nothing is saved and no sync starts.
                TaskDialog.Show(this, new TaskDialogInfo(ProgramName.Fullname, eTaskDialogIcon.Information, CloudAdminResources.Information, CloudAdminResources.Sync_Freeware_NotAllowed, eTaskDialogButton.Ok));
                return;
            }

            // A new item has no m_BaseItem yet, so it must be saved before ItemId can be read
            // below. A missing save operator or a failed save stops the sync.
            if (m_CreateItem) //save first to get the baseItem and remove the binding to SaveOperator
            {
                if (m_SaveOperator == null || m_SaveOperator.Save(false, false) == false)
                {
                    TaskDialog.Show(
                        this,
                        new TaskDialogInfo("JALVOTRO-RemoteDesktop 2020",
                                           eTaskDialogIcon.Exclamation, CloudAdminResources.Sync_SaveFailedTitle, CloudAdminResources.Sync_SaveFailedDetails,
                                           eTaskDialogButton.Ok));
                    return;
                }
            }

            // Reads the current control values so the sync uses what is on screen, not the last
            // focus-lost snapshot.
            GetProperties();

            // The PleasantSync instance is disposed as soon as SyncPleasant returns.
            using (var sync = new PleasantSync())
            {
                // Passes the working object itself rather than a copy, so the sync can write
                // LastSync back into it.
                sync.SyncPleasant(this, m_BaseItem.ItemId, m_Properties);
            }

            // The sync is expected to update LastSync on m_Properties. The label and the field are
            // refreshed from it afterwards.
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

        /// <summary>
        /// Write-only. Re-applies the enabled state immediately.
        /// </summary>
        public bool ReadOnly
        {
            set
            {
                // The field is stored before CustomizeControls reads it.
                m_ReadOnly = value;
                CustomizeControls();
            }
        }

        /// <summary>
        /// Host-supplied item. Both the sync and the command-line actions read its ItemId.
        /// </summary>
        public IBaseItem BaseItem
        {
            get { return m_BaseItem; }
            set { m_BaseItem = value; }
        }

        /// <summary>
        /// Write-only flag for an item not yet saved.
        /// </summary>
        public bool CreateItem
        {
            set { m_CreateItem = value; }
        }

        /// <summary>
        /// Opens a modal dialog built from this item's ItemId. Nothing is read back from it.
        /// </summary>
        private void buttonXCommandLine_Click(object sender, EventArgs e)
        {
            var dialog = new SyncCommandLineInfo("Pleasant", m_BaseItem.ItemId);
            dialog.ShowDialog();
        }

        private void buttonXBrwoseSyncFolders_Click(object sender, EventArgs e)
        {
            // The dialog is created before the controls are read, but it receives no data until
            // Properties is assigned below.
            var browseDialog = new BrowsePleasantSyncFolders();
            // Reads the controls first so the browse dialog starts from the current values, not
            // stale ones.
            GetProperties();
            // The dialog receives the working object itself, not a clone.
            browseDialog.Properties = m_Properties;
            if (browseDialog.ShowDialog() == DialogResult.OK)
            {
                // On OK, the dialog's object replaces m_Properties, and its folder set becomes the
                // one written back by later GetProperties calls. Cancel leaves everything
                // unchanged.
                m_Properties = browseDialog.Properties;
                m_SyncFolderIds = browseDialog.Properties.SyncFolderIds;
                if (m_Properties.SyncFolderIds.Count == 0)
                    textBoxSyncFolders.Text = Resources.Properties_NoFoldersSelected;
                else
                    textBoxSyncFolders.Text = string.Format(Resources.Properties_FoldersSelectedCount, m_Properties.SyncFolderIds.Count);
            }
        }

        #region IPropertiesItemAccessSave Member

        /// <summary>
        /// Used only by the sync button, and only when CreateItem is set.
        /// </summary>
        public ICustomPropertiesDialogSave SaveOperator
        {
            set { m_SaveOperator = value; }
        }

        #endregion

        /// <summary>
        /// Disposes designer-owned components, then the base control.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Designer components are released only on an explicit Dispose, not during
            // finalization.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout: a six-column, twelve-row table fills the page. Column 0 holds the
        /// hidden multi-edit boxes, column 1 the labels, and columns 2 to 4 the editors and
        /// buttons. Only the browse, sync and command-line buttons get Click handlers here.
        /// LocalizeControls later replaces most captions set here.
        /// </summary>
        private void InitializeComponent()
        {
            tableLayoutPanel1 = new TableLayoutPanel();
            buttonXBrwoseSyncFolders = new ButtonX();
            textBoxSyncFolders = new TextBox();
            labelSyncFolders = new Label();
            checkBoxX5 = new CheckBoxX();
            comboTreeCredentials = new ComboTree();
            textBoxApiUrl = new TextBoxX();
            labelCredentials = new Label();
            checkBoxX6 = new CheckBoxX();
            buttonXCommandLine = new ButtonX();
            checkBoxFlat = new CheckBox();
            checkBoxX3 = new CheckBoxX();
            labelDeleteObjects = new Label();
            comboBoxExDeleteObjects = new ComboBoxEx();
            labelXOptions = new LabelX();
            checkBoxX1 = new CheckBoxX();
            comboBoxExType = new ComboBoxEx();
            labelType = new Label();
            labelLastSync = new Label();
            buttonXSync = new ButtonX();
            checkBoxX4 = new CheckBoxX();
            checkBoxX2 = new CheckBoxX();
            labelXGeneral = new LabelX();
            labelAPIUrl = new Label();
            openFileDialog1 = new OpenFileDialog();
            tableLayoutPanel1.SuspendLayout();
            SuspendLayout();
            //
            // tableLayoutPanel1
            //
            tableLayoutPanel1.AutoScroll = true;
            tableLayoutPanel1.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            tableLayoutPanel1.ColumnCount = 6;
            tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 25F));
            tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 150F));
            tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 80F));
            tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 30F));
            tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 30F));
            tableLayoutPanel1.Controls.Add(buttonXBrwoseSyncFolders, 3, 3);
            tableLayoutPanel1.Controls.Add(textBoxSyncFolders, 2, 3);
            tableLayoutPanel1.Controls.Add(labelSyncFolders, 1, 3);
            tableLayoutPanel1.Controls.Add(checkBoxX5, 0, 3);
            tableLayoutPanel1.Controls.Add(comboTreeCredentials, 2, 2);
            tableLayoutPanel1.Controls.Add(textBoxApiUrl, 2, 1);
            tableLayoutPanel1.Controls.Add(labelCredentials, 1, 2);
            tableLayoutPanel1.Controls.Add(checkBoxX6, 0, 7);
            tableLayoutPanel1.Controls.Add(buttonXCommandLine, 3, 8);
            tableLayoutPanel1.Controls.Add(checkBoxFlat, 1, 7);
            tableLayoutPanel1.Controls.Add(checkBoxX3, 0, 6);
            tableLayoutPanel1.Controls.Add(labelDeleteObjects, 1, 6);
            tableLayoutPanel1.Controls.Add(comboBoxExDeleteObjects, 2, 6);
            tableLayoutPanel1.Controls.Add(labelXOptions, 0, 5);
            tableLayoutPanel1.Controls.Add(checkBoxX1, 0, 4);
            tableLayoutPanel1.Controls.Add(comboBoxExType, 2, 4);
            tableLayoutPanel1.Controls.Add(labelType, 1, 4);
            tableLayoutPanel1.Controls.Add(labelLastSync, 2, 9);
            tableLayoutPanel1.Controls.Add(buttonXSync, 2, 8);
            tableLayoutPanel1.Controls.Add(checkBoxX4, 0, 2);
            tableLayoutPanel1.Controls.Add(checkBoxX2, 0, 1);
            tableLayoutPanel1.Controls.Add(labelXGeneral, 0, 0);
            tableLayoutPanel1.Controls.Add(labelAPIUrl, 1, 1);
            tableLayoutPanel1.Dock = DockStyle.Fill;
            tableLayoutPanel1.Location = new Point(0, 0);
            tableLayoutPanel1.Name = "tableLayoutPanel1";
            tableLayoutPanel1.RowCount = 12;
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 35F));
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 27F));
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 27F));
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 27F));
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 27F));
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 35F));
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 27F));
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 27F));
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 27F));
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 27F));
            tableLayoutPanel1.RowStyles.Add(new RowStyle());
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            tableLayoutPanel1.Size = new Size(806, 476);
            tableLayoutPanel1.TabIndex = 0;
            //
            // buttonXBrwoseSyncFolders
            //
            buttonXBrwoseSyncFolders.AccessibleRole = AccessibleRole.PushButton;
            buttonXBrwoseSyncFolders.ColorTable = eButtonColor.OrangeWithBackground;
            tableLayoutPanel1.SetColumnSpan(buttonXBrwoseSyncFolders, 2);
            buttonXBrwoseSyncFolders.Dock = DockStyle.Right;
            buttonXBrwoseSyncFolders.Location = new Point(669, 92);
            buttonXBrwoseSyncFolders.Name = "buttonXBrwoseSyncFolders";
            buttonXBrwoseSyncFolders.Size = new Size(104, 21);
            buttonXBrwoseSyncFolders.Style = eDotNetBarStyle.StyleManagerControlled;
            buttonXBrwoseSyncFolders.TabIndex = 10;
            buttonXBrwoseSyncFolders.Text = "Browse";
            buttonXBrwoseSyncFolders.Click += buttonXBrwoseSyncFolders_Click;
            //
            // textBoxSyncFolders
            //
            textBoxSyncFolders.Dock = DockStyle.Fill;
            textBoxSyncFolders.Location = new Point(178, 92);
            textBoxSyncFolders.Name = "textBoxSyncFolders";
            textBoxSyncFolders.ReadOnly = true;
            textBoxSyncFolders.Size = new Size(485, 20);
            textBoxSyncFolders.TabIndex = 9;
            //
            // labelSyncFolders
            //
            labelSyncFolders.AutoSize = true;
            labelSyncFolders.Dock = DockStyle.Fill;
            labelSyncFolders.Location = new Point(28, 89);
            labelSyncFolders.Name = "labelSyncFolders";
            labelSyncFolders.Size = new Size(144, 27);
            labelSyncFolders.TabIndex = 8;
            labelSyncFolders.Text = "Sync Folders";
            labelSyncFolders.TextAlign = ContentAlignment.MiddleLeft;
            //
            // checkBoxX5
            //
            checkBoxX5.BackColor = Color.FromArgb(255, 192, 128);
            checkBoxX5.BackgroundStyle.Class = "";
            checkBoxX5.BackgroundStyle.CornerType = eCornerType.Square;
            checkBoxX5.Dock = DockStyle.Fill;
            checkBoxX5.Location = new Point(3, 92);
            checkBoxX5.Name = "checkBoxX5";
            checkBoxX5.Size = new Size(19, 21);
            checkBoxX5.Style = eDotNetBarStyle.StyleManagerControlled;
            checkBoxX5.TabIndex = 7;
            checkBoxX5.Tag = "MultiEdit:PleasantCreds";
            checkBoxX5.Visible = false;
            //
            // comboTreeCredentials
            //
            comboTreeCredentials.BackColor = SystemColors.Window;
            comboTreeCredentials.BackgroundStyle.Class = "TextBoxBorder";
            comboTreeCredentials.BackgroundStyle.CornerType = eCornerType.Square;
            comboTreeCredentials.ButtonDropDown.Visible = true;
            tableLayoutPanel1.SetColumnSpan(comboTreeCredentials, 3);
            comboTreeCredentials.Dock = DockStyle.Fill;
            comboTreeCredentials.LicenseKey = "YOUR-DOTNETBAR-LICENSE-KEY";
            comboTreeCredentials.Location = new Point(178, 65);
            comboTreeCredentials.Name = "comboTreeCredentials";
            comboTreeCredentials.Size = new Size(595, 21);
            comboTreeCredentials.Style = eDotNetBarStyle.StyleManagerControlled;
            comboTreeCredentials.TabIndex = 6;
            //
            // textBoxApiUrl
            //
            textBoxApiUrl.Border.Class = "TextBoxBorder";
            textBoxApiUrl.Border.CornerType = eCornerType.Square;
            tableLayoutPanel1.SetColumnSpan(textBoxApiUrl, 3);
            textBoxApiUrl.Dock = DockStyle.Fill;
            textBoxApiUrl.Location = new Point(178, 38);
            textBoxApiUrl.Name = "textBoxApiUrl";
            textBoxApiUrl.Size = new Size(595, 20);
            textBoxApiUrl.TabIndex = 3;
            textBoxApiUrl.WatermarkText = "https://[server]:[port]/";
            //
            // labelCredentials
            //
            labelCredentials.AutoSize = true;
            labelCredentials.Dock = DockStyle.Fill;
            labelCredentials.Location = new Point(28, 62);
            labelCredentials.Name = "labelCredentials";
            labelCredentials.Size = new Size(144, 27);
            labelCredentials.TabIndex = 5;
            labelCredentials.Text = "Credentials";
            labelCredentials.TextAlign = ContentAlignment.MiddleLeft;
            //
            // checkBoxX6
            //
            checkBoxX6.BackColor = Color.FromArgb(255, 192, 128);
            checkBoxX6.BackgroundStyle.Class = "";
            checkBoxX6.BackgroundStyle.CornerType = eCornerType.Square;
            checkBoxX6.Dock = DockStyle.Fill;
            checkBoxX6.Location = new Point(3, 208);
            checkBoxX6.Name = "checkBoxX6";
            checkBoxX6.Size = new Size(19, 21);
            checkBoxX6.Style = eDotNetBarStyle.StyleManagerControlled;
            checkBoxX6.TabIndex = 18;
            checkBoxX6.Tag = "MultiEdit:PleasantSyncFlat";
            checkBoxX6.Visible = false;
            //
            // buttonXCommandLine
            //
            buttonXCommandLine.AccessibleRole = AccessibleRole.PushButton;
            buttonXCommandLine.ColorTable = eButtonColor.OrangeWithBackground;
            tableLayoutPanel1.SetColumnSpan(buttonXCommandLine, 2);
            buttonXCommandLine.Dock = DockStyle.Right;
            buttonXCommandLine.Location = new Point(669, 235);
            buttonXCommandLine.Name = "buttonXCommandLine";
            buttonXCommandLine.Size = new Size(104, 21);
            buttonXCommandLine.Style = eDotNetBarStyle.StyleManagerControlled;
            buttonXCommandLine.TabIndex = 21;
            buttonXCommandLine.Text = "Command line";
            buttonXCommandLine.Click += buttonXCommandLine_Click;
            //
            // checkBoxFlat
            //
            checkBoxFlat.AutoSize = true;
            tableLayoutPanel1.SetColumnSpan(checkBoxFlat, 4);
            checkBoxFlat.Dock = DockStyle.Fill;
            checkBoxFlat.Location = new Point(28, 208);
            checkBoxFlat.Name = "checkBoxFlat";
            checkBoxFlat.Size = new Size(745, 21);
            checkBoxFlat.TabIndex = 19;
            checkBoxFlat.Text = "Sync all objects to this folder (flat sync)";
            checkBoxFlat.UseVisualStyleBackColor = true;
            //
            // checkBoxX3
            //
            checkBoxX3.BackColor = Color.FromArgb(255, 192, 128);
            checkBoxX3.BackgroundStyle.Class = "";
            checkBoxX3.BackgroundStyle.CornerType = eCornerType.Square;
            checkBoxX3.Dock = DockStyle.Fill;
            checkBoxX3.Location = new Point(3, 181);
            checkBoxX3.Name = "checkBoxX3";
            checkBoxX3.Size = new Size(19, 21);
            checkBoxX3.Style = eDotNetBarStyle.StyleManagerControlled;
            checkBoxX3.TabIndex = 15;
            checkBoxX3.Tag = "MultiEdit:PleasantDeleteObjects";
            checkBoxX3.Visible = false;
            //
            // labelDeleteObjects
            //
            labelDeleteObjects.AutoSize = true;
            labelDeleteObjects.Dock = DockStyle.Fill;
            labelDeleteObjects.Location = new Point(28, 178);
            labelDeleteObjects.Name = "labelDeleteObjects";
            labelDeleteObjects.Size = new Size(144, 27);
            labelDeleteObjects.TabIndex = 16;
            labelDeleteObjects.Text = "Delete objects";
            labelDeleteObjects.TextAlign = ContentAlignment.MiddleLeft;
            //
            // comboBoxExDeleteObjects
            //
            tableLayoutPanel1.SetColumnSpan(comboBoxExDeleteObjects, 3);
            comboBoxExDeleteObjects.DisplayMember = "Text";
            comboBoxExDeleteObjects.Dock = DockStyle.Fill;
            comboBoxExDeleteObjects.DrawMode = DrawMode.OwnerDrawFixed;
            comboBoxExDeleteObjects.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxExDeleteObjects.FormattingEnabled = true;
            comboBoxExDeleteObjects.ItemHeight = 14;
            comboBoxExDeleteObjects.Location = new Point(178, 181);
            comboBoxExDeleteObjects.Name = "comboBoxExDeleteObjects";
            comboBoxExDeleteObjects.Size = new Size(595, 20);
            comboBoxExDeleteObjects.Style = eDotNetBarStyle.StyleManagerControlled;
            comboBoxExDeleteObjects.TabIndex = 17;
            //
            // labelXOptions
            //
            labelXOptions.BackgroundStyle.Class = "";
            labelXOptions.BackgroundStyle.CornerType = eCornerType.Square;
            tableLayoutPanel1.SetColumnSpan(labelXOptions, 5);
            labelXOptions.Dock = DockStyle.Fill;
            labelXOptions.Font = new Font("Tahoma", 9.75F, FontStyle.Regular, GraphicsUnit.Point, 0);
            labelXOptions.Location = new Point(3, 146);
            labelXOptions.Name = "labelXOptions";
            labelXOptions.Size = new Size(770, 29);
            labelXOptions.TabIndex = 14;
            labelXOptions.Text = "Options";
            //
            // checkBoxX1
            //
            checkBoxX1.BackColor = Color.FromArgb(255, 192, 128);
            checkBoxX1.BackgroundStyle.Class = "";
            checkBoxX1.BackgroundStyle.CornerType = eCornerType.Square;
            checkBoxX1.Dock = DockStyle.Fill;
            checkBoxX1.Location = new Point(3, 119);
            checkBoxX1.Name = "checkBoxX1";
            checkBoxX1.Size = new Size(19, 21);
            checkBoxX1.Style = eDotNetBarStyle.StyleManagerControlled;
            checkBoxX1.TabIndex = 11;
            checkBoxX1.Tag = "MultiEdit:PleasantType";
            checkBoxX1.Visible = false;
            //
            // comboBoxExType
            //
            tableLayoutPanel1.SetColumnSpan(comboBoxExType, 3);
            comboBoxExType.DisplayMember = "Text";
            comboBoxExType.Dock = DockStyle.Fill;
            comboBoxExType.DrawMode = DrawMode.OwnerDrawFixed;
            comboBoxExType.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxExType.DropDownWidth = 300;
            comboBoxExType.FormattingEnabled = true;
            comboBoxExType.ItemHeight = 16;
            comboBoxExType.Location = new Point(178, 119);
            comboBoxExType.Name = "comboBoxExType";
            comboBoxExType.Size = new Size(595, 22);
            comboBoxExType.Style = eDotNetBarStyle.StyleManagerControlled;
            comboBoxExType.TabIndex = 13;
            //
            // labelType
            //
            labelType.AutoSize = true;
            labelType.Dock = DockStyle.Fill;
            labelType.Location = new Point(28, 116);
            labelType.Name = "labelType";
            labelType.Size = new Size(144, 27);
            labelType.TabIndex = 12;
            labelType.Text = "Type";
            labelType.TextAlign = ContentAlignment.MiddleLeft;
            //
            // labelLastSync
            //
            labelLastSync.AutoSize = true;
            tableLayoutPanel1.SetColumnSpan(labelLastSync, 3);
            labelLastSync.Dock = DockStyle.Fill;
            labelLastSync.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Italic, GraphicsUnit.Point, 0);
            labelLastSync.Location = new Point(178, 259);
            labelLastSync.Name = "labelLastSync";
            labelLastSync.Size = new Size(595, 27);
            labelLastSync.TabIndex = 22;
            labelLastSync.Text = "Last sync:";
            labelLastSync.TextAlign = ContentAlignment.MiddleLeft;
            //
            // buttonXSync
            //
            buttonXSync.AccessibleRole = AccessibleRole.PushButton;
            buttonXSync.ColorTable = eButtonColor.OrangeWithBackground;
            buttonXSync.Location = new Point(178, 235);
            buttonXSync.Name = "buttonXSync";
            buttonXSync.Size = new Size(120, 21);
            buttonXSync.Style = eDotNetBarStyle.StyleManagerControlled;
            buttonXSync.TabIndex = 20;
            buttonXSync.Text = "Sync";
            buttonXSync.Click += buttonXSync_Click;
            //
            // checkBoxX4
            //
            checkBoxX4.BackColor = Color.FromArgb(255, 192, 128);
            checkBoxX4.BackgroundStyle.Class = "";
            checkBoxX4.BackgroundStyle.CornerType = eCornerType.Square;
            checkBoxX4.Dock = DockStyle.Fill;
            checkBoxX4.Location = new Point(3, 65);
            checkBoxX4.Name = "checkBoxX4";
            checkBoxX4.Size = new Size(19, 21);
            checkBoxX4.Style = eDotNetBarStyle.StyleManagerControlled;
            checkBoxX4.TabIndex = 4;
            checkBoxX4.Tag = "MultiEdit:PleasantCreds";
            checkBoxX4.Visible = false;
            //
            // checkBoxX2
            //
            checkBoxX2.BackColor = Color.FromArgb(255, 192, 128);
            checkBoxX2.BackgroundStyle.Class = "";
            checkBoxX2.BackgroundStyle.CornerType = eCornerType.Square;
            checkBoxX2.Dock = DockStyle.Fill;
            checkBoxX2.Location = new Point(3, 38);
            checkBoxX2.Name = "checkBoxX2";
            checkBoxX2.Size = new Size(19, 21);
            checkBoxX2.Style = eDotNetBarStyle.StyleManagerControlled;
            checkBoxX2.TabIndex = 1;
            checkBoxX2.Tag = "MultiEdit:PleasantUrl";
            checkBoxX2.Visible = false;
            //
            // labelXGeneral
            //
            labelXGeneral.BackgroundStyle.Class = "";
            labelXGeneral.BackgroundStyle.CornerType = eCornerType.Square;
            tableLayoutPanel1.SetColumnSpan(labelXGeneral, 5);
            labelXGeneral.Dock = DockStyle.Fill;
            labelXGeneral.Font = new Font("Tahoma", 9.75F, FontStyle.Regular, GraphicsUnit.Point, 0);
            labelXGeneral.Location = new Point(3, 3);
            labelXGeneral.Name = "labelXGeneral";
            labelXGeneral.Size = new Size(770, 29);
            labelXGeneral.TabIndex = 0;
            labelXGeneral.Text = "General";
            //
            // labelAPIUrl
            //
            labelAPIUrl.AutoSize = true;
            labelAPIUrl.Dock = DockStyle.Fill;
            labelAPIUrl.Location = new Point(28, 35);
            labelAPIUrl.Name = "labelAPIUrl";
            labelAPIUrl.Size = new Size(144, 27);
            labelAPIUrl.TabIndex = 2;
            labelAPIUrl.Text = "API Url:";
            labelAPIUrl.TextAlign = ContentAlignment.MiddleLeft;
            //
            // openFileDialog1
            //
            openFileDialog1.RestoreDirectory = true;
            //
            // FolderSyncPleasant
            //
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            Controls.Add(tableLayoutPanel1);
            Name = "FolderSyncPleasant";
            Size = new Size(806, 476);
            tableLayoutPanel1.ResumeLayout(false);
            tableLayoutPanel1.PerformLayout();
            ResumeLayout(false);
        }
    }
}
