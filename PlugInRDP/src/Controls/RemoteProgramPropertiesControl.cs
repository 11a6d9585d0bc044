using System;
using System.Windows.Forms;
using CloudAdminAPI.Interfaces;
using PlugInRDP.DataObjects;
using CloudAdminCommon.Dialogs;

namespace PlugInRDP.Controls
{
    public partial class RemoteProgramPropertiesControl : UserControl, IPropertiesControl
    {
        private RDPStartProgramProperties m_Properties;
        private bool m_ReadOnly;

        /// <summary>
        /// c'tor
        /// </summary>
        public RemoteProgramPropertiesControl()
        {
            InitializeComponent();
            LocalizeControls();
            // Registered after InitializeComponent so every child control exists; the recursion
            // also reaches the controls nested inside the table layout.
            RegisterFocusLostHandlers(Controls);
        }

        /// <summary>
        /// Register the focus lost event for all controls
        /// </summary>
        /// <param name="controls"></param>
        private void RegisterFocusLostHandlers(Control.ControlCollection controls)
        {
            foreach (Control control in controls)
            {
                RegisterFocusLostHandlers(control.Controls);//recurse
                // Each focus loss copies all three fields back into m_Properties, so edits are
                // kept even if the getter is never called.
                control.LostFocus += ValueChanged;
            }
        }

        /// <summary>
        /// Event handler when a value has been changed
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void ValueChanged(object sender, EventArgs e)
        {
            GetProperties();
        }

        /// <summary>
        /// Localize the labels and controls
        /// </summary>
        private void LocalizeControls()
        {
            checkBoxStartProgram.Text = PlugInRDP.Properties.Resources.Properties_StartProgram_Start;
            labelExecutablePath.Text = PlugInRDP.Properties.Resources.Properties_StartProgram_ExecutablePath;
            labelStartFolder.Text = PlugInRDP.Properties.Resources.Properties_StartProgram_StartFolder;
            labelXRemoteProgram.Text = PlugInRDP.Properties.Resources.Properties_StartProgram_Caption;
        }

        #region IProperties Members

        /// <summary>
        /// Gets or sets the preferences
        /// </summary>
        public object Properties
        {
            get
            {
                // Read the UI first, because the box being edited may not have lost focus yet and
                // its text would otherwise be missed.
                GetProperties();
                return m_Properties;
            }
            set
            {
                if (value is RDPStartProgramProperties)
                {
                    // Work on a clone so the caller's object only changes when it reads Properties
                    // back.
                    m_Properties = (RDPStartProgramProperties)((RDPStartProgramProperties)value).Clone();
                }
                else
                {
                    // Any other value, including null, starts from default settings.
                    m_Properties = new RDPStartProgramProperties();
                }
                SetProperties();
            }
        }

        /// <summary>
        /// Update UI
        /// </summary>
        private void SetProperties()
        {
            textBoxExecutablePath.Text = m_Properties.ExecutablePath;
            textBoxStartFolder.Text = m_Properties.StartFolder;
            // Changing Checked raises CheckedChanged, which already calls CustomizeControls; the
            // explicit call below still covers the case where Checked keeps its value.
            checkBoxStartProgram.Checked = m_Properties.StartProgram;

            CustomizeControls();
        }

        /// <summary>
        /// Update items from UI
        /// </summary>
        private void GetProperties()
        {
            m_Properties.ExecutablePath = textBoxExecutablePath.Text;
            m_Properties.StartFolder = textBoxStartFolder.Text;
            m_Properties.StartProgram = checkBoxStartProgram.Checked;
        }

        /// <summary>
        /// Sets if the editor is read only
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

        /// <summary>
        /// Event handler when the start program checkbox was changed
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void checkBoxStartProgram_CheckedChanged(object sender, EventArgs e)
        {
            CustomizeControls();
        }

        /// <summary>
        /// Enable/disable controls
        /// </summary>
        private void CustomizeControls()
        {
            // Read-only takes precedence: nothing is enabled while it is set, whatever the
            // checkbox state.
            checkBoxStartProgram.Enabled = !m_ReadOnly;
            labelExecutablePath.Enabled = checkBoxStartProgram.Checked && !m_ReadOnly;
            labelStartFolder.Enabled = checkBoxStartProgram.Checked && !m_ReadOnly;
            textBoxStartFolder.Enabled = checkBoxStartProgram.Checked && !m_ReadOnly;
            textBoxExecutablePath.Enabled = checkBoxStartProgram.Checked && !m_ReadOnly;
        }

        /// <summary>
        /// Event for the arguments button, show a dialog to enter new arguments
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void buttonXArguments_Click(object sender, EventArgs e)
        {
            ArgumentsDesigner argsDialog = new ArgumentsDesigner(this.textBoxExecutablePath.Text);
            if (argsDialog.ShowDialog(this) == System.Windows.Forms.DialogResult.OK)
            {
                // The dialog result replaces the whole path text, so arguments live in the same
                // field as the executable path.
                textBoxExecutablePath.Text = argsDialog.Content;
            }
        }
    }
}
