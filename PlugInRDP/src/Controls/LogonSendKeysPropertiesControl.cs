/*
 * Edits an RDP logon send-keys setting set: whether Return is sent, a wait in seconds, and an
 * optional list of custom key codes. A caller assigns Properties, which clones the input into the
 * original copy and fills the controls. Reading Properties, or any control losing focus, copies
 * the control values into a separate working object that is created on first use. ReadOnly enables
 * or disables the editors. The record button toggles a mode in which key presses in the custom
 * keys box are written into it as semicolon-separated codes.
 */
using CloudAdminAPI.Interfaces;
using PlugInRDP.DataObjects;
using PlugInRDP.Properties;
using System;
using System.Windows.Forms;

namespace PlugInRDP.Controls
{
    public partial class LogonSendKeysPropertiesControl : UserControl, IPropertiesControl
    {
        //=============================================================================================================
        #region members
        /// <summary>
        /// Represent the properties.
        /// </summary>
        private RDPLogonProperties m_Properties;
        /// <summary>
        /// Represent the orginal properties.
        /// </summary>
        private RDPLogonProperties m_OrgProperties;
        /// <summary>
        /// Represent the flag for readonly.
        /// </summary>
        private bool m_ReadOnly;
        /// <summary>
        /// Represent the flag for record keystrokes.
        /// </summary>
        private bool m_RecordKeyStrokes;
        #endregion
        //=============================================================================================================
        #region constructors
        /// <summary>
        /// Constructor
        /// </summary>
        public LogonSendKeysPropertiesControl()
        {
            InitializeComponent();
            // Runs after InitializeComponent because it writes into controls that method creates,
            // replacing the designer texts with resource strings.
            this.LocalizeControls();
            this.RegisterFocusLostHandlers(this.Controls);
        }
        /// <summary>
        /// Register focus lost events.
        /// </summary>
        /// <param name="controls">The controls</param>
        private void RegisterFocusLostHandlers(Control.ControlCollection controls)
        {
            // Recurses before subscribing, so every control at any depth, including the table
            // panel and the controls inside it, updates the working properties when it loses
            // focus.
            foreach (Control control in controls)
            {
                this.RegisterFocusLostHandlers(control.Controls);
                control.LostFocus += this.ValueChanged;
            }
        }
        #endregion
        //=============================================================================================================
        #region events
        /// <summary>
        /// Eventhandler for value changed events.
        /// </summary>
        /// <param name="sender">The sender object.</param>
        /// <param name="e">The event arguments.</param>
        private void ValueChanged(object sender, EventArgs e)
        {
            this.GetProperties();
        }
        #endregion
        //=============================================================================================================
        #region methodes
        private void LocalizeControls()
        {
            this.checkBoxUseSendKeys.Text = Resources.Properties_UseSendKeysReturn;
            this.labelWaitForSendKeys.Text = Resources.Properties_WaitForSendKeysReturn;
            this.labelXRemoteProgram.Text = Resources.Properties_LogonSendKeys_Caption;
            this.buttonRecordKeystrokes.Text = Resources.Properties_LogonSendKeys_StartRecording;
            this.checkBoxUseCustomKeys.Text = Resources.Properties_LogonSendKeys_SendCustomKeys;
        }
        #endregion
        //=============================================================================================================
        #region properties
        public object Properties 
        {
            get 
            {
                // Reads the controls first, so callers get the current edits even if no control
                // has lost focus yet.
                this.GetProperties();
                return this.m_Properties;
            }
            set 
            {
                if (value is RDPLogonProperties)
                {
                    // The clone keeps later changes to the caller's object out of the original
                    // copy. The working object in m_Properties is a separate instance built from
                    // the controls.
                    this.m_OrgProperties = (RDPLogonProperties)((RDPLogonProperties)value).Clone();
                }
                else
                {
                    // Any other value, null included, shows default settings.
                    this.m_OrgProperties = new RDPLogonProperties();
                }
                this.SetProperties(this.m_OrgProperties);
            }
        }
        /// <summary>
        /// Set the properties.
        /// </summary>
        /// <param name="props">The properties.</param>
        private void SetProperties(RDPLogonProperties props)
        {
            this.textBoxWaitForSendKeys.Text = props.WaitSecForSendReturn.ToString();
            this.checkBoxUseSendKeys.Checked = props.SendReturn;
            this.checkBoxUseCustomKeys.Checked = props.UseCustomKeys;
            this.textBoxCustomKeys.Text = props.CustomKeys;
            // Reapplies the read-only state, so the controls stay enabled or disabled as ReadOnly
            // set them after new values load.
            this.CustomizeControls();
        }
        private void GetProperties()
        {
            // Created on the first read and reused afterwards, so each read overwrites the same
            // object.
            if (this.m_Properties == null)
            {
                this.m_Properties = new RDPLogonProperties();
            }
            // Text that is not an integer, such as an empty box or "abc", falls back to 1 second.
            try { this.m_Properties.WaitSecForSendReturn = Convert.ToInt32(this.textBoxWaitForSendKeys.Text); }
            catch (Exception) { this.m_Properties.WaitSecForSendReturn = 1; }
            // Only 0 through 60 is kept; for example, "90" or "-5" becomes 1.
            if (this.m_Properties.WaitSecForSendReturn < 0 || this.m_Properties.WaitSecForSendReturn > 60) { this.m_Properties.WaitSecForSendReturn = 1; }
            this.m_Properties.SendReturn = this.checkBoxUseSendKeys.Checked;
            this.m_Properties.CustomKeys = this.textBoxCustomKeys.Text;
            this.m_Properties.UseCustomKeys = this.checkBoxUseCustomKeys.Checked;
        }
        /// <summary>
        /// Indicates if the controls are readonly.
        /// </summary>
        public Boolean ReadOnly
        {
            set
            {
                this.m_ReadOnly = value;
                this.CustomizeControls();
            }
       }
        private void CustomizeControls()
        {
            // The record button and the hidden CheckBoxX controls are not changed, so recording
            // stays available in read-only mode.
            this.checkBoxUseSendKeys.Enabled = !this.m_ReadOnly;
            this.labelWaitForSendKeys.Enabled = !this.m_ReadOnly;
            this.textBoxWaitForSendKeys.Enabled = !this.m_ReadOnly;
            this.checkBoxUseCustomKeys.Enabled = !this.m_ReadOnly;
            this.textBoxCustomKeys.Enabled = !this.m_ReadOnly;
        }

        /// <summary>
        /// Start recording keystokes.
        /// </summary>
        /// <param name="sender">The sender object.</param>
        /// <param name="e">The event arguments.</param>
        private void button1_Click(object sender, EventArgs e)
        {
            // The flag pairs each subscription with one removal, so the handler is never attached
            // twice.
            if (!this.m_RecordKeyStrokes)
            {
                this.m_RecordKeyStrokes = true;
                this.textBoxCustomKeys.KeyDown += this.TextBoxCustomKeys_KeyDown;
                this.buttonRecordKeystrokes.Text = Resources.Properties_LogonSendKeys_StopRecording;
            }
            else
            {
                this.m_RecordKeyStrokes = false;
                this.textBoxCustomKeys.KeyDown -= this.TextBoxCustomKeys_KeyDown;
                this.buttonRecordKeystrokes.Text = Resources.Properties_LogonSendKeys_StartRecording;
            }
        }
        /// <summary>
        /// Catch the keystrokes
        /// </summary>
        /// <param name="sender">The sender object.</param>
        /// <param name="e">The event arguments.</param>
        private void TextBoxCustomKeys_KeyDown(object sender, KeyEventArgs e)
        {
            // A separator goes in only when something is already there; starting from an empty
            // box, Return then A gives "13;65".
            if (!String.IsNullOrEmpty(textBoxCustomKeys.Text))
            {
                this.textBoxCustomKeys.Text += ";";
            }
            // The Shift key itself records "<SHIFT>" and the following key its own code, so
            // Shift+A gives "<SHIFT>;65".
            if (e.KeyCode == Keys.ShiftKey)
            {
                this.textBoxCustomKeys.Text += "<SHIFT>";
            }
            else if (e.KeyCode == Keys.Return)
            {
                this.textBoxCustomKeys.Text += "13";
            } 
            else if (e.KeyCode == Keys.Tab)
            {
                this.textBoxCustomKeys.Text += "9";
            }
            else
            {
                // Any other key is written as its Keys value in decimal.
                this.textBoxCustomKeys.Text += ((int)e.KeyCode).ToString();
            }
            // Both flags keep the pressed key from being typed into the box, so its text holds
            // only the recorded codes.
            e.Handled = true;
            e.SuppressKeyPress = true;

        }
        #endregion
    }
}
