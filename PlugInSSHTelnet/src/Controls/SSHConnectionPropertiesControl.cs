/*
 * Edits the settings of one SSH connection through a table of WinForms controls. The Properties
 * setter clones the incoming object and copies it into the controls. The Properties getter, and
 * any control losing focus, copy the controls back into a single result object. The buttons open
 * the external terminal client, a session-store dialog, a key-files dialog, or file pickers. After
 * the client or the store dialog closes, the session list is reloaded and the earlier choice is
 * reselected. The constructor must finish before Properties is set, because session matching needs
 * the loaded combo items.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using PlugInSSHTelnet.DataObjects;
using PlugInSSHTelnet.Dialogs;
using PlugInSSHTelnet.Helper;
using PlugInSSHTelnet.Properties;
using CloudAdminAPI.Interfaces;

namespace PlugInSSHTelnet.Controls
{
    /// <summary>
    /// Property page for an SSH connection. It works on a clone of the assigned properties and
    /// rebuilds the result from the controls whenever one loses focus or Properties is read.
    /// </summary>
    public class SSHConnectionPropertiesControl : UserControl, IPropertiesControl
    {
        #region Fields (4)

        /// <summary>
        /// Result object, rebuilt from the controls by GetProperties; it stays null until the first
        /// focus loss or getter read.
        /// </summary>
        private SSHConnectionProperties m_Properties = null;
        /// <summary>
        /// Clone of the last assigned value; in this class only SetProperties reads it.
        /// </summary>
        private SSHConnectionProperties m_OrgProperties = null;

        /// <summary>
        /// Records the last value given to ReadOnly.
        /// </summary>
        private bool m_ReadOnly = false;

        #endregion Fields

        #region Constructors (1)

        public SSHConnectionPropertiesControl()
        {
            // Creates every control, so it must run before localizing, filling the session combo
            // and hooking LostFocus, all of which use those controls.
            InitializeComponent();

            // localize text
            LocalizeControls();

            // fill putty sessions
            PuttyHelper.FillPuTTYSessionCombo(comboBoxExSession);

            // register focuslost handlers
            RegisterFocusLostHandlers(Controls);
        }

        #endregion Constructors

        #region Properties (2)

        #region Interface IPropertiesControl

        public object Properties
        {
            get
            {
                // Reads the controls first, so callers always get the values currently shown
                // rather than a stale snapshot.
                GetProperties();
                return m_Properties;
            }
            set
            {
                if (value is SSHConnectionProperties)
                {
                    // The incoming object is cloned, so edits in the controls never write back
                    // into the caller's instance; null or any other type falls back to fresh
                    // defaults.
                    m_OrgProperties = ((SSHConnectionProperties)value).Clone() as SSHConnectionProperties;
                }
                else
                {
                    m_OrgProperties = new SSHConnectionProperties();
                }

                // Only the cloned original is pushed into the controls; m_Properties is filled
                // later from the controls by GetProperties.
                SetProperties(m_OrgProperties);
            }
        }

        /// <summary>
        /// Write-only. Text boxes are set ReadOnly rather than disabled so their text stays
        /// selectable; the other inputs are disabled.
        /// </summary>
        public bool ReadOnly
        {
            set
            {
                m_ReadOnly = value;

                // disable or enable controls
                labelPort.Enabled = !value;
                // A disabled combo box is used because a ComboBox has no ReadOnly property.
                labelSession.Enabled = !value;
                checkBoxCompression.Enabled = !value;

                textBoxPort.ReadOnly = value;
                comboBoxExSession.Enabled = !value;
                textBoxLogFile.ReadOnly = value;
                checkBoxAppendLog.Enabled = !value;

                // Browse and configure buttons are disabled so their dialogs cannot rewrite text
                // boxes or the session list while the page is read-only.
                buttonXConfigure.Enabled = !value;
                buttonXBrowseLogfile.Enabled = !value;
                buttonXBrowseRemoteCommand.Enabled = !value;

                labelLogFile.Enabled = !value;
                labelRemoteCommand.Enabled = !value;
                textBoxRemoteCommand.ReadOnly = value;
                checkBoxPseudoTerminal.Enabled = !value;
            }
        }

        #endregion Interface

        #endregion Properties

        #region Methods (7)

        #region Event Handling (6)

        /// <summary>
        /// WaitForExit blocks the UI thread until the external client exits. The refill and
        /// reselect below depend on that wait. Example: "web01" is selected and the user saves a
        /// new session in the client. The refill then lists both sessions, and "web01" is selected
        /// again.
        /// </summary>
        private void buttonXConfigure_Click(object sender, EventArgs e)
        {
            var psi = new ProcessStartInfo();
            psi.FileName = PuttyClientControl.PuttyPath;

            // get selected putty session
            string session = comboBoxExSession.SelectedItem is PuttySessionComboItem item ? item.Value : null;

            // Starts the terminal client from the application folder with no arguments; the
            // selected session is only remembered so it can be reselected afterwards.
            Process process = Process.Start(psi);
                
            // wait until putty is closed
            process.WaitForExit();

            // fill combobox again, putty sessions may have changed
            PuttyHelper.FillPuTTYSessionCombo(comboBoxExSession);

            // reselect session
            PuttyHelper.SelectPuttySessionItem(comboBoxExSession, session);
        }

        /// <summary>
        /// ShowDialog is modal and its result is ignored, so the refill runs after OK and after
        /// Cancel alike.
        /// </summary>
        private void buttonXPuttyStore_Click(object sender, EventArgs e)
        {
            // get selected putty session
            string session = comboBoxExSession.SelectedItem is PuttySessionComboItem item ? item.Value : null;

            var dlg = new PuttyStoreDialog();
            dlg.ShowDialog(this);

            // fill combobox again, putty sessions may have changed
            PuttyHelper.FillPuTTYSessionCombo(comboBoxExSession);

            // reselect session
            PuttyHelper.SelectPuttySessionItem(comboBoxExSession, session);
        }

        private void buttonXBrowseLogfile_Click(object sender, EventArgs e)
        {
            var dlg = new SaveFileDialog();
            // RestoreDirectory puts the process's current directory back after the dialog closes,
            // so relative paths used elsewhere are unaffected.
            dlg.RestoreDirectory = true;
            // Restricts the dialog to .log files; the chosen path is only stored as text and no
            // file is created here.
            dlg.Filter = @"*.log|*.log";

            if (dlg.ShowDialog(this) == DialogResult.OK)
            {
                // Setting Text in code raises no LostFocus, so m_Properties picks up this path
                // only on the next focus loss or Properties read.
                textBoxLogFile.Text = dlg.FileName;
            }
        }

        /// <summary>
        /// Modal; nothing is read back from the dialog, and the session combo is not reloaded
        /// afterwards.
        /// </summary>
        private void buttonXKeyFiles_Click(object sender, EventArgs e)
        {
            var dlg = new KeyFilesDialog();
            dlg.ShowDialog(this);
        }

        private void buttonXBrowseRemoteCommand_Click(object sender, EventArgs e)
        {
            var dlg = new OpenFileDialog();
            dlg.RestoreDirectory = true;
            // Only .txt files are offered for the remote command file; the path is stored as text,
            // unchecked.
            dlg.Filter = @"*.txt|*.txt";

            if (dlg.ShowDialog(this) == DialogResult.OK)
            {
                // As with the log file, the new path reaches m_Properties only on the next focus
                // loss or Properties read.
                textBoxRemoteCommand.Text = dlg.FileName;
            }
        }

        /// <summary>
        /// Shared LostFocus handler, so the property object tracks the controls without a Save
        /// step.
        /// </summary>
        private void ValueChanged(object sender, EventArgs e)
        {
            // Sender and arguments are ignored. Every control re-reads all values, so the cost is
            // the same whichever control fired.
            GetProperties();
        }

        #endregion Event Handling

        /// <summary>
        /// Register focuslost handlers recursively on controls.
        /// </summary>
        /// <param name="controls"></param>
        private void RegisterFocusLostHandlers(Control.ControlCollection controls)
        {
            // Every control gets the handler, including labels, the layout panel and the hidden
            // check boxes. Calling this method a second time would attach ValueChanged twice.
            foreach (Control control in controls)
            {
                // Recurses before hooking the control itself, so controls nested in the table
                // layout panel also refresh the properties when they lose focus.
                RegisterFocusLostHandlers(control.Controls);

                control.LostFocus += ValueChanged;
            }
        }

        /// <summary>
        /// Replaces the designer's default texts with resource strings; the two browse buttons
        /// share one string from CloudAdminResources.
        /// </summary>
        private void LocalizeControls()
        {
            labelXGeneral.Text = Resources.Properties_General_Caption;
            labelXPutty.Text = Resources.Properties_Putty_Caption;
            labelPort.Text = Resources.Properties_Port;
            labelSession.Text = Resources.Properties_Session;
            checkBoxCompression.Text = Resources.Properties_Compression;
            labelLogFile.Text = Resources.Properties_Logfile;
            labelRemoteCommand.Text = Resources.Properties_RemoteCommand;
            checkBoxAppendLog.Text = Resources.Properties_AppendLogfile;
            labelXLogSettings.Text = Resources.Properties_Log_Caption;
            buttonXBrowseLogfile.Text = CloudAdminResources.Resources.ButtonBrowse;
            buttonXBrowseRemoteCommand.Text = CloudAdminResources.Resources.ButtonBrowse; 

            buttonXConfigure.Text = Resources.Properties_ConfigurePutty;
            buttonXPuttyStore.Text = Resources.Properties_PuttyStore;
            buttonXKeyFiles.Text = Resources.Properties_KeyFiles;
        }

        /// <summary>
        /// Copies values into the controls. The session is matched by name against the loaded combo
        /// items.
        /// </summary>
        private void SetProperties(SSHConnectionProperties props)
        {
            checkBoxCompression.Checked = props.Compression;
            // The masked box applies mask 09999 to the text. One digit is required and up to four
            // more are optional, as in 22 or 8022.
            textBoxPort.Text = props.Port;
            // The session is matched by name against the combo items, which the constructor
            // loaded.
            PuttyHelper.SelectPuttySessionItem(comboBoxExSession, props.PuTTYSession);
            textBoxLogFile.Text = props.Logfile;
            checkBoxAppendLog.Checked = props.AppendLogFile;
            textBoxRemoteCommand.Text = props.RemoteCommand;
            checkBoxPseudoTerminal.Checked = props.PseudoTerminal;
        }

        /// <summary>
        /// Copies every control value into the same object each time. The clone in m_OrgProperties
        /// is left unchanged, so the caller's original is never touched.
        /// </summary>
        private void GetProperties()
        {
            // create new props object
            if (m_Properties == null)
            {
                // Created once and then reused, so every value read returns the same instance,
                // updated in place on each focus loss.
                m_Properties = new SSHConnectionProperties();
            }

            m_Properties.Compression = checkBoxCompression.Checked;
            // The port stays text, exactly as the masked box reports it.
            m_Properties.Port = textBoxPort.Text;
            // The session combo is a drop-down list, so the selected item must be a
            // PuttySessionComboItem; with no selection the session is stored empty, as for "(None)".
            m_Properties.PuTTYSession = comboBoxExSession.SelectedItem is PuttySessionComboItem item ? item.Value : string.Empty;
            // The log path and append flag are stored independently; an empty path still keeps the
            // append flag.
            m_Properties.AppendLogFile = checkBoxAppendLog.Checked;
            m_Properties.Logfile = textBoxLogFile.Text;
            m_Properties.RemoteCommand = textBoxRemoteCommand.Text;
            m_Properties.PseudoTerminal = checkBoxPseudoTerminal.Checked;
        }
        #endregion Methods

        #region Component Designer generated code

        /// <summary>
        /// The designer leaves this null, so Dispose skips it unless something assigns a container.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxExSession;
        private DevComponents.DotNetBar.LabelX labelXPutty;
        private DevComponents.DotNetBar.LabelX labelXGeneral;
        private System.Windows.Forms.Label labelPort;
        private System.Windows.Forms.Label labelSession;
        private System.Windows.Forms.CheckBox checkBoxCompression;
        /// <summary>
        /// Its designer default text "23" is replaced whenever Properties is set.
        /// </summary>
        private System.Windows.Forms.MaskedTextBox textBoxPort;
        private DevComponents.DotNetBar.LabelX labelXLogSettings;
        private System.Windows.Forms.Label labelLogFile;
        private System.Windows.Forms.CheckBox checkBoxAppendLog;
        private System.Windows.Forms.TextBox textBoxLogFile;
        /// <summary>
        /// These six hidden check boxes each carry a Tag of the form MultiEdit: plus a setting name
        /// and sit in column 0 of the table. The tag is their only link to a setting.
        /// </summary>
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX5;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX3;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX2;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX1;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX4;
        private DevComponents.DotNetBar.ButtonX buttonXConfigure;
        private DevComponents.DotNetBar.ButtonX buttonXBrowseLogfile;
        private DevComponents.DotNetBar.ButtonX buttonXPuttyStore;
        private System.Windows.Forms.TextBox textBoxRemoteCommand;
        private System.Windows.Forms.Label labelRemoteCommand;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX6;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX7;
        private System.Windows.Forms.CheckBox checkBoxPseudoTerminal;
        private DevComponents.DotNetBar.ButtonX buttonXBrowseRemoteCommand;
        private DevComponents.DotNetBar.ButtonX buttonXKeyFiles;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // Only managed parts are disposed when disposing is true; base.Dispose releases the
            // control itself in both cases.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Lays out a table of 6 columns by 12 rows. Column widths are 25, 110, 215, the remaining
        /// space, 100 and 30. Column 0 holds the hidden boxes, column 1 the labels, columns 2–3 the
        /// inputs and column 4 the buttons. Section headers use 35-pixel rows 0, 2 and 8; most
        /// other rows are 27. Button Click handlers are wired here, while LostFocus handlers are
        /// added later by the constructor.
        /// </summary>
        private void InitializeComponent()
        {
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.buttonXKeyFiles = new DevComponents.DotNetBar.ButtonX();
            this.buttonXBrowseRemoteCommand = new DevComponents.DotNetBar.ButtonX();
            this.checkBoxPseudoTerminal = new System.Windows.Forms.CheckBox();
            this.checkBoxX7 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.textBoxRemoteCommand = new System.Windows.Forms.TextBox();
            this.labelRemoteCommand = new System.Windows.Forms.Label();
            this.checkBoxX6 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX5 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX3 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX2 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX1 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX4 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.textBoxPort = new System.Windows.Forms.MaskedTextBox();
            this.comboBoxExSession = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.labelXPutty = new DevComponents.DotNetBar.LabelX();
            this.labelXGeneral = new DevComponents.DotNetBar.LabelX();
            this.labelPort = new System.Windows.Forms.Label();
            this.labelSession = new System.Windows.Forms.Label();
            this.checkBoxCompression = new System.Windows.Forms.CheckBox();
            this.labelXLogSettings = new DevComponents.DotNetBar.LabelX();
            this.labelLogFile = new System.Windows.Forms.Label();
            this.checkBoxAppendLog = new System.Windows.Forms.CheckBox();
            this.textBoxLogFile = new System.Windows.Forms.TextBox();
            this.buttonXConfigure = new DevComponents.DotNetBar.ButtonX();
            this.buttonXPuttyStore = new DevComponents.DotNetBar.ButtonX();
            this.buttonXBrowseLogfile = new DevComponents.DotNetBar.ButtonX();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.tableLayoutPanel1.ColumnCount = 6;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 215F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.tableLayoutPanel1.Controls.Add(this.buttonXKeyFiles, 3, 7);
            this.tableLayoutPanel1.Controls.Add(this.buttonXBrowseRemoteCommand, 4, 4);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxPseudoTerminal, 1, 5);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX7, 0, 5);
            this.tableLayoutPanel1.Controls.Add(this.textBoxRemoteCommand, 2, 4);
            this.tableLayoutPanel1.Controls.Add(this.labelRemoteCommand, 1, 4);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX6, 0, 4);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX5, 0, 10);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX3, 0, 9);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX2, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX1, 0, 6);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX4, 0, 3);
            this.tableLayoutPanel1.Controls.Add(this.textBoxPort, 2, 1);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxExSession, 2, 6);
            this.tableLayoutPanel1.Controls.Add(this.labelXPutty, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.labelXGeneral, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.labelPort, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.labelSession, 1, 6);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxCompression, 1, 3);
            this.tableLayoutPanel1.Controls.Add(this.labelXLogSettings, 0, 8);
            this.tableLayoutPanel1.Controls.Add(this.labelLogFile, 1, 9);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxAppendLog, 1, 10);
            this.tableLayoutPanel1.Controls.Add(this.textBoxLogFile, 2, 9);
            this.tableLayoutPanel1.Controls.Add(this.buttonXConfigure, 4, 6);
            this.tableLayoutPanel1.Controls.Add(this.buttonXPuttyStore, 2, 7);
            this.tableLayoutPanel1.Controls.Add(this.buttonXBrowseLogfile, 4, 9);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 12;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.Size = new System.Drawing.Size(642, 411);
            this.tableLayoutPanel1.TabIndex = 0;
            // 
            // buttonXKeyFiles
            // 
            this.buttonXKeyFiles.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXKeyFiles.AutoSize = true;
            this.buttonXKeyFiles.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.buttonXKeyFiles.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXKeyFiles.Dock = System.Windows.Forms.DockStyle.Right;
            this.buttonXKeyFiles.Location = new System.Drawing.Point(448, 208);
            this.buttonXKeyFiles.Name = "buttonXKeyFiles";
            this.buttonXKeyFiles.Size = new System.Drawing.Size(61, 22);
            this.buttonXKeyFiles.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXKeyFiles.TabIndex = 18;
            this.buttonXKeyFiles.Text = "Key Files...";
            this.buttonXKeyFiles.Click += new System.EventHandler(this.buttonXKeyFiles_Click);
            // 
            // buttonXBrowseRemoteCommand
            // 
            this.buttonXBrowseRemoteCommand.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXBrowseRemoteCommand.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXBrowseRemoteCommand.Dock = System.Windows.Forms.DockStyle.Fill;
            this.buttonXBrowseRemoteCommand.Location = new System.Drawing.Point(515, 127);
            this.buttonXBrowseRemoteCommand.Name = "buttonXBrowseRemoteCommand";
            this.buttonXBrowseRemoteCommand.Size = new System.Drawing.Size(94, 21);
            this.buttonXBrowseRemoteCommand.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXBrowseRemoteCommand.TabIndex = 10;
            this.buttonXBrowseRemoteCommand.Text = "Browse...";
            this.buttonXBrowseRemoteCommand.Click += new System.EventHandler(this.buttonXBrowseRemoteCommand_Click);
            // 
            // checkBoxPseudoTerminal
            // 
            this.checkBoxPseudoTerminal.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxPseudoTerminal, 4);
            this.checkBoxPseudoTerminal.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxPseudoTerminal.Location = new System.Drawing.Point(28, 154);
            this.checkBoxPseudoTerminal.Name = "checkBoxPseudoTerminal";
            this.checkBoxPseudoTerminal.Size = new System.Drawing.Size(581, 21);
            this.checkBoxPseudoTerminal.TabIndex = 12;
            this.checkBoxPseudoTerminal.Text = "Control pseudo-terminal allocation";
            this.checkBoxPseudoTerminal.UseVisualStyleBackColor = true;
            // 
            // checkBoxX7
            // 
            this.checkBoxX7.BackColor = System.Drawing.Color.FromArgb(255, 192, 128);
            this.checkBoxX7.BackgroundStyle.Class = "";
            this.checkBoxX7.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX7.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX7.Location = new System.Drawing.Point(3, 154);
            this.checkBoxX7.Name = "checkBoxX7";
            this.checkBoxX7.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX7.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX7.TabIndex = 11;
            this.checkBoxX7.Tag = "MultiEdit:SshRemoteCommand";
            this.checkBoxX7.Visible = false;
            // 
            // textBoxRemoteCommand
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.textBoxRemoteCommand, 2);
            this.textBoxRemoteCommand.Dock = System.Windows.Forms.DockStyle.Fill;
            this.textBoxRemoteCommand.Location = new System.Drawing.Point(138, 127);
            this.textBoxRemoteCommand.Name = "textBoxRemoteCommand";
            this.textBoxRemoteCommand.Size = new System.Drawing.Size(371, 20);
            this.textBoxRemoteCommand.TabIndex = 9;
            // 
            // labelRemoteCommand
            // 
            this.labelRemoteCommand.AutoSize = true;
            this.labelRemoteCommand.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelRemoteCommand.Location = new System.Drawing.Point(28, 124);
            this.labelRemoteCommand.Name = "labelRemoteCommand";
            this.labelRemoteCommand.Size = new System.Drawing.Size(104, 27);
            this.labelRemoteCommand.TabIndex = 8;
            this.labelRemoteCommand.Text = "Remote Command";
            this.labelRemoteCommand.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // checkBoxX6
            // 
            this.checkBoxX6.BackColor = System.Drawing.Color.FromArgb(255, 192, 128);
            this.checkBoxX6.BackgroundStyle.Class = "";
            this.checkBoxX6.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX6.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX6.Location = new System.Drawing.Point(3, 127);
            this.checkBoxX6.Name = "checkBoxX6";
            this.checkBoxX6.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX6.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX6.TabIndex = 7;
            this.checkBoxX6.Tag = "MultiEdit:SshRemoteCommand";
            this.checkBoxX6.Visible = false;
            // 
            // checkBoxX5
            // 
            this.checkBoxX5.BackColor = System.Drawing.Color.FromArgb(255, 192, 128);
            this.checkBoxX5.BackgroundStyle.Class = "";
            this.checkBoxX5.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX5.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX5.Location = new System.Drawing.Point(3, 297);
            this.checkBoxX5.Name = "checkBoxX5";
            this.checkBoxX5.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX5.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX5.TabIndex = 24;
            this.checkBoxX5.Tag = "MultiEdit:SshAppendLog";
            this.checkBoxX5.Visible = false;
            // 
            // checkBoxX3
            // 
            this.checkBoxX3.BackColor = System.Drawing.Color.FromArgb(255, 192, 128);
            this.checkBoxX3.BackgroundStyle.Class = "";
            this.checkBoxX3.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX3.Location = new System.Drawing.Point(3, 270);
            this.checkBoxX3.Name = "checkBoxX3";
            this.checkBoxX3.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX3.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX3.TabIndex = 20;
            this.checkBoxX3.Tag = "MultiEdit:SshLogfile";
            this.checkBoxX3.Visible = false;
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
            this.checkBoxX2.TabIndex = 1;
            this.checkBoxX2.Tag = "MultiEdit:SshPort";
            this.checkBoxX2.Visible = false;
            // 
            // checkBoxX1
            // 
            this.checkBoxX1.BackColor = System.Drawing.Color.FromArgb(255, 192, 128);
            this.checkBoxX1.BackgroundStyle.Class = "";
            this.checkBoxX1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX1.Location = new System.Drawing.Point(3, 181);
            this.checkBoxX1.Name = "checkBoxX1";
            this.checkBoxX1.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX1.TabIndex = 13;
            this.checkBoxX1.Tag = "MultiEdit:SshSession";
            this.checkBoxX1.Visible = false;
            // 
            // checkBoxX4
            // 
            this.checkBoxX4.BackColor = System.Drawing.Color.FromArgb(255, 192, 128);
            this.checkBoxX4.BackgroundStyle.Class = "";
            this.checkBoxX4.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX4.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX4.Location = new System.Drawing.Point(3, 100);
            this.checkBoxX4.Name = "checkBoxX4";
            this.checkBoxX4.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX4.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX4.TabIndex = 5;
            this.checkBoxX4.Tag = "MultiEdit:SshCompression";
            this.checkBoxX4.Visible = false;
            // 
            // textBoxPort
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.textBoxPort, 2);
            this.textBoxPort.Dock = System.Windows.Forms.DockStyle.Fill;
            this.textBoxPort.HidePromptOnLeave = true;
            this.textBoxPort.Location = new System.Drawing.Point(138, 38);
            this.textBoxPort.Mask = "09999";
            this.textBoxPort.Name = "textBoxPort";
            this.textBoxPort.ResetOnPrompt = false;
            this.textBoxPort.ResetOnSpace = false;
            this.textBoxPort.Size = new System.Drawing.Size(371, 20);
            this.textBoxPort.TabIndex = 3;
            this.textBoxPort.Text = "23";
            // 
            // comboBoxExSession
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.comboBoxExSession, 2);
            this.comboBoxExSession.DisplayMember = "Text";
            this.comboBoxExSession.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboBoxExSession.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.comboBoxExSession.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxExSession.DropDownWidth = 300;
            this.comboBoxExSession.FormattingEnabled = true;
            this.comboBoxExSession.ItemHeight = 16;
            this.comboBoxExSession.Location = new System.Drawing.Point(138, 181);
            this.comboBoxExSession.Name = "comboBoxExSession";
            this.comboBoxExSession.Size = new System.Drawing.Size(371, 22);
            this.comboBoxExSession.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.comboBoxExSession.TabIndex = 15;
            // 
            // labelXPutty
            // 
            this.labelXPutty.BackgroundStyle.Class = "";
            this.labelXPutty.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tableLayoutPanel1.SetColumnSpan(this.labelXPutty, 5);
            this.labelXPutty.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelXPutty.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelXPutty.Location = new System.Drawing.Point(3, 65);
            this.labelXPutty.Name = "labelXPutty";
            this.labelXPutty.Size = new System.Drawing.Size(606, 29);
            this.labelXPutty.TabIndex = 4;
            this.labelXPutty.Text = "PuTTY Settings";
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
            this.labelXGeneral.Size = new System.Drawing.Size(606, 29);
            this.labelXGeneral.TabIndex = 0;
            this.labelXGeneral.Text = "General";
            // 
            // labelPort
            // 
            this.labelPort.AutoSize = true;
            this.labelPort.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelPort.Location = new System.Drawing.Point(28, 35);
            this.labelPort.Name = "labelPort";
            this.labelPort.Size = new System.Drawing.Size(104, 27);
            this.labelPort.TabIndex = 2;
            this.labelPort.Text = "Port";
            this.labelPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelSession
            // 
            this.labelSession.AutoSize = true;
            this.labelSession.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelSession.Location = new System.Drawing.Point(28, 178);
            this.labelSession.Name = "labelSession";
            this.labelSession.Size = new System.Drawing.Size(104, 27);
            this.labelSession.TabIndex = 14;
            this.labelSession.Text = "Session";
            this.labelSession.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // checkBoxCompression
            // 
            this.checkBoxCompression.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxCompression, 4);
            this.checkBoxCompression.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxCompression.Location = new System.Drawing.Point(28, 100);
            this.checkBoxCompression.Name = "checkBoxCompression";
            this.checkBoxCompression.Size = new System.Drawing.Size(581, 21);
            this.checkBoxCompression.TabIndex = 6;
            this.checkBoxCompression.Text = "Enable Compression";
            this.checkBoxCompression.UseVisualStyleBackColor = true;
            // 
            // labelXLogSettings
            // 
            this.labelXLogSettings.BackgroundStyle.Class = "";
            this.labelXLogSettings.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tableLayoutPanel1.SetColumnSpan(this.labelXLogSettings, 5);
            this.labelXLogSettings.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelXLogSettings.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelXLogSettings.Location = new System.Drawing.Point(3, 235);
            this.labelXLogSettings.Name = "labelXLogSettings";
            this.labelXLogSettings.Size = new System.Drawing.Size(606, 29);
            this.labelXLogSettings.TabIndex = 19;
            this.labelXLogSettings.Text = "Log Settings";
            // 
            // labelLogFile
            // 
            this.labelLogFile.AutoSize = true;
            this.labelLogFile.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelLogFile.Location = new System.Drawing.Point(28, 267);
            this.labelLogFile.Name = "labelLogFile";
            this.labelLogFile.Size = new System.Drawing.Size(104, 27);
            this.labelLogFile.TabIndex = 21;
            this.labelLogFile.Text = "Logfile";
            this.labelLogFile.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // checkBoxAppendLog
            // 
            this.checkBoxAppendLog.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxAppendLog, 4);
            this.checkBoxAppendLog.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxAppendLog.Location = new System.Drawing.Point(28, 297);
            this.checkBoxAppendLog.Name = "checkBoxAppendLog";
            this.checkBoxAppendLog.Size = new System.Drawing.Size(581, 21);
            this.checkBoxAppendLog.TabIndex = 25;
            this.checkBoxAppendLog.Text = "Append log file";
            this.checkBoxAppendLog.UseVisualStyleBackColor = true;
            // 
            // textBoxLogFile
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.textBoxLogFile, 2);
            this.textBoxLogFile.Dock = System.Windows.Forms.DockStyle.Fill;
            this.textBoxLogFile.Location = new System.Drawing.Point(138, 270);
            this.textBoxLogFile.Name = "textBoxLogFile";
            this.textBoxLogFile.Size = new System.Drawing.Size(371, 20);
            this.textBoxLogFile.TabIndex = 22;
            // 
            // buttonXConfigure
            // 
            this.buttonXConfigure.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXConfigure.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXConfigure.Dock = System.Windows.Forms.DockStyle.Fill;
            this.buttonXConfigure.Location = new System.Drawing.Point(515, 181);
            this.buttonXConfigure.Name = "buttonXConfigure";
            this.buttonXConfigure.Size = new System.Drawing.Size(94, 21);
            this.buttonXConfigure.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXConfigure.TabIndex = 16;
            this.buttonXConfigure.Text = "Configure...";
            this.buttonXConfigure.Click += new System.EventHandler(this.buttonXConfigure_Click);
            // 
            // buttonXPuttyStore
            // 
            this.buttonXPuttyStore.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXPuttyStore.AutoSize = true;
            this.buttonXPuttyStore.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.buttonXPuttyStore.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXPuttyStore.Dock = System.Windows.Forms.DockStyle.Left;
            this.buttonXPuttyStore.Location = new System.Drawing.Point(138, 208);
            this.buttonXPuttyStore.Name = "buttonXPuttyStore";
            this.buttonXPuttyStore.Size = new System.Drawing.Size(129, 22);
            this.buttonXPuttyStore.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXPuttyStore.TabIndex = 17;
            this.buttonXPuttyStore.Text = "Sessions in datasource...";
            this.buttonXPuttyStore.Click += new System.EventHandler(this.buttonXPuttyStore_Click);
            // 
            // buttonXBrowseLogfile
            // 
            this.buttonXBrowseLogfile.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXBrowseLogfile.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXBrowseLogfile.Dock = System.Windows.Forms.DockStyle.Fill;
            this.buttonXBrowseLogfile.Location = new System.Drawing.Point(515, 270);
            this.buttonXBrowseLogfile.Name = "buttonXBrowseLogfile";
            this.buttonXBrowseLogfile.Size = new System.Drawing.Size(94, 21);
            this.buttonXBrowseLogfile.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXBrowseLogfile.TabIndex = 23;
            this.buttonXBrowseLogfile.Text = "Browse...";
            this.buttonXBrowseLogfile.Click += new System.EventHandler(this.buttonXBrowseLogfile_Click);
            // 
            // SSHConnectionPropertiesControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoScroll = true;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "SSHConnectionPropertiesControl";
            this.Size = new System.Drawing.Size(642, 411);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);
        }

        #endregion
    }
}
