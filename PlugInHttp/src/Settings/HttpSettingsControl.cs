/*
 * Edits the plugin's HttpSettings in a settings page: the preferred browser, suppression of
 * JavaScript messages, and high-DPI for Chromium. The constructor fills the browser combo with its
 * three entries first, so later selection by key can find a match. The host assigns Properties,
 * which stores the object (or fresh defaults) and copies its values into the controls. Reading
 * Properties writes the controls back into a separate HttpSettings instance, so the object that
 * was passed in stays unchanged. ReadOnly only toggles whether the inputs are enabled.
 */
using CloudAdminAPI.Interfaces;
using CommonUIHelper.KeyValue;
using System.Windows.Forms;
using PlugInHttp.DataObjects;
using CloudAdminCommon.DataObjects;
using CloudAdminResources;

namespace PlugInHttp.Settings
{
    public partial class HttpSettingsControl : UserControl, IPropertiesControl
    {
        #region Private Member

        /// <summary>
        /// Created on the first read and reused afterwards. Only the three edited members are set
        /// on it; any other members keep HttpSettings defaults.
        /// </summary>
        private HttpSettings m_Properties;
        /// <summary>
        /// Holds the object most recently assigned through Properties; it is used only to fill the
        /// controls.
        /// </summary>
        private HttpSettings m_OrgProperties;
        private bool m_ReadOnly;

        #endregion //Private Member

        #region Constructor

        public HttpSettingsControl()
        {
            InitializeComponent();
            LocalizeControls();
        }
        #endregion //Constructor ..----------------------------------------------------

        #region Controls fill

        /// <summary>
        /// Bezeichtungen der Steuerelemente auf der aktuellen Ländersprache setzen
        /// </summary>
        private void LocalizeControls()
        {
            labelXBrowserControl.Text = global::PlugInHttp.Properties.Resources.HttpSettings_BrowserControl;
            labelStandardBrowser.Text = global::PlugInHttp.Properties.Resources.HttpSettings_StandardBrowser;

            checkBoxSupressJavaScript.Text = global::PlugInHttp.Properties.Resources.HttpSettings_SupressJavaScript;
            checkBoxEnableHighDPI.Text = global::PlugInHttp.Properties.Resources.HttpSettings_EnableHighDpiChromium;

            comboBoxExBrowser.Items.Clear();
            // The keys are the enum values as ints; ReadValues casts them straight back to
            // BrowserTypes.
            comboBoxExBrowser.Items.Add(new KeyValueIntString((int) BrowserTypes.Default, Resources.Properties_Browser_IE));
            comboBoxExBrowser.Items.Add(new KeyValueIntString((int) BrowserTypes.GeckoFx, Resources.Properties_Browser_GeckoFx));
            comboBoxExBrowser.Items.Add(new KeyValueIntString((int) BrowserTypes.Cef, Resources.Properties_Browser_Chromium));
        }
        #endregion //Controls fill

        #region IPropertiesControl-Member

        public object Properties
        {
            get
            {
                // Every get refreshes the returned object from the current control state.
                ReadValues();
                return m_Properties;
            }
            set
            {
                // Null or any non-HttpSettings value gives a default HttpSettings, so SetValues
                // always has an object to read.
                m_OrgProperties = value != null && value is HttpSettings
                    ? (HttpSettings)value
                    : new HttpSettings();

                SetValues(m_OrgProperties);
            }
        }

        public bool ReadOnly
        {
            set
            {
                m_ReadOnly = value;
                comboBoxExBrowser.Enabled = !m_ReadOnly;
                labelStandardBrowser.Enabled = !m_ReadOnly;
                checkBoxSupressJavaScript.Enabled = !m_ReadOnly;
                checkBoxEnableHighDPI.Enabled = !m_ReadOnly;
            }
        }
        #endregion // IPropertiesControl-Member;

        #region Helper

        /// <summary>
        /// Füllt die Steuerelemente mit den übergebenen Werten
        /// </summary>
        /// <param name="props">Die anzuzeigenden Einstellungen</param>
        private void SetValues(HttpSettings props)
        {
            // The enum is passed as an int to match the integer keys added in LocalizeControls.
            KeyValueComboHelper.SetComboIndexKeyString(comboBoxExBrowser, (int)props.StandardBrowser);
            checkBoxSupressJavaScript.Checked = props.SupressJavaScriptMessages;
            checkBoxEnableHighDPI.Checked = props.EnableHighDPIChromium;
        }

        /// <summary>
        /// Liest die Werte aus den Steuerelementen
        /// </summary>
        private void ReadValues()
        {
            if (m_Properties == null) m_Properties = new HttpSettings();

            // Requires a selected combo item; its int key is cast back to BrowserTypes, mirroring
            // LocalizeControls.
            m_Properties.StandardBrowser = (BrowserTypes)((KeyValueIntString)comboBoxExBrowser.SelectedItem).Key;
            m_Properties.SupressJavaScriptMessages = checkBoxSupressJavaScript.Checked;
            m_Properties.EnableHighDPIChromium = checkBoxEnableHighDPI.Checked;
        }
        #endregion //Helper


    }
}
