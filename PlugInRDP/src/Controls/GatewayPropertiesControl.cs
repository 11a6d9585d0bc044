/*
 * Edits an RDPGatewayProperties object. Three radio buttons pick the usage type, and the remaining
 * fields describe the gateway to use. The setter stores a clone, or defaults, and SetProperties
 * fills the controls, including the credential tree, then runs CustomizeControls.
 * CustomizeControls works out which fields are enabled from the selected radio button, the
 * credentials check box and m_ReadOnly. It runs again whenever either of those controls changes
 * and whenever ReadOnly is set. The getter copies the controls back into the same m_Properties
 * object and returns it.
 */
using System;
using System.Windows.Forms;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Helper;
using CommonUIHelper.KeyValue;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;
using PlugInRDP.DataObjects;
using PlugInRDP.Properties;

namespace PlugInRDP.Controls
{
    /// <summary>Page of the RD Gateway: whether and which gateway is used, its logon method, profile and credentials.</summary>
    public class GatewayPropertiesControl : UserControl, IPropertiesControl
    {
        /// <summary>
        /// Null until the setter or the getter assigns it. GetProperties writes into whatever
        /// object this field holds.
        /// </summary>
        private RDPGatewayProperties m_Properties;
        /// <summary>
        /// Kept because CustomizeControls also runs from the CheckedChanged handlers after ReadOnly
        /// was set. Without this flag, toggling a control on a read-only page would enable its
        /// dependent fields again.
        /// </summary>
        private bool m_ReadOnly;
        private LabelX labelXCaption;
        private RadioButton radioButtonAutoDetect;
        private RadioButton radioButtonUseThese;
        private RadioButton radioButtonDoNotUse;
        private Label labelServername;
        private TextBox textBoxServername;
        private Label labelLogonMethod;
        private ComboBoxEx comboBoxExLogonMethod;
        private CheckBox checkBoxBypass;
        private Label labelProfileMethod;
        private ComboBoxEx comboBoxExProfileMethod;
        private CheckBox checkBoxUseConnectionCredentials;
        private Label labelCredentials;
        private ComboTree comboTreeCredentials;

        /// <summary>
        /// LocalizeControls fills combos that InitializeComponent creates, so the calls must stay
        /// in this order.
        /// </summary>
        public GatewayPropertiesControl()
        {
            InitializeComponent();
            LocalizeControls();
        }

        /// <summary>
        /// Only radioButtonUseThese and the credentials check box get handlers, because
        /// CustomizeControls reads only those two controls (plus m_ReadOnly).
        /// </summary>
        private void InitializeComponent()
        {
            TableLayoutPanel table = PropertyPageLayout.CreateTable(this);
            labelXCaption = PropertyPageLayout.AddCaption(table);
            PropertyPageLayout.AddRow(table, "RdpGatewayUsage", radioButtonAutoDetect = new RadioButton(), null);
            PropertyPageLayout.AddRow(table, null, radioButtonUseThese = new RadioButton(), null);
            PropertyPageLayout.AddRow(table, "RdpGatewayServer", labelServername = new Label(), textBoxServername = new TextBox());
            PropertyPageLayout.AddRow(table, "RdpGatewayLogon", labelLogonMethod = new Label(), comboBoxExLogonMethod = PropertyPageLayout.CreateCombo());
            PropertyPageLayout.AddRow(table, "RdpGatewayBypass", checkBoxBypass = new CheckBox(), null);
            PropertyPageLayout.AddRow(table, "RdpGatewayProfile", labelProfileMethod = new Label(), comboBoxExProfileMethod = PropertyPageLayout.CreateCombo());
            PropertyPageLayout.AddRow(table, "RdpGatewayUseConnectionCredentials", checkBoxUseConnectionCredentials = new CheckBox(), null);
            PropertyPageLayout.AddRow(table, "RdpGatewayCredentials", labelCredentials = new Label(), comboTreeCredentials = new ComboTree());
            PropertyPageLayout.AddRow(table, null, radioButtonDoNotUse = new RadioButton(), null);
            radioButtonUseThese.CheckedChanged += (s, e) => CustomizeControls();
            checkBoxUseConnectionCredentials.CheckedChanged += (s, e) => CustomizeControls();
            Name = "GatewayPropertiesControl";
        }

        private void LocalizeControls()
        {
            labelXCaption.Text = Resources.Properties_RDG_Caption;
            radioButtonAutoDetect.Text = Resources.Properties_RDG_AutoDetect;
            radioButtonUseThese.Text = Resources.Properties_RDG_UseThese;
            radioButtonDoNotUse.Text = Resources.Properties_RDG_DoNotUse;
            labelServername.Text = Resources.Properties_RDG_Servername;
            labelLogonMethod.Text = Resources.Properties_RDG_LogonMethod;
            checkBoxBypass.Text = Resources.Properties_RDG_ByPassLocalAddresses;
            labelProfileMethod.Text = Resources.Properties_RDG_ProfileMethod;
            checkBoxUseConnectionCredentials.Text = Resources.Properties_RDG_UseConnectionCredentials;
            labelCredentials.Text = Resources.Properties_RDG_Credentials;

            // Clearing keeps a repeated call from adding the entries twice. Each key is the enum
            // value cast to int, and SetProperties and GetProperties convert back the same way.
            comboBoxExLogonMethod.Items.Clear();
            comboBoxExLogonMethod.Items.Add(new KeyValueIntString((int)RDGatewayLogonTypes.UsernamePassword, Resources.LogonMethod_UsernamePassword));
            comboBoxExLogonMethod.Items.Add(new KeyValueIntString((int)RDGatewayLogonTypes.SmartCard, Resources.LogonMethod_Smartcard));
            comboBoxExLogonMethod.Items.Add(new KeyValueIntString((int)RDGatewayLogonTypes.Auto, Resources.LogonMethod_Automatic));
            comboBoxExProfileMethod.Items.Clear();
            comboBoxExProfileMethod.Items.Add(new KeyValueIntString((int)RDGatewayProfileMethodTypes.Default, Resources.Properties_RDG_ProfileMethod_Default));
            comboBoxExProfileMethod.Items.Add(new KeyValueIntString((int)RDGatewayProfileMethodTypes.Explicit, Resources.Properties_RDG_ProfileMethod_Explicit));
        }

        /// <summary>The getter re-reads the controls; the setter works on a clone, or on defaults for anything else.</summary>
        public object Properties
        {
            get
            {
                GetProperties();
                return m_Properties;
            }
            set
            {
                // The is test is false for null, so null also yields a new default object, and
                // SetProperties never dereferences null.
                m_Properties = value is RDPGatewayProperties ? (RDPGatewayProperties)((RDPGatewayProperties)value).Clone() : new RDPGatewayProperties();
                SetProperties();
            }
        }

        public bool ReadOnly
        {
            set
            {
                // Stored before CustomizeControls runs, which reads it.
                m_ReadOnly = value;
                PropertyPageLayout.SetReadOnly(this, value);
                // Runs last, so its Enabled values are the final state for the fields it covers,
                // whatever the step before set for them.
                CustomizeControls();
            }
        }

        /// <summary>The gateway fields apply only to "use these settings"; stored credentials only when the connection's are not used.</summary>
        private void CustomizeControls()
        {
            // Example: with "use these" selected, an editable page and connection credentials
            // checked, useThese is true. Every gateway field is then enabled except the
            // credentials label and tree. On a read-only page every field here is disabled.
            bool useThese = radioButtonUseThese.Checked && !m_ReadOnly;
            labelServername.Enabled = useThese;
            textBoxServername.Enabled = useThese;
            labelLogonMethod.Enabled = useThese;
            comboBoxExLogonMethod.Enabled = useThese;
            checkBoxBypass.Enabled = useThese;
            labelProfileMethod.Enabled = useThese;
            comboBoxExProfileMethod.Enabled = useThese;
            checkBoxUseConnectionCredentials.Enabled = useThese;
            labelCredentials.Enabled = useThese && !checkBoxUseConnectionCredentials.Checked;
            comboTreeCredentials.Enabled = useThese && !checkBoxUseConnectionCredentials.Checked;
        }

        private void SetProperties()
        {
            // Exactly one button is checked when UsageType is one of the three values. For any
            // other value none is checked, and GetProperties will then store DoNotUse.
            radioButtonAutoDetect.Checked = m_Properties.UsageType == RDPGatewayProperties.RDGatewayUsageTypes.AutoDetect;
            radioButtonUseThese.Checked = m_Properties.UsageType == RDPGatewayProperties.RDGatewayUsageTypes.UseThese;
            radioButtonDoNotUse.Checked = m_Properties.UsageType == RDPGatewayProperties.RDGatewayUsageTypes.DoNotUse;
            textBoxServername.Text = m_Properties.Servername;
            KeyValueComboHelper.SetComboIndexKeyString(comboBoxExLogonMethod, (int)m_Properties.LogonType);
            checkBoxBypass.Checked = m_Properties.BypassRDG;
            KeyValueComboHelper.SetComboIndexKeyString(comboBoxExProfileMethod, (int)m_Properties.ProfileMethod);
            checkBoxUseConnectionCredentials.Checked = m_Properties.UseConnectionCredentials;
            // The tree is filled first so that the node of the stored id exists to be selected.
            ComboTreeHelper.FillWithCredentials(comboTreeCredentials);
            ComboTreeHelper.SetItem(comboTreeCredentials, m_Properties.CredentialsId);
            // Needed because setting Checked to its current value raises no CheckedChanged, so the
            // enabled state would otherwise stay as it was before loading.
            CustomizeControls();
        }

        private void GetProperties()
        {
            if (m_Properties == null)
            {
                m_Properties = new RDPGatewayProperties();
            }
            // UseThese wins, then AutoDetect. DoNotUse is stored when neither is checked,
            // including when no button is checked at all.
            m_Properties.UsageType = radioButtonUseThese.Checked ? RDPGatewayProperties.RDGatewayUsageTypes.UseThese
                : radioButtonAutoDetect.Checked ? RDPGatewayProperties.RDGatewayUsageTypes.AutoDetect
                : RDPGatewayProperties.RDGatewayUsageTypes.DoNotUse;
            m_Properties.Servername = textBoxServername.Text;
            // With no selection, LogonType keeps its previous value. The same holds for
            // ProfileMethod below.
            if (comboBoxExLogonMethod.SelectedItem != null)
            {
                m_Properties.LogonType = (RDGatewayLogonTypes)((KeyValueIntString)comboBoxExLogonMethod.SelectedItem).Key;
            }
            m_Properties.BypassRDG = checkBoxBypass.Checked;
            if (comboBoxExProfileMethod.SelectedItem != null)
            {
                m_Properties.ProfileMethod = (RDGatewayProfileMethodTypes)((KeyValueIntString)comboBoxExProfileMethod.SelectedItem).Key;
            }
            m_Properties.UseConnectionCredentials = checkBoxUseConnectionCredentials.Checked;
            // No selected node stores Guid.Empty. A selected node must carry a Guid in its Tag,
            // because the unboxing cast throws on null or on any other type.
            m_Properties.CredentialsId = comboTreeCredentials.SelectedNode != null ? (Guid)comboTreeCredentials.SelectedNode.Tag : Guid.Empty;
        }
    }
}
