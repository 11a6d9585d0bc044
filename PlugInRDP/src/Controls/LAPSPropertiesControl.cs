/*
 * Edits an RDPLAPSProperties object. A check box turns LAPS on, and that gates the local-admin
 * name field and the Windows-identity check box. The setter stores a clone, or defaults, fills the
 * controls and sets which fields are enabled. The getter copies the controls back into the same
 * m_Properties object and returns it.
 */
using System.Windows.Forms;
using CloudAdminAPI.Interfaces;
using DevComponents.DotNetBar;
using PlugInRDP.DataObjects;
using PlugInRDP.Properties;

namespace PlugInRDP.Controls
{
    /// <summary>Page of the LAPS logon: the local administrator whose password is read from the directory.</summary>
    public class LAPSPropertiesControl : UserControl, IPropertiesControl
    {
        private RDPLAPSProperties m_Properties;
        /// <summary>
        /// Kept so that the CheckedChanged handler, which runs CustomizeControls, cannot enable
        /// fields on a read-only page.
        /// </summary>
        private bool m_ReadOnly;
        private LabelX labelXCaption;
        private CheckBox checkBoxActivateLAPS;
        private Label labelLocalAdminLAPS;
        private TextBox textBoxLocalAdminLAPS;
        private CheckBox checkBoxUseWindowsIdentity;

        public LAPSPropertiesControl()
        {
            InitializeComponent();
            LocalizeControls();
        }

        /// <summary>
        /// Only the activate box gets a handler, because it is the only control that the enabled
        /// state depends on.
        /// </summary>
        private void InitializeComponent()
        {
            TableLayoutPanel table = PropertyPageLayout.CreateTable(this);
            labelXCaption = PropertyPageLayout.AddCaption(table);
            PropertyPageLayout.AddRow(table, "RdpActivateLAPS", checkBoxActivateLAPS = new CheckBox(), null);
            PropertyPageLayout.AddRow(table, "RdpLocalAdminLAPS", labelLocalAdminLAPS = new Label(), textBoxLocalAdminLAPS = new TextBox());
            PropertyPageLayout.AddRow(table, "RdpUseWindowsIdentity", checkBoxUseWindowsIdentity = new CheckBox(), null);
            checkBoxActivateLAPS.CheckedChanged += (s, e) => CustomizeControls();
            Name = "LAPSPropertiesControl";
        }

        private void LocalizeControls()
        {
            labelXCaption.Text = Resources.Properties_LAPS_Caption;
            checkBoxActivateLAPS.Text = Resources.Properties_LAPS_ActivateLAPS;
            labelLocalAdminLAPS.Text = Resources.Properties_LAPS_LocalAdminLAPS;
            checkBoxUseWindowsIdentity.Text = Resources.Properties_LAPS_UseWindowsIdentity;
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
                m_Properties = value is RDPLAPSProperties ? (RDPLAPSProperties)((RDPLAPSProperties)value).Clone() : new RDPLAPSProperties();
                SetProperties();
            }
        }

        public bool ReadOnly
        {
            set
            {
                m_ReadOnly = value;
                PropertyPageLayout.SetReadOnly(this, value);
                // Runs after the shared read-only step, so its Enabled values are the final state
                // for the three dependent controls.
                CustomizeControls();
            }
        }

        /// <summary>The account fields apply only while LAPS is active.</summary>
        private void CustomizeControls()
        {
            // Example: LAPS checked on an editable page enables all three dependent controls.
            // Unchecking it, or making the page read-only, disables them.
            bool active = checkBoxActivateLAPS.Checked && !m_ReadOnly;
            labelLocalAdminLAPS.Enabled = active;
            textBoxLocalAdminLAPS.Enabled = active;
            checkBoxUseWindowsIdentity.Enabled = active;
        }

        private void SetProperties()
        {
            checkBoxActivateLAPS.Checked = m_Properties.ActivateLAPS;
            textBoxLocalAdminLAPS.Text = m_Properties.LocalAdminLAPS;
            checkBoxUseWindowsIdentity.Checked = m_Properties.UseWindowsIdentity;
            // Needed because loading a value equal to the current Checked state raises no
            // CheckedChanged, which would leave the enabled state stale.
            CustomizeControls();
        }

        private void GetProperties()
        {
            if (m_Properties == null)
            {
                m_Properties = new RDPLAPSProperties();
            }
            m_Properties.ActivateLAPS = checkBoxActivateLAPS.Checked;
            // Disabled fields are still read, so the account name and identity flag are kept even
            // while LAPS is off.
            m_Properties.LocalAdminLAPS = textBoxLocalAdminLAPS.Text;
            m_Properties.UseWindowsIdentity = checkBoxUseWindowsIdentity.Checked;
        }
    }
}
