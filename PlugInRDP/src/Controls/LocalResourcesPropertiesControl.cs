/*
 * Edits the local-resource part of an RDP connection's settings. The Properties setter keeps the
 * incoming object and pushes its values into checkboxes and combo boxes through SetProperties.
 * GetProperties copies the control values back into one reused RDPLocalResourcesProperties. It
 * runs on every Properties read, whenever any control loses focus, and before the drive dialog
 * opens. Drive redirection is a three-state checkbox backed by a private cloned drive list and a
 * dynamic-drives flag, and a confirmed drive dialog can replace all three. The constructor must
 * fill the combo items before any value is set, because values are applied as item indexes.
 */
using PlugInRDP.DataObjects;
using PlugInRDP.Dialogs;
using PlugInRDP.Properties;
using PlugInRDP.RDPControl;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace PlugInRDP.Controls
{
    public class LocalResourcesPropertiesControl : UserControl, CloudAdminAPI.Interfaces.IPropertiesControl
    {
        /// <summary>
        /// Output object. It is created on the first GetProperties call and then reused, so it
        /// stays null until the getter, a focus change or the drive button first runs.
        /// </summary>
        private RDPLocalResourcesProperties m_Properties;
        /// <summary>
        /// Last object given to the Properties setter, or a fresh default when the value was null
        /// or of another type.
        /// </summary>
        private RDPLocalResourcesProperties m_OrgProperties;
        /// <summary>
        /// Working drive list that GetProperties hands out when the drive checkbox is
        /// Indeterminate. Only SetProperties and an OK from the drive dialog assign it, so it is
        /// null before either has run.
        /// </summary>
        private List<RdpDrive> m_Drives;
        /// <summary>
        /// Last value given to ReadOnly.
        /// </summary>
        private bool m_ReadOnly;
        /// <summary>
        /// Stays true until SetProperties or the drive dialog replaces it.
        /// </summary>
        private bool m_DynamicLocalDrives = true;
        /// <summary>
        /// Designer container. Dispose releases it only when it is non-null.
        /// </summary>
        private IContainer components;
        private TableLayoutPanel tableLayoutPanel1;
        private CheckBox checkBoxPrinter;
        private CheckBox checkBoxClipboard;
        private CheckBox checkBoxDiskDrives;
        private CheckBox checkBoxPnpDevices;
        private CheckBox checkBoxSerialPorts;
        private CheckBox checkBoxSmartCards;
        private DevComponents.DotNetBar.LabelX labelXKeyboard;
        private DevComponents.DotNetBar.LabelX labelXRemoteAudioSettings;
        private DevComponents.DotNetBar.LabelX labelXRedirect;
        private Label labelKeyboardCombinations;
        private Label labelRemoteAudioPlayback;
        private Label labelRemoteAudioRecording;
        private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxExKeyboard;
        private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxExPlayback;
        private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxExRecording;
        /// <summary>
        /// Hidden checkboxes (Visible is false) in column 0 of the table. Each sits on the row of
        /// one setting, and its Tag holds "MultiEdit:" followed by a setting name.
        /// </summary>
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX9;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX8;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX7;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX6;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX5;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX3;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX2;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX1;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX4;
        private Button buttonCustomizeLocalResources;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX10;

        /// <summary>
        /// The order of these calls matters. InitializeComponent creates the controls, and
        /// LocalizeControls then adds the combo items that SetProperties selects by index. Focus
        /// handlers are attached last, once every nested control exists.
        /// </summary>
        public LocalResourcesPropertiesControl()
        {
            InitializeComponent();
            LocalizeControls();
            RegisterFocusLostHandlers(Controls);
        }

        /// <summary>
        /// Recurses so LostFocus is hooked on every nested control, including those inside the
        /// table layout. Leaving any field refreshes m_Properties.
        /// </summary>
        private void RegisterFocusLostHandlers(Control.ControlCollection controls)
        {
            foreach (Control control in controls)
            {
                // The recursion descends before it hooks, so the table panel and every control
                // inside it each get the handler, not just the top-level children.
                RegisterFocusLostHandlers(control.Controls);
                control.LostFocus += ValueChanged;
            }
        }

        private void ValueChanged(object sender, EventArgs e)
        {
            // Any field losing focus rebuilds the whole object from all the controls, not just the
            // field that changed.
            GetProperties();
        }

        private void LocalizeControls()
        {
            labelXRedirect.Text = Resources.Properties_LocalResources_RedirectTheFollowing;
            labelXKeyboard.Text = Resources.Properties_LocalResources_Keyboard;
            labelXRemoteAudioSettings.Text = Resources.Properties_LocalResources_AudioSettings;
            labelKeyboardCombinations.Text = Resources.Properties_LocalResources_KeyboardCombinations;
            // Each combo is cleared before its items are added, so the item count and order stay
            // fixed. Index 0 is the first string added, index 1 the second, and so on, and these
            // indexes are what the enum casts read and write.
            comboBoxExKeyboard.Items.Clear();
            comboBoxExKeyboard.Items.Add(Resources.Properties_LocalResources_Keyboard_ApplyLocally);
            comboBoxExKeyboard.Items.Add(Resources.Properties_LocalResources_Keyboard_ApplyRemote);
            comboBoxExKeyboard.Items.Add(Resources.Properties_LocalResources_Keyboard_OnlyInFullScreen);

            comboBoxExPlayback.Items.Clear();
            comboBoxExPlayback.Items.Add(Resources.Properties_LocalResources_RemoteAudio_Redirect);
            comboBoxExPlayback.Items.Add(Resources.Properties_LocalResources_RemoteAudio_PlayOnServer);
            comboBoxExPlayback.Items.Add(Resources.Properties_LocalResources_RemoteAudio_None);

            labelRemoteAudioPlayback.Text = Resources.Properties_LocalResources_AudioPlayback;
            labelRemoteAudioRecording.Text = Resources.Properties_LocalResources_AudioRecording;
            comboBoxExRecording.Items.Clear();
            comboBoxExRecording.Items.Add(Resources.Properties_LocalResources_AudioRecording_RecordFromThisComputer);
            comboBoxExRecording.Items.Add(Resources.Properties_LocalResources_AudioRecording_DoNotRecord);

            checkBoxPrinter.Text = Resources.Properties_LocalResources_Printer;
            checkBoxClipboard.Text = Resources.Properties_LocalResources_Clipboard;
            checkBoxDiskDrives.Text = Resources.Properties_LocalResources_LocalDrives;
            checkBoxPnpDevices.Text = Resources.Properties_LocalResources_PlugAndPlay;
            checkBoxSerialPorts.Text = Resources.Properties_LocalResources_Serial;
            checkBoxSmartCards.Text = Resources.Properties_LocalResources_SmartCard;

            buttonCustomizeLocalResources.Text = Resources.LocalResources_CustomizeDevicesResources;
        }

        public object Properties
        {
            // Rebuilds from the controls on every read and returns the same reused instance each
            // time.
            get
            {
                // The same instance is returned on every read, so a caller that holds an earlier
                // result sees it change after later edits or focus changes.
                GetProperties();
                return m_Properties;
            }
            set
            {
                // A null value or one of another type falls back to a fresh default object instead
                // of throwing.
                if (value != null && value is RDPLocalResourcesProperties)
                {
                    m_OrgProperties = (RDPLocalResourcesProperties)value;
                }
                else
                {
                    m_OrgProperties = new RDPLocalResourcesProperties();
                }
                // This only updates the controls and private drive state. m_Properties is
                // refreshed from those controls on the next GetProperties.
                SetProperties(m_OrgProperties);
            }
        }

        /// <summary>
        /// Write-only. The LabelX section headers are not touched and stay enabled.
        /// </summary>
        public bool ReadOnly
        {
            set
            {
                m_ReadOnly = value;
                checkBoxClipboard.Enabled = !m_ReadOnly;
                checkBoxDiskDrives.Enabled = !m_ReadOnly;
                checkBoxPnpDevices.Enabled = !m_ReadOnly;
                checkBoxPrinter.Enabled = !m_ReadOnly;
                checkBoxSerialPorts.Enabled = !m_ReadOnly;
                checkBoxSmartCards.Enabled = !m_ReadOnly;
                comboBoxExKeyboard.Enabled = !m_ReadOnly;
                comboBoxExPlayback.Enabled = !m_ReadOnly;
                comboBoxExRecording.Enabled = !m_ReadOnly;
                labelKeyboardCombinations.Enabled = !m_ReadOnly;
                labelRemoteAudioPlayback.Enabled = !m_ReadOnly;
                labelRemoteAudioRecording.Enabled = !m_ReadOnly;
                buttonCustomizeLocalResources.Enabled = !m_ReadOnly;
            }
        }

        private void SetProperties(RDPLocalResourcesProperties props)
        {
            // Clipboard and the other plain flags map one-to-one onto two-state checkboxes.
            checkBoxClipboard.Checked = props.ClipBoard;
            if (props.LocalDrives == false)
            {
                checkBoxDiskDrives.CheckState = CheckState.Unchecked;
            }
            else
            {
                // Three-state mapping, mirrored in GetProperties: LocalDrives false gives
                // Unchecked, LocalDrives true with a non-empty drive list gives Indeterminate, and
                // LocalDrives true with a null or empty list gives Checked.
                if (props.RdpDrives != null && props.RdpDrives.Count > 0)
                {
                    checkBoxDiskDrives.CheckState = CheckState.Indeterminate;
                }
                else
                {
                    checkBoxDiskDrives.CheckState = CheckState.Checked;
                }
            }
            // m_Drives holds Clone() results, so edits made through this control land on those
            // entries and not on the caller's own drive objects.
            m_Drives = new List<RdpDrive>();
            if (props.RdpDrives != null)
            {
                foreach (RdpDrive drive in props.RdpDrives)
                {
                    // Each drive is cloned, so a null entry in the source list would fail here.
                    m_Drives.Add((RdpDrive)drive.Clone());
                }
            }
            // The flag is copied even when LocalDrives is false, so it is kept for when
            // redirection is switched on again.
            m_DynamicLocalDrives = props.DynamicLocalDrives;
            checkBoxPnpDevices.Checked = props.PlugAndPlayDevices;
            checkBoxPrinter.Checked = props.Printer;
            checkBoxSerialPorts.Checked = props.Serial;
            checkBoxSmartCards.Checked = props.SmartCard;
            // The enum values are used directly as item indexes, so each enum's numeric order must
            // match the order items are added in LocalizeControls. That is why the constructor
            // localizes before any value can be set.
            comboBoxExKeyboard.SelectedIndex = (int)props.KeyboardMode;
            comboBoxExPlayback.SelectedIndex = (int)props.RemoteAudioPlayback;
            comboBoxExRecording.SelectedIndex = (int)props.RemoteAudioRecording;
        }

        private void GetProperties()
        {
            // Created lazily and then kept, so every later call overwrites the same object's
            // fields.
            if (m_Properties == null)
            {
                m_Properties = new RDPLocalResourcesProperties();
            }

            // Overwrites every field on each call, so values written into m_Properties from
            // outside are lost on the next refresh.
            m_Properties.ClipBoard = checkBoxClipboard.Checked;

            // Only Unchecked turns drive redirection off; both Checked and Indeterminate count as
            // on.
            m_Properties.LocalDrives = (checkBoxDiskDrives.CheckState != CheckState.Unchecked);
            if (m_Properties.LocalDrives)
            {
                if (checkBoxDiskDrives.CheckState == CheckState.Checked)
                {
                    // An empty list with LocalDrives true is what SetProperties reads back as
                    // Checked, so this keeps a round trip stable.
                    m_Properties.RdpDrives = new List<RdpDrive>();
                }
                else
                {
                    // This assigns the m_Drives list itself, not a copy, so later changes to
                    // m_Drives are visible through m_Properties until the next reassignment.
                    m_Properties.RdpDrives = m_Drives;
                }
                // DynamicLocalDrives is stored in both branches, so it survives turning drive
                // redirection off and on again.
                m_Properties.DynamicLocalDrives = m_DynamicLocalDrives;
            }
            else
            {
                // Turning drives off stores a new empty list but leaves m_Drives alone. Setting
                // the checkbox back to Indeterminate therefore brings the earlier drive selection
                // back.
                m_Properties.RdpDrives = new List<RdpDrive>();
                m_Properties.DynamicLocalDrives = m_DynamicLocalDrives;
            }

            m_Properties.PlugAndPlayDevices = checkBoxPnpDevices.Checked;
            m_Properties.Printer = checkBoxPrinter.Checked;
            m_Properties.Serial = checkBoxSerialPorts.Checked;
            m_Properties.SmartCard = checkBoxSmartCards.Checked;
            // These casts reverse the index assignments in SetProperties. For example, playback
            // index 2 becomes the enum value with numeric value 2. When nothing is selected,
            // SelectedIndex is -1 and that value is cast unchanged.
            m_Properties.KeyboardMode = (RDPLocalResourcesProperties.RDPKeyboardMode)comboBoxExKeyboard.SelectedIndex;
            m_Properties.RemoteAudioPlayback = (RDPLocalResourcesProperties.RDPRemoteAudioPlayback)comboBoxExPlayback.SelectedIndex;
            m_Properties.RemoteAudioRecording = (RDPLocalResourcesProperties.RDPRemoteAudioRecording)comboBoxExRecording.SelectedIndex;
        }

        /// <summary>
        /// Reads the UI first so the dialog starts from the current on-screen state rather than the
        /// last loaded one.
        /// </summary>
        private void buttonCustomizeLocalResources_Click(object sender, EventArgs e)
        {
            GetProperties();
            RdpControl rdp = null;
            // If RdpControl cannot be constructed, the exception is swallowed and the button
            // simply does nothing.
            try
            {
                rdp = new RdpControl();
            }
            catch (Exception)
            {
            }
            if (rdp == null)
            {
                return;
            }
            // The dialog receives m_Properties itself, the same instance the Properties getter
            // returns, and not a copy.
            LocalResourcesDialog dlg = new LocalResourcesDialog(m_Properties, rdp);
            // On any result other than OK, the drive checkbox, drive list and dynamic flag are all
            // left unchanged.
            if (dlg.ShowDialog(this) == DialogResult.OK)
            {
                // DriveMapping is a CheckState and goes straight into the three-state checkbox, so
                // it follows the mapping described in SetProperties.
                checkBoxDiskDrives.CheckState = dlg.DriveMapping;
                // The dialog's list is taken as is, without cloning, and becomes the list
                // GetProperties hands out when the checkbox is Indeterminate.
                m_Drives = dlg.RdpDrives;
                // Stored here and copied into m_Properties on the next GetProperties, which
                // happens at the next focus change or Properties read.
                m_DynamicLocalDrives = dlg.DynamicDrives;
            }
        }

        /// <summary>
        /// Releases the designer container when disposing is true, then lets the base UserControl
        /// dispose the child controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds a 4-column, 14-row table. Column 0 holds the hidden tagged checkboxes and the
        /// section headers, which span three columns. Column 1 holds labels and redirect
        /// checkboxes, the checkboxes spanning into column 2, which holds the combo boxes. Fixed
        /// row heights of 35 for headers and 27 for items put each control at a set vertical
        /// position, and layout is suspended until all controls are added. The English texts set
        /// here are replaced by LocalizeControls after this method returns.
        /// </summary>
        private void InitializeComponent()
        {
            tableLayoutPanel1 = new TableLayoutPanel();
            checkBoxX9 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            checkBoxX8 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            checkBoxX7 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            checkBoxX6 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            checkBoxX5 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            checkBoxX3 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            checkBoxX2 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            checkBoxX1 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            checkBoxX4 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            checkBoxPrinter = new CheckBox();
            checkBoxClipboard = new CheckBox();
            checkBoxDiskDrives = new CheckBox();
            checkBoxPnpDevices = new CheckBox();
            checkBoxSerialPorts = new CheckBox();
            checkBoxSmartCards = new CheckBox();
            labelXKeyboard = new DevComponents.DotNetBar.LabelX();
            labelXRemoteAudioSettings = new DevComponents.DotNetBar.LabelX();
            labelXRedirect = new DevComponents.DotNetBar.LabelX();
            labelKeyboardCombinations = new Label();
            labelRemoteAudioPlayback = new Label();
            labelRemoteAudioRecording = new Label();
            comboBoxExKeyboard = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            comboBoxExPlayback = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            comboBoxExRecording = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            buttonCustomizeLocalResources = new Button();
            checkBoxX10 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            tableLayoutPanel1.SuspendLayout();
            SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            tableLayoutPanel1.AutoScroll = true;
            tableLayoutPanel1.ColumnCount = 4;
            tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 25F));
            tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 200F));
            tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 30F));
            tableLayoutPanel1.Controls.Add(this.checkBoxX10, 0, 12);
            tableLayoutPanel1.Controls.Add(this.checkBoxX9, 0, 11);
            tableLayoutPanel1.Controls.Add(this.checkBoxX8, 0, 10);
            tableLayoutPanel1.Controls.Add(this.checkBoxX7, 0, 7);
            tableLayoutPanel1.Controls.Add(this.checkBoxX6, 0, 8);
            tableLayoutPanel1.Controls.Add(this.checkBoxX5, 0, 9);
            tableLayoutPanel1.Controls.Add(this.checkBoxX3, 0, 6);
            tableLayoutPanel1.Controls.Add(this.checkBoxX2, 0, 1);
            tableLayoutPanel1.Controls.Add(this.checkBoxX1, 0, 4);
            tableLayoutPanel1.Controls.Add(this.checkBoxX4, 0, 3);
            tableLayoutPanel1.Controls.Add(checkBoxPrinter, 1, 6);
            tableLayoutPanel1.Controls.Add(checkBoxClipboard, 1, 7);
            tableLayoutPanel1.Controls.Add(checkBoxDiskDrives, 1, 8);
            tableLayoutPanel1.Controls.Add(checkBoxPnpDevices, 1, 10);
            tableLayoutPanel1.Controls.Add(checkBoxSerialPorts, 1, 11);
            tableLayoutPanel1.Controls.Add(checkBoxSmartCards, 1, 12);
            tableLayoutPanel1.Controls.Add(labelXKeyboard, 0, 0);
            tableLayoutPanel1.Controls.Add(labelXRemoteAudioSettings, 0, 2);
            tableLayoutPanel1.Controls.Add(labelXRedirect, 0, 5);
            tableLayoutPanel1.Controls.Add(labelKeyboardCombinations, 1, 1);
            tableLayoutPanel1.Controls.Add(labelRemoteAudioPlayback, 1, 3);
            tableLayoutPanel1.Controls.Add(labelRemoteAudioRecording, 1, 4);
            tableLayoutPanel1.Controls.Add(comboBoxExKeyboard, 2, 1);
            tableLayoutPanel1.Controls.Add(comboBoxExPlayback, 2, 3);
            tableLayoutPanel1.Controls.Add(comboBoxExRecording, 2, 4);
            tableLayoutPanel1.Controls.Add(buttonCustomizeLocalResources, 1, 9);
            tableLayoutPanel1.Dock = DockStyle.Fill;
            tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            tableLayoutPanel1.Name = "tableLayoutPanel1";
            tableLayoutPanel1.RowCount = 14;
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 35F));
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 27F));
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 35F));
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 27F));
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 27F));
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 35F));
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 27F));
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 27F));
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 27F));
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 27F));
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 27F));
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 27F));
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 27F));
            tableLayoutPanel1.RowStyles.Add(new RowStyle());
            tableLayoutPanel1.Size = new System.Drawing.Size(643, 408);
            tableLayoutPanel1.TabIndex = 0;
            // 
            // checkBoxX9
            // 
            this.checkBoxX9.BackColor = System.Drawing.Color.FromArgb(255, 192, 128);
            // 
            // 
            // 
            this.checkBoxX9.BackgroundStyle.Class = "";
            this.checkBoxX9.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX9.Dock = DockStyle.Fill;
            this.checkBoxX9.Location = new System.Drawing.Point(3, 324);
            this.checkBoxX9.Name = "checkBoxX9";
            this.checkBoxX9.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX9.Style = DevComponents.DotNetBar.eDotNetBarStyle.Metro;
            this.checkBoxX9.TabIndex = 22;
            this.checkBoxX9.Tag = "MultiEdit:RdpSmartCard";
            this.checkBoxX9.Visible = false;
            // 
            // checkBoxX8
            // 
            this.checkBoxX8.BackColor = System.Drawing.Color.FromArgb(255, 192, 128);
            // 
            // 
            // 
            this.checkBoxX8.BackgroundStyle.Class = "";
            this.checkBoxX8.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX8.Dock = DockStyle.Fill;
            this.checkBoxX8.Location = new System.Drawing.Point(3, 297);
            this.checkBoxX8.Name = "checkBoxX8";
            this.checkBoxX8.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX8.Style = DevComponents.DotNetBar.eDotNetBarStyle.Metro;
            this.checkBoxX8.TabIndex = 20;
            this.checkBoxX8.Tag = "MultiEdit:RdpSerialPorts";
            this.checkBoxX8.Visible = false;
            // 
            // checkBoxX7
            // 
            this.checkBoxX7.BackColor = System.Drawing.Color.FromArgb(255, 192, 128);
            // 
            // 
            // 
            this.checkBoxX7.BackgroundStyle.Class = "";
            this.checkBoxX7.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX7.Dock = DockStyle.Fill;
            this.checkBoxX7.Location = new System.Drawing.Point(3, 216);
            this.checkBoxX7.Name = "checkBoxX7";
            this.checkBoxX7.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX7.Style = DevComponents.DotNetBar.eDotNetBarStyle.Metro;
            this.checkBoxX7.TabIndex = 14;
            this.checkBoxX7.Tag = "MultiEdit:RdpClipboard";
            this.checkBoxX7.Visible = false;
            // 
            // checkBoxX6
            // 
            this.checkBoxX6.BackColor = System.Drawing.Color.FromArgb(255, 192, 128);
            // 
            // 
            // 
            this.checkBoxX6.BackgroundStyle.Class = "";
            this.checkBoxX6.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX6.Dock = DockStyle.Fill;
            this.checkBoxX6.Location = new System.Drawing.Point(3, 243);
            this.checkBoxX6.Name = "checkBoxX6";
            this.checkBoxX6.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX6.Style = DevComponents.DotNetBar.eDotNetBarStyle.Metro;
            this.checkBoxX6.TabIndex = 16;
            this.checkBoxX6.Tag = "MultiEdit:RdpDiskDrives";
            this.checkBoxX6.Visible = false;
            // 
            // checkBoxX5
            // 
            this.checkBoxX5.BackColor = System.Drawing.Color.FromArgb(255, 192, 128);
            // 
            // 
            // 
            this.checkBoxX5.BackgroundStyle.Class = "";
            this.checkBoxX5.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX5.Dock = DockStyle.Fill;
            this.checkBoxX5.Location = new System.Drawing.Point(3, 270);
            this.checkBoxX5.Name = "checkBoxX5";
            this.checkBoxX5.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX5.Style = DevComponents.DotNetBar.eDotNetBarStyle.Metro;
            this.checkBoxX5.TabIndex = 18;
            this.checkBoxX5.Tag = "MultiEdit:RdpPlugAndPlay";
            this.checkBoxX5.Visible = false;
            // 
            // checkBoxX3
            // 
            this.checkBoxX3.BackColor = System.Drawing.Color.FromArgb(255, 192, 128);
            // 
            // 
            // 
            this.checkBoxX3.BackgroundStyle.Class = "";
            this.checkBoxX3.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX3.Dock = DockStyle.Fill;
            this.checkBoxX3.Location = new System.Drawing.Point(3, 189);
            this.checkBoxX3.Name = "checkBoxX3";
            this.checkBoxX3.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX3.Style = DevComponents.DotNetBar.eDotNetBarStyle.Metro;
            this.checkBoxX3.TabIndex = 12;
            this.checkBoxX3.Tag = "MultiEdit:RdpPrinter";
            this.checkBoxX3.Visible = false;
            // 
            // checkBoxX2
            // 
            this.checkBoxX2.BackColor = System.Drawing.Color.FromArgb(255, 192, 128);
            // 
            // 
            // 
            this.checkBoxX2.BackgroundStyle.Class = "";
            this.checkBoxX2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX2.Dock = DockStyle.Fill;
            this.checkBoxX2.Location = new System.Drawing.Point(3, 38);
            this.checkBoxX2.Name = "checkBoxX2";
            this.checkBoxX2.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX2.Style = DevComponents.DotNetBar.eDotNetBarStyle.Metro;
            this.checkBoxX2.TabIndex = 1;
            this.checkBoxX2.Tag = "MultiEdit:RdpApplyWindowsKeys";
            this.checkBoxX2.Visible = false;
            // 
            // checkBoxX1
            // 
            this.checkBoxX1.BackColor = System.Drawing.Color.FromArgb(255, 192, 128);
            // 
            // 
            // 
            this.checkBoxX1.BackgroundStyle.Class = "";
            this.checkBoxX1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX1.Dock = DockStyle.Fill;
            this.checkBoxX1.Location = new System.Drawing.Point(3, 127);
            this.checkBoxX1.Name = "checkBoxX1";
            this.checkBoxX1.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX1.Style = DevComponents.DotNetBar.eDotNetBarStyle.Metro;
            this.checkBoxX1.TabIndex = 8;
            this.checkBoxX1.Tag = "MultiEdit:RdpRemoteAudioRecording";
            this.checkBoxX1.Visible = false;
            // 
            // checkBoxX4
            // 
            this.checkBoxX4.BackColor = System.Drawing.Color.FromArgb(255, 192, 128);
            // 
            // 
            // 
            this.checkBoxX4.BackgroundStyle.Class = "";
            this.checkBoxX4.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX4.Dock = DockStyle.Fill;
            this.checkBoxX4.Location = new System.Drawing.Point(3, 100);
            this.checkBoxX4.Name = "checkBoxX4";
            this.checkBoxX4.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX4.Style = DevComponents.DotNetBar.eDotNetBarStyle.Metro;
            this.checkBoxX4.TabIndex = 5;
            this.checkBoxX4.Tag = "MultiEdit:RdpRemoteAudio";
            this.checkBoxX4.Visible = false;
            // 
            // checkBoxPrinter
            // 
            checkBoxPrinter.AutoSize = true;
            tableLayoutPanel1.SetColumnSpan(checkBoxPrinter, 2);
            checkBoxPrinter.Dock = DockStyle.Fill;
            checkBoxPrinter.Location = new System.Drawing.Point(28, 189);
            checkBoxPrinter.Name = "checkBoxPrinter";
            checkBoxPrinter.Size = new System.Drawing.Size(582, 21);
            checkBoxPrinter.TabIndex = 13;
            checkBoxPrinter.Text = "Printer";
            // 
            // checkBoxClipboard
            // 
            checkBoxClipboard.AutoSize = true;
            tableLayoutPanel1.SetColumnSpan(checkBoxClipboard, 2);
            checkBoxClipboard.Dock = DockStyle.Fill;
            checkBoxClipboard.Location = new System.Drawing.Point(28, 216);
            checkBoxClipboard.Name = "checkBoxClipboard";
            checkBoxClipboard.Size = new System.Drawing.Size(582, 21);
            checkBoxClipboard.TabIndex = 15;
            checkBoxClipboard.Text = "Clipboard";
            // 
            // checkBoxDiskDrives
            // 
            checkBoxDiskDrives.AutoSize = true;
            tableLayoutPanel1.SetColumnSpan(checkBoxDiskDrives, 2);
            checkBoxDiskDrives.Dock = DockStyle.Fill;
            checkBoxDiskDrives.Location = new System.Drawing.Point(28, 243);
            checkBoxDiskDrives.Name = "checkBoxDiskDrives";
            checkBoxDiskDrives.Size = new System.Drawing.Size(582, 21);
            checkBoxDiskDrives.TabIndex = 17;
            checkBoxDiskDrives.Text = "Disk drives (Clipboard must also be selected)";
            checkBoxDiskDrives.ThreeState = true;
            checkBoxDiskDrives.UseVisualStyleBackColor = true;
            // 
            // checkBoxPnpDevices
            // 
            checkBoxPnpDevices.AutoSize = true;
            tableLayoutPanel1.SetColumnSpan(checkBoxPnpDevices, 2);
            checkBoxPnpDevices.Dock = DockStyle.Fill;
            checkBoxPnpDevices.Location = new System.Drawing.Point(28, 297);
            checkBoxPnpDevices.Name = "checkBoxPnpDevices";
            checkBoxPnpDevices.Size = new System.Drawing.Size(582, 21);
            checkBoxPnpDevices.TabIndex = 21;
            checkBoxPnpDevices.Text = "Supported Plug and Play (PnP) devices";
            checkBoxPnpDevices.UseVisualStyleBackColor = true;
            // 
            // checkBoxSerialPorts
            // 
            checkBoxSerialPorts.AutoSize = true;
            tableLayoutPanel1.SetColumnSpan(checkBoxSerialPorts, 2);
            checkBoxSerialPorts.Dock = DockStyle.Fill;
            checkBoxSerialPorts.Location = new System.Drawing.Point(28, 324);
            checkBoxSerialPorts.Name = "checkBoxSerialPorts";
            checkBoxSerialPorts.Size = new System.Drawing.Size(582, 21);
            checkBoxSerialPorts.TabIndex = 23;
            checkBoxSerialPorts.Text = "Serial Ports";
            checkBoxSerialPorts.UseVisualStyleBackColor = true;
            // 
            // checkBoxSmartCards
            // 
            checkBoxSmartCards.AutoSize = true;
            tableLayoutPanel1.SetColumnSpan(checkBoxSmartCards, 2);
            checkBoxSmartCards.Dock = DockStyle.Fill;
            checkBoxSmartCards.Location = new System.Drawing.Point(28, 351);
            checkBoxSmartCards.Name = "checkBoxSmartCards";
            checkBoxSmartCards.Size = new System.Drawing.Size(582, 21);
            checkBoxSmartCards.TabIndex = 25;
            checkBoxSmartCards.Text = "Smart cards";
            checkBoxSmartCards.UseVisualStyleBackColor = true;
            // 
            // labelXKeyboard
            // 
            // 
            // 
            // 
            this.labelXKeyboard.BackgroundStyle.Class = "";
            this.labelXKeyboard.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            tableLayoutPanel1.SetColumnSpan(labelXKeyboard, 3);
            labelXKeyboard.Dock = DockStyle.Fill;
            labelXKeyboard.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            labelXKeyboard.Location = new System.Drawing.Point(3, 3);
            labelXKeyboard.Name = "labelXKeyboard";
            labelXKeyboard.Size = new System.Drawing.Size(607, 29);
            this.labelXKeyboard.TabIndex = 0;
            labelXKeyboard.Text = "Keyboard";
            // 
            // labelXRemoteAudioSettings
            // 
            // 
            // 
            // 
            this.labelXRemoteAudioSettings.BackgroundStyle.Class = "";
            this.labelXRemoteAudioSettings.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            tableLayoutPanel1.SetColumnSpan(labelXRemoteAudioSettings, 3);
            labelXRemoteAudioSettings.Dock = DockStyle.Fill;
            labelXRemoteAudioSettings.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            labelXRemoteAudioSettings.Location = new System.Drawing.Point(3, 65);
            labelXRemoteAudioSettings.Name = "labelXRemoteAudioSettings";
            labelXRemoteAudioSettings.Size = new System.Drawing.Size(607, 29);
            this.labelXRemoteAudioSettings.TabIndex = 4;
            labelXRemoteAudioSettings.Text = "Remote audio settings";
            // 
            // labelXRedirect
            // 
            // 
            // 
            // 
            this.labelXRedirect.BackgroundStyle.Class = "";
            this.labelXRedirect.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            tableLayoutPanel1.SetColumnSpan(labelXRedirect, 3);
            labelXRedirect.Dock = DockStyle.Fill;
            labelXRedirect.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            labelXRedirect.Location = new System.Drawing.Point(3, 154);
            labelXRedirect.Name = "labelXRedirect";
            labelXRedirect.Size = new System.Drawing.Size(607, 29);
            this.labelXRedirect.TabIndex = 11;
            labelXRedirect.Text = "Redirect the following";
            // 
            // labelKeyboardCombinations
            // 
            labelKeyboardCombinations.AutoSize = true;
            labelKeyboardCombinations.Dock = DockStyle.Fill;
            labelKeyboardCombinations.Location = new System.Drawing.Point(28, 35);
            labelKeyboardCombinations.Name = "labelKeyboardCombinations";
            labelKeyboardCombinations.Size = new System.Drawing.Size(194, 27);
            labelKeyboardCombinations.TabIndex = 2;
            labelKeyboardCombinations.Text = "Apply Window key combinations (for example Alt+Tab):";
            labelKeyboardCombinations.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelRemoteAudioPlayback
            // 
            labelRemoteAudioPlayback.AutoSize = true;
            labelRemoteAudioPlayback.Dock = DockStyle.Fill;
            labelRemoteAudioPlayback.Location = new System.Drawing.Point(28, 97);
            labelRemoteAudioPlayback.Name = "labelRemoteAudioPlayback";
            labelRemoteAudioPlayback.Size = new System.Drawing.Size(194, 27);
            labelRemoteAudioPlayback.TabIndex = 6;
            labelRemoteAudioPlayback.Text = "Remote audio playback:";
            labelRemoteAudioPlayback.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelRemoteAudioRecording
            // 
            labelRemoteAudioRecording.AutoSize = true;
            labelRemoteAudioRecording.Dock = DockStyle.Fill;
            labelRemoteAudioRecording.Location = new System.Drawing.Point(28, 124);
            labelRemoteAudioRecording.Name = "labelRemoteAudioRecording";
            labelRemoteAudioRecording.Size = new System.Drawing.Size(194, 27);
            labelRemoteAudioRecording.TabIndex = 9;
            labelRemoteAudioRecording.Text = "Remote audio recording:";
            labelRemoteAudioRecording.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // comboBoxExKeyboard
            // 
            comboBoxExKeyboard.DisplayMember = "Text";
            comboBoxExKeyboard.Dock = DockStyle.Fill;
            comboBoxExKeyboard.DrawMode = DrawMode.OwnerDrawFixed;
            comboBoxExKeyboard.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxExKeyboard.FormattingEnabled = true;
            comboBoxExKeyboard.ItemHeight = 14;
            comboBoxExKeyboard.Location = new System.Drawing.Point(228, 38);
            comboBoxExKeyboard.Name = "comboBoxExKeyboard";
            comboBoxExKeyboard.Size = new System.Drawing.Size(382, 20);
            comboBoxExKeyboard.Style = DevComponents.DotNetBar.eDotNetBarStyle.Metro;
            this.comboBoxExKeyboard.TabIndex = 3;
            // 
            // comboBoxExPlayback
            // 
            comboBoxExPlayback.DisplayMember = "Text";
            comboBoxExPlayback.Dock = DockStyle.Fill;
            comboBoxExPlayback.DrawMode = DrawMode.OwnerDrawFixed;
            comboBoxExPlayback.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxExPlayback.FormattingEnabled = true;
            comboBoxExPlayback.ItemHeight = 14;
            comboBoxExPlayback.Location = new System.Drawing.Point(228, 100);
            comboBoxExPlayback.Name = "comboBoxExPlayback";
            comboBoxExPlayback.Size = new System.Drawing.Size(382, 20);
            comboBoxExPlayback.Style = DevComponents.DotNetBar.eDotNetBarStyle.Metro;
            this.comboBoxExPlayback.TabIndex = 7;
            // 
            // comboBoxExRecording
            // 
            comboBoxExRecording.DisplayMember = "Text";
            comboBoxExRecording.Dock = DockStyle.Fill;
            comboBoxExRecording.DrawMode = DrawMode.OwnerDrawFixed;
            comboBoxExRecording.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxExRecording.FormattingEnabled = true;
            comboBoxExRecording.ItemHeight = 14;
            comboBoxExRecording.Location = new System.Drawing.Point(228, 127);
            comboBoxExRecording.Name = "comboBoxExRecording";
            comboBoxExRecording.Size = new System.Drawing.Size(382, 20);
            comboBoxExRecording.Style = DevComponents.DotNetBar.eDotNetBarStyle.Metro;
            this.comboBoxExRecording.TabIndex = 10;
            // 
            // buttonCustomizeLocalResources
            // 
            buttonCustomizeLocalResources.AutoSize = true;
            buttonCustomizeLocalResources.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            tableLayoutPanel1.SetColumnSpan(buttonCustomizeLocalResources, 3);
            buttonCustomizeLocalResources.Location = new System.Drawing.Point(28, 270);
            buttonCustomizeLocalResources.Name = "buttonCustomizeLocalResources";
            buttonCustomizeLocalResources.Size = new System.Drawing.Size(96, 21);
            buttonCustomizeLocalResources.TabIndex = 19;
            buttonCustomizeLocalResources.Text = "Customize drives";
            buttonCustomizeLocalResources.UseVisualStyleBackColor = true;
            buttonCustomizeLocalResources.Click += buttonCustomizeLocalResources_Click;
            // 
            // checkBoxX10
            // 
            this.checkBoxX10.BackColor = System.Drawing.Color.FromArgb(255, 192, 128);
            // 
            // 
            // 
            this.checkBoxX10.BackgroundStyle.Class = "";
            this.checkBoxX10.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX10.Dock = DockStyle.Fill;
            this.checkBoxX10.Location = new System.Drawing.Point(3, 351);
            this.checkBoxX10.Name = "checkBoxX10";
            this.checkBoxX10.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX10.Style = DevComponents.DotNetBar.eDotNetBarStyle.Metro;
            this.checkBoxX10.TabIndex = 24;
            this.checkBoxX10.Tag = "MultiEdit:RdpSmartCard";
            this.checkBoxX10.Visible = false;
            // 
            // LocalResourcesPropertiesControl
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            Controls.Add(tableLayoutPanel1);
            Name = "LocalResourcesPropertiesControl";
            Size = new System.Drawing.Size(643, 408);
            tableLayoutPanel1.ResumeLayout(false);
            tableLayoutPanel1.PerformLayout();
            ResumeLayout(false);

        }
    }
}
