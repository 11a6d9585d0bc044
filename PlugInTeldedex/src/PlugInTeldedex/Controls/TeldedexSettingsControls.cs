/*
 * Two property pages for the host's property dialog: one edits the KeyHub server's base URL and
 * OAuth client id and secret, the other a single flag on a credential. Both follow the same
 * pattern. The Properties setter keeps the object that Clone returns, or a new default one for
 * anything else, and fills the controls from it. The getter writes the controls back into that
 * held object and returns it. ReadOnly only locks the inputs.
 */
using System.Windows.Forms;
using CloudAdminAPI.Interfaces;
using PlugInTeldedex.DataObjects;

namespace PlugInTeldedex.Controls
{
    /// <summary>Settings page of the KeyHub server: its base URL and the OAuth client id and secret.</summary>
    public class TeldedexSettingsControl : UserControl, IPropertiesControl
    {
        private readonly TextBox m_HostIp = new TextBox { Dock = DockStyle.Fill };
        private readonly TextBox m_ClientId = new TextBox { Dock = DockStyle.Fill };
        /// <summary>
        /// Masks the secret on screen; the getter still stores the text exactly as entered.
        /// </summary>
        private readonly TextBox m_ClientSecret = new TextBox { Dock = DockStyle.Fill, UseSystemPasswordChar = true };
        private TeldedexSettings m_Properties = new TeldedexSettings();

        public TeldedexSettingsControl()
        {
            TableLayoutPanel table = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2 };
            // Labels get a fixed 150-pixel column and the inputs the rest. With two columns, each
            // label and its box are added as a pair and form one row.
            table.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 150F));
            table.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            table.Controls.Add(new Label { Text = global::PlugInTeldedex.Properties.Resources.Properties_HostIp, AutoSize = true });
            table.Controls.Add(m_HostIp);
            table.Controls.Add(new Label { Text = global::PlugInTeldedex.Properties.Resources.Properties_ClientId, AutoSize = true });
            table.Controls.Add(m_ClientId);
            table.Controls.Add(new Label { Text = global::PlugInTeldedex.Properties.Resources.Properties_ClientSecret, AutoSize = true });
            table.Controls.Add(m_ClientSecret);
            Controls.Add(table);
        }

        public object Properties
        {
            get
            {
                m_Properties.HostIp = m_HostIp.Text;
                m_Properties.ClientId = m_ClientId.Text;
                m_Properties.ClientSecret = m_ClientSecret.Text;
                // Returns the same held instance on every call, updated with the current text.
                return m_Properties;
            }
            set
            {
                // The held object is the one Clone returns, not the passed one; null or any other
                // type starts from a new TeldedexSettings.
                m_Properties = value is TeldedexSettings ? (TeldedexSettings)((TeldedexSettings)value).Clone() : new TeldedexSettings();
                m_HostIp.Text = m_Properties.HostIp;
                m_ClientId.Text = m_Properties.ClientId;
                m_ClientSecret.Text = m_Properties.ClientSecret;
            }
        }

        public bool ReadOnly
        {
            // The chained assignment sets all three boxes to the same value.
            set { m_HostIp.ReadOnly = m_ClientId.ReadOnly = m_ClientSecret.ReadOnly = value; }
        }
    }

    /// <summary>Credential page: whether a KeyHub sync writes the rotating password into this credential.</summary>
    public class TeldedexCredentialControl : UserControl, IPropertiesControl
    {
        private readonly CheckBox m_UseRotatingPwd = new CheckBox { AutoSize = true, Dock = DockStyle.Top };
        private TeldedexCredentialProperties m_Properties = new TeldedexCredentialProperties();

        public TeldedexCredentialControl()
        {
            m_UseRotatingPwd.Text = global::PlugInTeldedex.Properties.Resources.Properties_UseRotatingPwd;
            Controls.Add(m_UseRotatingPwd);
        }

        public object Properties
        {
            get
            {
                m_Properties.UseRotatingPwd = m_UseRotatingPwd.Checked;
                return m_Properties;
            }
            set
            {
                // Same rule as the settings page: null or another type starts from a new
                // TeldedexCredentialProperties.
                m_Properties = value is TeldedexCredentialProperties ? (TeldedexCredentialProperties)((TeldedexCredentialProperties)value).Clone() : new TeldedexCredentialProperties();
                m_UseRotatingPwd.Checked = m_Properties.UseRotatingPwd;
            }
        }

        public bool ReadOnly
        {
            // CheckBox has no ReadOnly property, so it is disabled instead.
            set { m_UseRotatingPwd.Enabled = !value; }
        }
    }
}
