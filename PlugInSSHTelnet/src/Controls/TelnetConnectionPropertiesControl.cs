/*
 * A property page that edits a Telnet connection's port and PuTTY session. The setter fills the
 * controls from a clone of the given properties, or from defaults. GetProperties builds the
 * returned object back from the controls, both when Properties is read and whenever any control
 * loses focus.
 */
using System;
using System.Windows.Forms;
using PlugInSSHTelnet.DataObjects;
using PlugInSSHTelnet.Helper;
using PlugInSSHTelnet.Properties;
using CloudAdminAPI.Interfaces;

namespace PlugInSSHTelnet.Controls
{
    /// <summary>
    /// Property page for a Telnet connection: port and PuTTY session. Like the SSH page it works
    /// on a clone of the assigned properties and reads the controls back on focus loss and on
    /// every read of Properties.
    /// </summary>
    public class TelnetConnectionPropertiesControl : UserControl, IPropertiesControl
    {
        /// <summary>
        /// Created lazily by GetProperties and filled only from the controls.
        /// </summary>
        private TelnetConnectionProperties m_Properties = null;

        public TelnetConnectionPropertiesControl()
        {
            InitializeComponent();

            labelXGeneral.Text = Resources.Properties_General_Caption;
            labelPort.Text = Resources.Properties_Port;
            labelXPutty.Text = Resources.Properties_Putty_Caption;
            labelSession.Text = Resources.Properties_Session;

            // The session combo is filled before any Properties assignment, so that
            // SelectPuttySessionItem has items to match.
            PuttyHelper.FillPuTTYSessionCombo(comboBoxExSession);

            // The form's only direct child is the layout panel, so handlers are attached
            // recursively to reach the text box and combo inside it.
            RegisterFocusLostHandlers(Controls);
        }

        public object Properties
        {
            get
            {
                GetProperties();
                return m_Properties;
            }
            set
            {
                // A null value or a value of any other type falls back to a new
                // TelnetConnectionProperties, so the page shows defaults.
                TelnetConnectionProperties props = value is TelnetConnectionProperties
                    ? (TelnetConnectionProperties)((TelnetConnectionProperties)value).Clone()
                    : new TelnetConnectionProperties();
                textBoxPort.Text = props.Port;
                PuttyHelper.SelectPuttySessionItem(comboBoxExSession, props.PuTTYSession);
            }
        }

        public bool ReadOnly
        {
            set
            {
                // The hidden MultiEdit check boxes are left unchanged by ReadOnly.
                labelPort.Enabled = !value;
                labelSession.Enabled = !value;
                textBoxPort.ReadOnly = value;
                comboBoxExSession.Enabled = !value;
            }
        }

        private void ValueChanged(object sender, EventArgs e)
        {
            GetProperties();
        }

        private void RegisterFocusLostHandlers(Control.ControlCollection controls)
        {
            foreach (Control control in controls)
            {
                RegisterFocusLostHandlers(control.Controls);
                control.LostFocus += ValueChanged;
            }
        }

        private void GetProperties()
        {
            if (m_Properties == null)
                m_Properties = new TelnetConnectionProperties();
            m_Properties.Port = textBoxPort.Text;
            // Any selection that is not a PuttySessionComboItem stores an empty session, and
            // GetArguments then leaves out -load.
            m_Properties.PuTTYSession = comboBoxExSession.SelectedItem is PuttySessionComboItem item ? item.Value : string.Empty;
        }

        #region Component Designer generated code

        private TableLayoutPanel tableLayoutPanel1;
        private DevComponents.DotNetBar.LabelX labelXGeneral;
        private DevComponents.DotNetBar.LabelX labelXPutty;
        private Label labelPort;
        private Label labelSession;
        /// <summary>
        /// The mask "09999" needs one digit and allows four more, so "23" and "2323" are both
        /// accepted.
        /// </summary>
        private MaskedTextBox textBoxPort;
        private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxExSession;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxXPort;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxXSession;

        private void InitializeComponent()
        {
            this.tableLayoutPanel1 = new TableLayoutPanel();
            this.labelXGeneral = new DevComponents.DotNetBar.LabelX();
            this.labelXPutty = new DevComponents.DotNetBar.LabelX();
            this.labelPort = new Label();
            this.labelSession = new Label();
            this.textBoxPort = new MaskedTextBox();
            this.comboBoxExSession = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.checkBoxXPort = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxXSession = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 3;
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 25F));
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 110F));
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.tableLayoutPanel1.Controls.Add(this.labelXGeneral, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxXPort, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.labelPort, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.textBoxPort, 2, 1);
            this.tableLayoutPanel1.Controls.Add(this.labelXPutty, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxXSession, 0, 3);
            this.tableLayoutPanel1.Controls.Add(this.labelSession, 1, 3);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxExSession, 2, 3);
            this.tableLayoutPanel1.Dock = DockStyle.Fill;
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 5;
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 35F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 35F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.tableLayoutPanel1.TabIndex = 0;
            // 
            // labelXGeneral
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.labelXGeneral, 3);
            this.labelXGeneral.Dock = DockStyle.Fill;
            this.labelXGeneral.Font = new System.Drawing.Font("Tahoma", 9.75F);
            this.labelXGeneral.Name = "labelXGeneral";
            this.labelXGeneral.TabIndex = 0;
            this.labelXGeneral.Text = "General";
            // 
            // checkBoxXPort
            // 
            this.checkBoxXPort.BackColor = System.Drawing.Color.FromArgb(255, 192, 128);
            this.checkBoxXPort.Dock = DockStyle.Fill;
            this.checkBoxXPort.Name = "checkBoxXPort";
            this.checkBoxXPort.TabIndex = 1;
            this.checkBoxXPort.Tag = "MultiEdit:TelnetPort";
            this.checkBoxXPort.Visible = false;
            // 
            // labelPort
            // 
            this.labelPort.Dock = DockStyle.Fill;
            this.labelPort.Name = "labelPort";
            this.labelPort.TabIndex = 2;
            this.labelPort.Text = "Port";
            this.labelPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // textBoxPort
            // 
            this.textBoxPort.Dock = DockStyle.Fill;
            this.textBoxPort.HidePromptOnLeave = true;
            this.textBoxPort.Mask = "09999";
            this.textBoxPort.Name = "textBoxPort";
            this.textBoxPort.ResetOnPrompt = false;
            this.textBoxPort.ResetOnSpace = false;
            this.textBoxPort.TabIndex = 3;
            // 
            // labelXPutty
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.labelXPutty, 3);
            this.labelXPutty.Dock = DockStyle.Fill;
            this.labelXPutty.Font = new System.Drawing.Font("Tahoma", 9.75F);
            this.labelXPutty.Name = "labelXPutty";
            this.labelXPutty.TabIndex = 4;
            this.labelXPutty.Text = "PuTTY Settings";
            // 
            // checkBoxXSession
            // 
            this.checkBoxXSession.BackColor = System.Drawing.Color.FromArgb(255, 192, 128);
            this.checkBoxXSession.Dock = DockStyle.Fill;
            this.checkBoxXSession.Name = "checkBoxXSession";
            this.checkBoxXSession.TabIndex = 5;
            this.checkBoxXSession.Tag = "MultiEdit:TelnetSession";
            this.checkBoxXSession.Visible = false;
            // 
            // labelSession
            // 
            this.labelSession.Dock = DockStyle.Fill;
            this.labelSession.Name = "labelSession";
            this.labelSession.TabIndex = 6;
            this.labelSession.Text = "Session";
            this.labelSession.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // comboBoxExSession
            // 
            this.comboBoxExSession.Dock = DockStyle.Fill;
            this.comboBoxExSession.DropDownStyle = ComboBoxStyle.DropDownList;
            this.comboBoxExSession.FormattingEnabled = true;
            this.comboBoxExSession.Name = "comboBoxExSession";
            this.comboBoxExSession.TabIndex = 7;
            // 
            // TelnetConnectionPropertiesControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.AutoScroll = true;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "TelnetConnectionPropertiesControl";
            this.Size = new System.Drawing.Size(642, 411);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion
    }
}
