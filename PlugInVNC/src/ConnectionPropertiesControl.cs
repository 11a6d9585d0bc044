/*
 * A WinForms user control that edits the settings of a VNC connection: the port, authentication
 * mode, encoding, three on/off options, and the proxy type, address, port and credentials.
 * Assigning Properties clones the incoming object, or creates a default one, and copies its values
 * into the controls. Reading Properties, or any child control losing focus, copies the control
 * values back into that held object. The combo boxes map to enums by index. CustomizeControls
 * recomputes which controls are enabled from the read-only flag and the chosen proxy type.
 */
#region

using System;
using System.Drawing;
using System.Windows.Forms;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Helper;
using DevComponents.DotNetBar.Controls;
using PlugInVNC.DataObjects;
using PlugInVNC.Properties;

#endregion

namespace PlugInVNC.Controls
{
    public class ConnectionPropertiesControl : UserControl, IPropertiesControl
    {
        /// <summary>
        /// Null until the Properties setter runs. The setter must run before the getter is read or
        /// any control loses focus, since GetProperties writes into this object.
        /// </summary>
        private VNCConnectionProperties m_Properties;
        /// <summary>
        /// Starts false and changes only through the ReadOnly setter, which reapplies the enabled
        /// state at once.
        /// </summary>
        private bool m_ReadOnly;
        private System.ComponentModel.IContainer components;
        private TableLayoutPanel tableLayoutPanel1;
        private DevComponents.DotNetBar.LabelX labelXGeneral;
        private Label labelPort;
        private MaskedTextBox textBoxPort;
        private Label labelAuthMode;
        private Label labelEncoding;
        private CheckBox checkBoxCopyRect;
        private CheckBox checkBoxSharedConnection;
        private DevComponents.DotNetBar.LabelX labelXProxy;
        private Label labelProxyType;
        private Label labelProxyIp;
        private Label labelProxyPort;
        private Label labelCredentials;
        private TextBox textBoxProxyIp;
        private MaskedTextBox textBoxProxyPort;
        private ComboTree comboTreeCredentials;
        private ComboBoxEx comboBoxExAuthMode;
        private ComboBoxEx comboBoxExEncoding;
        private ComboBoxEx comboBoxExProxyType;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX9;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX8;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX7;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX6;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX5;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX3;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX2;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX1;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX4;
        private CheckBox checkBoxEnableAutoReconnect;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX10;

        public ConnectionPropertiesControl()
        {
            InitializeComponent();
            LocalizeControls();
            // Runs after InitializeComponent, so every designer-created control, nested ones
            // included, gets the handler.
            RegisterFocusLostHandlers(Controls);
        }

        private void RegisterFocusLostHandlers(Control.ControlCollection controls)
        {
            foreach (Control control in controls)
            {
                // Recursing first reaches the controls inside the table layout panel, which is the
                // only direct child.
                RegisterFocusLostHandlers(control.Controls);
                control.LostFocus += ValueChanged;
            }
        }

        /// <summary>
        /// Each focus loss writes all fields back, so m_Properties follows the user's edits without
        /// a separate save step.
        /// </summary>
        private void ValueChanged(object sender, EventArgs e)
        {
            GetProperties();
        }

        private void LocalizeControls()
        {
            labelXGeneral.Text = Resources.Properties_General_Caption;
            labelXProxy.Text = Resources.Properties_Proxy_Caption;

            labelPort.Text = Resources.Properties_Port;
            labelEncoding.Text = Resources.Properties_Encoding;
            labelAuthMode.Text = Resources.Properties_AuthenticationMode;
            labelProxyIp.Text = Resources.Properties_Proxy_IP;
            labelProxyType.Text = Resources.Properties_Proxy_Type;
            labelProxyPort.Text = Resources.Properties_Proxy_Port;
            labelCredentials.Text = Resources.Properties_Proxy_Credentials;

            checkBoxCopyRect.Text = Resources.Properties_CopyRect;
            checkBoxSharedConnection.Text = Resources.Properties_SharedConnection;
            checkBoxEnableAutoReconnect.Text = Resources.Properties_EnableAutoReconnect;

            // An item's position is the index cast to and from VNCEncodingTypes in SetProperties
            // and GetProperties, so the order of these additions must match the enum's values.
            comboBoxExEncoding.Items.Clear();
            comboBoxExEncoding.Items.Add(Resources.Encoding_Raw);
            comboBoxExEncoding.Items.Add(Resources.Encoding_RRE);
            comboBoxExEncoding.Items.Add(Resources.Encoding_CoRRE);
            comboBoxExEncoding.Items.Add(Resources.Encoding_Hextile);
            comboBoxExEncoding.Items.Add(Resources.Encoding_Zlib);
            comboBoxExEncoding.Items.Add(Resources.Encoding_Tight);
            comboBoxExEncoding.Items.Add(Resources.Encoding_ZlibHex);
            comboBoxExEncoding.Items.Add(Resources.Encoding_ZRLE);
            comboBoxExEncoding.Items.Add(Resources.Encoding_ULTRA);
            comboBoxExEncoding.Items.Add(Resources.Encoding_ZYWRLE);
            comboBoxExProxyType.Items.Clear();
            // Index 0 must stay the "none" entry, because CustomizeControls treats any index above
            // 0 as a selected proxy.
            comboBoxExProxyType.Items.Add(Resources.ProxyType_None);
            comboBoxExProxyType.Items.Add(Resources.ProxyType_Socks5);
            comboBoxExProxyType.Items.Add(Resources.ProxyType_HTTP);
            comboBoxExProxyType.Items.Add(Resources.ProxyType_UltraVNCRepeater);
            comboBoxExAuthMode.Items.Clear();
            comboBoxExAuthMode.Items.Add(Resources.AuthMode_VNC);
            comboBoxExAuthMode.Items.Add(Resources.AuthMode_Windows);
        }

        #region IPropertiesControl Members

        public object Properties
        {
            get
            {
                GetProperties();
                return m_Properties;
            }
            set
            {
                if (value is VNCConnectionProperties)
                {
                    // Working on a clone keeps edits off the caller's object; the getter hands
                    // back this copy.
                    m_Properties = (VNCConnectionProperties)((VNCConnectionProperties)value).Clone();
                }
                else
                {
                    // Null or any other type falls back to a default properties object.
                    m_Properties = new VNCConnectionProperties();
                }

                SetProperties();
            }
        }

        private void SetProperties()
        {
            textBoxPort.Text = m_Properties.Port;

            // The enum value is used directly as the item index. A value outside the list's range
            // makes the combo box throw ArgumentOutOfRangeException.
            comboBoxExAuthMode.SelectedIndex = (int)m_Properties.AuthenticationMode;

            comboBoxExEncoding.SelectedIndex = (int)m_Properties.Encoding;

            checkBoxCopyRect.Checked = m_Properties.CopyRect;
            checkBoxSharedConnection.Checked = m_Properties.SharedConnection;
            checkBoxEnableAutoReconnect.Checked = m_Properties.EnableAutoReconnect;

            comboBoxExProxyType.SelectedIndex = (int)m_Properties.ProxyType;
            // Called directly because SelectedIndexChanged does not fire when the index is
            // unchanged, so the proxy fields would otherwise keep a stale enabled state.
            comboBoxExProxyType_SelectedIndexChanged(null, null);
            textBoxProxyPort.Text = m_Properties.ProxyPort.ToString();
            textBoxProxyIp.Text = m_Properties.ProxyIP;
            // The credentials tree is refilled before SetItem, so the item to select exists in the
            // tree.
            ComboTreeHelper.FillWithCredentials(comboTreeCredentials);
            ComboTreeHelper.SetItem(comboTreeCredentials, m_Properties.ProxyCredentialsId);

            CustomizeControls();
        }

        private void GetProperties()
        {
            m_Properties.Port = textBoxPort.Text;
            // If nothing is selected, SelectedIndex is -1 and that value is cast into the enum
            // unchanged.
            m_Properties.AuthenticationMode = (VNCAuthenticationTypes)comboBoxExAuthMode.SelectedIndex;
            m_Properties.Encoding = (VNCEncodingTypes)comboBoxExEncoding.SelectedIndex;

            m_Properties.CopyRect = checkBoxCopyRect.Checked;
            m_Properties.SharedConnection = checkBoxSharedConnection.Checked;
            m_Properties.EnableAutoReconnect = checkBoxEnableAutoReconnect.Checked;
            m_Properties.ProxyType = (VNCProxyTypes)comboBoxExProxyType.SelectedIndex;
            int proxyPort;
            // The parse result is ignored: empty or non-numeric text stores 0, while "8080" stores
            // 8080. The "09999" mask allows at most five digits.
            int.TryParse(textBoxProxyPort.Text, out proxyPort);
            m_Properties.ProxyPort = proxyPort;
            m_Properties.ProxyIP = textBoxProxyIp.Text;
            // A selected node with a Guid Tag is required; with no selection or another Tag type
            // this line throws.
            m_Properties.ProxyCredentialsId = (Guid)comboTreeCredentials.SelectedNode.Tag;
        }

        /// <summary>
        /// Write-only: callers set it but cannot read it back.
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

        #region Event Handlers

        private void comboBoxExProxyType_SelectedIndexChanged(object sender, EventArgs e)
        {
            CustomizeControls();
        }

        #endregion

        #region Private

        private void CustomizeControls()
        {
            // For example, not read-only with index 2 gives true and enables the address, port and
            // credentials fields; index 0 gives false and disables them.
            var proxySelected = comboBoxExProxyType.SelectedIndex > 0 && !m_ReadOnly;

            labelPort.Enabled = !m_ReadOnly;
            labelAuthMode.Enabled = !m_ReadOnly;
            labelEncoding.Enabled = !m_ReadOnly;

            // The port box uses ReadOnly rather than Enabled, so its text stays selectable in
            // read-only mode.
            textBoxPort.ReadOnly = m_ReadOnly;
            comboBoxExAuthMode.Enabled = !m_ReadOnly;
            comboBoxExEncoding.Enabled = !m_ReadOnly;

            checkBoxCopyRect.Enabled = !m_ReadOnly;
            checkBoxSharedConnection.Enabled = !m_ReadOnly;
            checkBoxEnableAutoReconnect.Enabled = !m_ReadOnly;
            comboBoxExProxyType.Enabled = !m_ReadOnly;
            textBoxProxyPort.Enabled = proxySelected && !m_ReadOnly;
            textBoxProxyIp.Enabled = proxySelected && !m_ReadOnly;
            labelProxyPort.Enabled = proxySelected && !m_ReadOnly;
            labelProxyIp.Enabled = proxySelected && !m_ReadOnly;
            labelProxyType.Enabled = !m_ReadOnly;
            labelCredentials.Enabled = proxySelected && !m_ReadOnly;
            comboTreeCredentials.Enabled = proxySelected && !m_ReadOnly;
        }

        #endregion

        #region Component Designer generated code

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Only the managed components container is released here, and only on an explicit
            // dispose.
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }

        /// <summary>
        /// Lays out a four-column, thirteen-row table. Column 0 holds hidden CheckBoxX controls
        /// tagged "MultiEdit:…", one per setting row. The port box starts at "5900" and the proxy
        /// port box at "0", both masked to five digits.
        /// </summary>
        private void InitializeComponent()
        {
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.checkBoxEnableAutoReconnect = new System.Windows.Forms.CheckBox();
            this.checkBoxX10 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX9 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX8 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX7 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX6 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX5 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX3 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX2 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX1 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX4 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.labelXGeneral = new DevComponents.DotNetBar.LabelX();
            this.labelPort = new System.Windows.Forms.Label();
            this.textBoxPort = new System.Windows.Forms.MaskedTextBox();
            this.labelAuthMode = new System.Windows.Forms.Label();
            this.labelEncoding = new System.Windows.Forms.Label();
            this.checkBoxCopyRect = new System.Windows.Forms.CheckBox();
            this.checkBoxSharedConnection = new System.Windows.Forms.CheckBox();
            this.labelXProxy = new DevComponents.DotNetBar.LabelX();
            this.labelProxyType = new System.Windows.Forms.Label();
            this.labelProxyIp = new System.Windows.Forms.Label();
            this.labelProxyPort = new System.Windows.Forms.Label();
            this.labelCredentials = new System.Windows.Forms.Label();
            this.textBoxProxyIp = new System.Windows.Forms.TextBox();
            this.textBoxProxyPort = new System.Windows.Forms.MaskedTextBox();
            this.comboTreeCredentials = new DevComponents.DotNetBar.Controls.ComboTree();
            this.comboBoxExAuthMode = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.comboBoxExEncoding = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.comboBoxExProxyType = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.AutoScroll = true;
            this.tableLayoutPanel1.ColumnCount = 4;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 170F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.tableLayoutPanel1.Controls.Add(this.checkBoxEnableAutoReconnect, 1, 6);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX10, 0, 6);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX9, 0, 11);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX8, 0, 10);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX7, 0, 5);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX6, 0, 9);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX5, 0, 8);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX3, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX2, 0, 3);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX1, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX4, 0, 4);
            this.tableLayoutPanel1.Controls.Add(this.labelXGeneral, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.labelPort, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.textBoxPort, 2, 1);
            this.tableLayoutPanel1.Controls.Add(this.labelAuthMode, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.labelEncoding, 1, 3);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxCopyRect, 1, 4);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxSharedConnection, 1, 5);
            this.tableLayoutPanel1.Controls.Add(this.labelXProxy, 0, 7);
            this.tableLayoutPanel1.Controls.Add(this.labelProxyType, 1, 8);
            this.tableLayoutPanel1.Controls.Add(this.labelProxyIp, 1, 9);
            this.tableLayoutPanel1.Controls.Add(this.labelProxyPort, 1, 10);
            this.tableLayoutPanel1.Controls.Add(this.labelCredentials, 1, 11);
            this.tableLayoutPanel1.Controls.Add(this.textBoxProxyIp, 2, 9);
            this.tableLayoutPanel1.Controls.Add(this.textBoxProxyPort, 2, 10);
            this.tableLayoutPanel1.Controls.Add(this.comboTreeCredentials, 2, 11);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxExAuthMode, 2, 2);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxExEncoding, 2, 3);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxExProxyType, 2, 8);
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
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 17F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(642, 411);
            this.tableLayoutPanel1.TabIndex = 0;
            // 
            // checkBoxEnableAutoReconnect
            // 
            this.checkBoxEnableAutoReconnect.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxEnableAutoReconnect, 2);
            this.checkBoxEnableAutoReconnect.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxEnableAutoReconnect.Location = new System.Drawing.Point(28, 173);
            this.checkBoxEnableAutoReconnect.Name = "checkBoxEnableAutoReconnect";
            this.checkBoxEnableAutoReconnect.Size = new System.Drawing.Size(581, 21);
            this.checkBoxEnableAutoReconnect.TabIndex = 15;
            this.checkBoxEnableAutoReconnect.Text = "Enable auto reconnect";
            this.checkBoxEnableAutoReconnect.UseVisualStyleBackColor = true;
            // 
            // checkBoxX10
            // 
            this.checkBoxX10.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            // 
            // 
            // 
            this.checkBoxX10.BackgroundStyle.Class = "";
            this.checkBoxX10.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX10.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX10.Location = new System.Drawing.Point(3, 173);
            this.checkBoxX10.Name = "checkBoxX10";
            this.checkBoxX10.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX10.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX10.TabIndex = 14;
            this.checkBoxX10.Tag = "MultiEdit:VncEnableAutoReconnect";
            this.checkBoxX10.Visible = false;
            // 
            // checkBoxX9
            // 
            this.checkBoxX9.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            // 
            // 
            // 
            this.checkBoxX9.BackgroundStyle.Class = "";
            this.checkBoxX9.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX9.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX9.Location = new System.Drawing.Point(3, 316);
            this.checkBoxX9.Name = "checkBoxX9";
            this.checkBoxX9.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX9.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX9.TabIndex = 26;
            this.checkBoxX9.Tag = "MultiEdit:VncProxyCredentials";
            this.checkBoxX9.Visible = false;
            // 
            // checkBoxX8
            // 
            this.checkBoxX8.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            // 
            // 
            // 
            this.checkBoxX8.BackgroundStyle.Class = "";
            this.checkBoxX8.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX8.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX8.Location = new System.Drawing.Point(3, 289);
            this.checkBoxX8.Name = "checkBoxX8";
            this.checkBoxX8.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX8.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX8.TabIndex = 23;
            this.checkBoxX8.Tag = "MultiEdit:VncProxyPort";
            this.checkBoxX8.Visible = false;
            // 
            // checkBoxX7
            // 
            this.checkBoxX7.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            // 
            // 
            // 
            this.checkBoxX7.BackgroundStyle.Class = "";
            this.checkBoxX7.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX7.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX7.Location = new System.Drawing.Point(3, 146);
            this.checkBoxX7.Name = "checkBoxX7";
            this.checkBoxX7.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX7.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX7.TabIndex = 12;
            this.checkBoxX7.Tag = "MultiEdit:VncSharedConnection";
            this.checkBoxX7.Visible = false;
            // 
            // checkBoxX6
            // 
            this.checkBoxX6.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            // 
            // 
            // 
            this.checkBoxX6.BackgroundStyle.Class = "";
            this.checkBoxX6.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX6.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX6.Location = new System.Drawing.Point(3, 262);
            this.checkBoxX6.Name = "checkBoxX6";
            this.checkBoxX6.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX6.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX6.TabIndex = 20;
            this.checkBoxX6.Tag = "MultiEdit:VncProxyIpAddress";
            this.checkBoxX6.Visible = false;
            // 
            // checkBoxX5
            // 
            this.checkBoxX5.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            // 
            // 
            // 
            this.checkBoxX5.BackgroundStyle.Class = "";
            this.checkBoxX5.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX5.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX5.Location = new System.Drawing.Point(3, 235);
            this.checkBoxX5.Name = "checkBoxX5";
            this.checkBoxX5.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX5.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX5.TabIndex = 17;
            this.checkBoxX5.Tag = "MultiEdit:VncProxyType";
            this.checkBoxX5.Visible = false;
            // 
            // checkBoxX3
            // 
            this.checkBoxX3.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            // 
            // 
            // 
            this.checkBoxX3.BackgroundStyle.Class = "";
            this.checkBoxX3.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX3.Location = new System.Drawing.Point(3, 38);
            this.checkBoxX3.Name = "checkBoxX3";
            this.checkBoxX3.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX3.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX3.TabIndex = 1;
            this.checkBoxX3.Tag = "MultiEdit:VncPort";
            this.checkBoxX3.Visible = false;
            // 
            // checkBoxX2
            // 
            this.checkBoxX2.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            // 
            // 
            // 
            this.checkBoxX2.BackgroundStyle.Class = "";
            this.checkBoxX2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX2.Location = new System.Drawing.Point(3, 92);
            this.checkBoxX2.Name = "checkBoxX2";
            this.checkBoxX2.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX2.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX2.TabIndex = 7;
            this.checkBoxX2.Tag = "MultiEdit:VncEncoding";
            this.checkBoxX2.Visible = false;
            // 
            // checkBoxX1
            // 
            this.checkBoxX1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            // 
            // 
            // 
            this.checkBoxX1.BackgroundStyle.Class = "";
            this.checkBoxX1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX1.Location = new System.Drawing.Point(3, 65);
            this.checkBoxX1.Name = "checkBoxX1";
            this.checkBoxX1.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX1.TabIndex = 4;
            this.checkBoxX1.Tag = "MultiEdit:VncAuthentication";
            this.checkBoxX1.Visible = false;
            // 
            // checkBoxX4
            // 
            this.checkBoxX4.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            // 
            // 
            // 
            this.checkBoxX4.BackgroundStyle.Class = "";
            this.checkBoxX4.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX4.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX4.Location = new System.Drawing.Point(3, 119);
            this.checkBoxX4.Name = "checkBoxX4";
            this.checkBoxX4.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX4.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX4.TabIndex = 10;
            this.checkBoxX4.Tag = "MultiEdit:VncCopyRect";
            this.checkBoxX4.Visible = false;
            // 
            // labelXGeneral
            // 
            // 
            // 
            // 
            this.labelXGeneral.BackgroundStyle.Class = "";
            this.labelXGeneral.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tableLayoutPanel1.SetColumnSpan(this.labelXGeneral, 3);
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
            this.labelPort.Size = new System.Drawing.Size(164, 27);
            this.labelPort.TabIndex = 2;
            this.labelPort.Text = "Port:";
            this.labelPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // textBoxPort
            // 
            this.textBoxPort.Dock = System.Windows.Forms.DockStyle.Fill;
            this.textBoxPort.HidePromptOnLeave = true;
            this.textBoxPort.Location = new System.Drawing.Point(198, 38);
            this.textBoxPort.Mask = "09999";
            this.textBoxPort.Name = "textBoxPort";
            this.textBoxPort.ResetOnPrompt = false;
            this.textBoxPort.ResetOnSpace = false;
            this.textBoxPort.Size = new System.Drawing.Size(411, 20);
            this.textBoxPort.TabIndex = 3;
            this.textBoxPort.Text = "5900";
            // 
            // labelAuthMode
            // 
            this.labelAuthMode.AutoSize = true;
            this.labelAuthMode.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelAuthMode.Location = new System.Drawing.Point(28, 62);
            this.labelAuthMode.Name = "labelAuthMode";
            this.labelAuthMode.Size = new System.Drawing.Size(164, 27);
            this.labelAuthMode.TabIndex = 5;
            this.labelAuthMode.Text = "Authentication mode:";
            this.labelAuthMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelEncoding
            // 
            this.labelEncoding.AutoSize = true;
            this.labelEncoding.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelEncoding.Location = new System.Drawing.Point(28, 89);
            this.labelEncoding.Name = "labelEncoding";
            this.labelEncoding.Size = new System.Drawing.Size(164, 27);
            this.labelEncoding.TabIndex = 8;
            this.labelEncoding.Text = "Encoding:";
            this.labelEncoding.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // checkBoxCopyRect
            // 
            this.checkBoxCopyRect.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxCopyRect, 2);
            this.checkBoxCopyRect.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxCopyRect.Location = new System.Drawing.Point(28, 119);
            this.checkBoxCopyRect.Name = "checkBoxCopyRect";
            this.checkBoxCopyRect.Size = new System.Drawing.Size(581, 21);
            this.checkBoxCopyRect.TabIndex = 11;
            this.checkBoxCopyRect.Text = "Use CopyRect encoding";
            this.checkBoxCopyRect.UseVisualStyleBackColor = true;
            // 
            // checkBoxSharedConnection
            // 
            this.checkBoxSharedConnection.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxSharedConnection, 2);
            this.checkBoxSharedConnection.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxSharedConnection.Location = new System.Drawing.Point(28, 146);
            this.checkBoxSharedConnection.Name = "checkBoxSharedConnection";
            this.checkBoxSharedConnection.Size = new System.Drawing.Size(581, 21);
            this.checkBoxSharedConnection.TabIndex = 13;
            this.checkBoxSharedConnection.Text = "Shared connection";
            this.checkBoxSharedConnection.UseVisualStyleBackColor = true;
            // 
            // labelXProxy
            // 
            // 
            // 
            // 
            this.labelXProxy.BackgroundStyle.Class = "";
            this.labelXProxy.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tableLayoutPanel1.SetColumnSpan(this.labelXProxy, 3);
            this.labelXProxy.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelXProxy.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelXProxy.Location = new System.Drawing.Point(3, 200);
            this.labelXProxy.Name = "labelXProxy";
            this.labelXProxy.Size = new System.Drawing.Size(606, 29);
            this.labelXProxy.TabIndex = 16;
            this.labelXProxy.Text = "Proxy";
            // 
            // labelProxyType
            // 
            this.labelProxyType.AutoSize = true;
            this.labelProxyType.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelProxyType.Location = new System.Drawing.Point(28, 232);
            this.labelProxyType.Name = "labelProxyType";
            this.labelProxyType.Size = new System.Drawing.Size(164, 27);
            this.labelProxyType.TabIndex = 18;
            this.labelProxyType.Text = "Type:";
            this.labelProxyType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelProxyIp
            // 
            this.labelProxyIp.AutoSize = true;
            this.labelProxyIp.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelProxyIp.Location = new System.Drawing.Point(28, 259);
            this.labelProxyIp.Name = "labelProxyIp";
            this.labelProxyIp.Size = new System.Drawing.Size(164, 27);
            this.labelProxyIp.TabIndex = 21;
            this.labelProxyIp.Text = "IP Address:";
            this.labelProxyIp.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelProxyPort
            // 
            this.labelProxyPort.AutoSize = true;
            this.labelProxyPort.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelProxyPort.Location = new System.Drawing.Point(28, 286);
            this.labelProxyPort.Name = "labelProxyPort";
            this.labelProxyPort.Size = new System.Drawing.Size(164, 27);
            this.labelProxyPort.TabIndex = 24;
            this.labelProxyPort.Text = "Port:";
            this.labelProxyPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelCredentials
            // 
            this.labelCredentials.AutoSize = true;
            this.labelCredentials.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelCredentials.Location = new System.Drawing.Point(28, 313);
            this.labelCredentials.Name = "labelCredentials";
            this.labelCredentials.Size = new System.Drawing.Size(164, 27);
            this.labelCredentials.TabIndex = 27;
            this.labelCredentials.Text = "Credentials:";
            this.labelCredentials.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // textBoxProxyIp
            // 
            this.textBoxProxyIp.Dock = System.Windows.Forms.DockStyle.Fill;
            this.textBoxProxyIp.Location = new System.Drawing.Point(198, 262);
            this.textBoxProxyIp.Name = "textBoxProxyIp";
            this.textBoxProxyIp.Size = new System.Drawing.Size(411, 20);
            this.textBoxProxyIp.TabIndex = 22;
            // 
            // textBoxProxyPort
            // 
            this.textBoxProxyPort.Dock = System.Windows.Forms.DockStyle.Fill;
            this.textBoxProxyPort.HidePromptOnLeave = true;
            this.textBoxProxyPort.Location = new System.Drawing.Point(198, 289);
            this.textBoxProxyPort.Mask = "09999";
            this.textBoxProxyPort.Name = "textBoxProxyPort";
            this.textBoxProxyPort.ResetOnPrompt = false;
            this.textBoxProxyPort.ResetOnSpace = false;
            this.textBoxProxyPort.Size = new System.Drawing.Size(411, 20);
            this.textBoxProxyPort.TabIndex = 25;
            this.textBoxProxyPort.Text = "0";
            // 
            // comboTreeCredentials
            // 
            this.comboTreeCredentials.BackColor = System.Drawing.SystemColors.Window;
            // 
            // 
            // 
            this.comboTreeCredentials.BackgroundStyle.Class = "TextBoxBorder";
            this.comboTreeCredentials.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.comboTreeCredentials.ButtonDropDown.Visible = true;
            this.comboTreeCredentials.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboTreeCredentials.LicenseKey = "YOUR-DOTNETBAR-LICENSE-KEY";
            this.comboTreeCredentials.Location = new System.Drawing.Point(198, 316);
            this.comboTreeCredentials.Name = "comboTreeCredentials";
            this.comboTreeCredentials.Size = new System.Drawing.Size(411, 21);
            this.comboTreeCredentials.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.comboTreeCredentials.TabIndex = 28;
            // 
            // comboBoxExAuthMode
            // 
            this.comboBoxExAuthMode.DisplayMember = "Text";
            this.comboBoxExAuthMode.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboBoxExAuthMode.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.comboBoxExAuthMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxExAuthMode.FormattingEnabled = true;
            this.comboBoxExAuthMode.ItemHeight = 14;
            this.comboBoxExAuthMode.Location = new System.Drawing.Point(198, 65);
            this.comboBoxExAuthMode.Name = "comboBoxExAuthMode";
            this.comboBoxExAuthMode.Size = new System.Drawing.Size(411, 20);
            this.comboBoxExAuthMode.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.comboBoxExAuthMode.TabIndex = 6;
            // 
            // comboBoxExEncoding
            // 
            this.comboBoxExEncoding.DisplayMember = "Text";
            this.comboBoxExEncoding.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboBoxExEncoding.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.comboBoxExEncoding.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxExEncoding.FormattingEnabled = true;
            this.comboBoxExEncoding.ItemHeight = 14;
            this.comboBoxExEncoding.Location = new System.Drawing.Point(198, 92);
            this.comboBoxExEncoding.Name = "comboBoxExEncoding";
            this.comboBoxExEncoding.Size = new System.Drawing.Size(411, 20);
            this.comboBoxExEncoding.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.comboBoxExEncoding.TabIndex = 9;
            // 
            // comboBoxExProxyType
            // 
            this.comboBoxExProxyType.DisplayMember = "Text";
            this.comboBoxExProxyType.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboBoxExProxyType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.comboBoxExProxyType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxExProxyType.FormattingEnabled = true;
            this.comboBoxExProxyType.ItemHeight = 14;
            this.comboBoxExProxyType.Location = new System.Drawing.Point(198, 235);
            this.comboBoxExProxyType.Name = "comboBoxExProxyType";
            this.comboBoxExProxyType.Size = new System.Drawing.Size(411, 20);
            this.comboBoxExProxyType.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.comboBoxExProxyType.TabIndex = 19;
            this.comboBoxExProxyType.SelectedIndexChanged += new System.EventHandler(this.comboBoxExProxyType_SelectedIndexChanged);
            // 
            // ConnectionPropertiesControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "ConnectionPropertiesControl";
            this.Size = new System.Drawing.Size(642, 411);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion
    }
}
