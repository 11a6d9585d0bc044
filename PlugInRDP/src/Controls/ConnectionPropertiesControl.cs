/*
 * Edits RDP connection settings. The constructor builds the controls, fills both drop-downs with
 * localized key/value items, and hooks LostFocus on every nested control so each edit is copied
 * back into a working settings object. Setting Properties keeps the incoming object, or a new
 * default one, and pushes its values into the controls. Reading Properties first pulls the control
 * values into the working object and then returns it. That working object is never the incoming
 * one, so GetProperties does not write to the object that was passed in.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using CommonUIHelper.KeyValue;
using PlugInRDP.DataObjects;
using CloudAdminAPI.Interfaces;
using PlugInRDP.Properties;
using AxMSTSCLib;
using MSTSCLib;


namespace PlugInRDP.Controls
{
	public partial class ConnectionPropertiesControl : UserControl, IPropertiesControl
	{
		private RDPConnectionProperties m_Properties;
		private RDPConnectionProperties m_OrgProperties;
		private bool m_ReadOnly;

        public ConnectionPropertiesControl()
        {
			InitializeComponent();
			LocalizeControls();
			// InitializeComponent must run first because both calls use the controls it creates.
			// Filling the combos here also means they have items before any focus change can read
			// them.
			RegisterFocusLostHandlers(Controls);
        }

        /// <summary>
        /// Walks the tree depth-first, so a container such as tableLayoutPanel1 and each of its
        /// children gets the handler. Only controls that exist at this moment are hooked.
        /// </summary>
        private void RegisterFocusLostHandlers(Control.ControlCollection controls)
		{
			foreach (Control c in controls)
			{
				RegisterFocusLostHandlers(c.Controls);
				c.LostFocus += ValueChanged;
			}
		}

        /// <summary>
        /// The sender is ignored, and every control is read again on each focus loss.
        /// </summary>
        private void ValueChanged(object sender, EventArgs e)
		{
            GetProperties();
		}

		private void LocalizeControls()
		{
			labelXGeneral.Text = Resources.Properties_Connection_General;
			labelXAuthentication.Text = Resources.Properties_Connection_ServerAuth;
			labelPort.Text = Resources.Properties_Connection_Port;
			checkBoxConsole.Text = Resources.Properties_Connection_ConnectToConsole;
			checkBoxReconnect.Text = Resources.Properties_Connection_ReconnectIfDropped;
			checkBoxCompression.Text = Resources.Properties_Connection_Compression;
			checkBoxUseMultimon.Text = Resources.Properties_Connection_UseMultiMonitor;
			checkBoxDisableCredSSP.Text = Resources.Properties_Connection_DisableCredSspSupport;
			checkBoxRestrictedAdmin.Text = Resources.Properties_Connection_RestrictedAdmin;
            checkBoxUsePluginDlls.Text = Resources.Properties_Connection_UsePluginDlls;
			labelClientProtocolSpec.Text = Resources.Properties_Connection_ClientProtocolSpec;
			labelLoadBalancerInfo.Text = Resources.Properties_Connection_LoadBalancerInfo;

			// Clearing first keeps a repeated call from adding duplicates. Each item's key is the
			// enum's int value, which SetProperties looks up and GetProperties casts back.
			comboBoxExClientProtocolSpec.Items.Clear();
			comboBoxExClientProtocolSpec.Items.Add(new KeyValueIntString(
				(int)RDPConnectionProperties.ClientSpec.FullMode, Resources.Properties_Connection_ClientCacheMode_FullMode));
			comboBoxExClientProtocolSpec.Items.Add(new KeyValueIntString(
				(int)RDPConnectionProperties.ClientSpec.SmallCacheMode, Resources.Properties_Connection_ClientCacheMode_SmallCacheMode));
			comboBoxExClientProtocolSpec.Items.Add(new KeyValueIntString(
				(int)RDPConnectionProperties.ClientSpec.ThinClientMode, Resources.Properties_Connection_ClientCacheMode_ThinClientMode));

			labelAuthenticationVerification.Text = Resources.Properties_Connection_Authentication;
			comboBoxExAuthentication.Items.Clear();
			comboBoxExAuthentication.Items.Add(new KeyValueIntString(
				(int)RDPConnectionProperties.AuthenticationLevel.NoAuth, Resources.Properties_Connection_Authentication_NoAuth));
            comboBoxExAuthentication.Items.Add(new KeyValueIntString(
                (int)RDPConnectionProperties.AuthenticationLevel.RequireAuth, Resources.Properties_Connection_Authentication_RequireAuth));
			comboBoxExAuthentication.Items.Add(new KeyValueIntString(
				(int)RDPConnectionProperties.AuthenticationLevel.AttemptAuth, Resources.Properties_Connection_Authentication_AttemptAuth));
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
				// Null or any other type falls back to a new default object, so SetProperties
				// never receives null.
				if (value != null && value is RDPConnectionProperties)
				{
					m_OrgProperties = (RDPConnectionProperties)value;
				}
				else
				{
					m_OrgProperties = new RDPConnectionProperties();
				}
                SetProperties(m_OrgProperties);
			}
		}

        /// <summary>
        /// This property is write-only. Each assignment reapplies the editability of every field
        /// right away.
        /// </summary>
        public bool ReadOnly
		{
			set
			{
				m_ReadOnly = value;
				CustomizeControls();
			}
		}
        private void CustomizeControls()
        {
            checkBoxCompression.Enabled = !m_ReadOnly;
            checkBoxConsole.Enabled = !m_ReadOnly;
            checkBoxDisableCredSSP.Enabled = !m_ReadOnly;
			checkBoxRestrictedAdmin.Enabled = !m_ReadOnly;
            checkBoxReconnect.Enabled = !m_ReadOnly;
            checkBoxUsePluginDlls.Enabled = !m_ReadOnly;
            checkBoxUseMultimon.Enabled = !m_ReadOnly;
            comboBoxExClientProtocolSpec.Enabled = !m_ReadOnly;
            comboBoxExAuthentication.Enabled = !m_ReadOnly;
            // The text boxes use ReadOnly rather than Enabled, so their text stays visible in
            // normal style and can still be selected.
            txtPort.ReadOnly = m_ReadOnly;
			textBoxLoadBalancerInfo.ReadOnly = m_ReadOnly;
            labelAuthenticationVerification.Enabled = !m_ReadOnly;
            labelPort.Enabled = !m_ReadOnly;
            labelClientProtocolSpec.Enabled = !m_ReadOnly;
			labelLoadBalancerInfo.Enabled = !m_ReadOnly;
        }

        private void SetProperties(RDPConnectionProperties props)
        {
            checkBoxCompression.Checked = props.Compression;
            checkBoxConsole.Checked = props.ConnectToConsole;
            checkBoxDisableCredSSP.Checked = props.DisableCredSSP;
			checkBoxRestrictedAdmin.Checked = props.RestrictedAdmin;
            checkBoxReconnect.Checked = props.ReconnectIfConnectionDroped;
            checkBoxUseMultimon.Checked = props.UseMultiMonitor;
            checkBoxUsePluginDlls.Checked = props.PluginsEnabled;
            // The port is shown as text. The designer mask "09999" accepts one to five digits.
            txtPort.Text = props.Port.ToString();
			textBoxLoadBalancerInfo.Text = props.LoadBalancerInfo;
            // Selects the combo item whose key equals the enum's int value.
            KeyValueComboHelper.SetComboIndexKeyString(comboBoxExClientProtocolSpec, Convert.ToInt32(props.ClientProtocolSpec));
            KeyValueComboHelper.SetComboIndexKeyString(comboBoxExAuthentication, Convert.ToInt32(props.Authentication));
        }

        /// <summary>
        /// Creates the working object on first use, then overwrites its fields from the controls.
        /// Any fields that no control covers keep the values they already had.
        /// </summary>
        private void GetProperties()
        {
            if (m_Properties == null)
            {
                m_Properties = new RDPConnectionProperties();
            }
            m_Properties.Compression = checkBoxCompression.Checked;
            m_Properties.ConnectToConsole = checkBoxConsole.Checked;
            m_Properties.DisableCredSSP = checkBoxDisableCredSSP.Checked;
            m_Properties.RestrictedAdmin = checkBoxRestrictedAdmin.Checked;
            int port;
            // Text that does not parse, such as an empty box, leaves Port at its previous value,
            // or at the new object's default. For example, "3389" parses to 3389. No range check
            // is applied beyond the mask's five digits.
            if (int.TryParse(txtPort.Text, out port))
            {
                m_Properties.Port = port;
            }
            m_Properties.ReconnectIfConnectionDroped = checkBoxReconnect.Checked;
            m_Properties.PluginsEnabled = checkBoxUsePluginDlls.Checked;
            m_Properties.UseMultiMonitor = checkBoxUseMultimon.Checked;
			m_Properties.LoadBalancerInfo = textBoxLoadBalancerInfo.Text;
            // The selected item is cast to KeyValueIntString, and its int Key, added in
            // LocalizeControls, is converted back to the enum.
            m_Properties.ClientProtocolSpec = (RDPConnectionProperties.ClientSpec)((KeyValueIntString)comboBoxExClientProtocolSpec.SelectedItem).Key;
            m_Properties.Authentication = (RDPConnectionProperties.AuthenticationLevel)((KeyValueIntString)comboBoxExAuthentication.SelectedItem).Key;
        }

    }
}
