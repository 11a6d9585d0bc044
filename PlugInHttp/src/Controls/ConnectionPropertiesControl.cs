/*
 * Edits an item's HTTP connection settings: browser choice, authentication type, certificate
 * handling, auto-submit and a grid of assigned HTML fields. Assigning Properties clones the
 * incoming object and loads the controls from that clone. Reading Properties, or losing focus on
 * any control present at construction, copies the controls back into m_Properties. The parse
 * button saves through the save operator, connects an HttpClientControl and, once connected, fills
 * the field grid from the parsed document. A 30-second timer ends the wait if no connection
 * arrives. ReadOnly and the standard-browser checkbox decide which controls are enabled.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Reflection;
using System.Windows.Forms;
using CefSharp;
using CefSharp.WinForms;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Helper;
using CloudAdminCommon.Interfaces;
using CloudAdminResources;
using CommonUIHelper.KeyValue;
using DevComponents.DotNetBar;
using PlugInHttp.DataObjects;
using PlugInHttp.Helper;
using PlugInHttp.Properties;

namespace PlugInHttp.Controls
{
    using Localization = global::PlugInHttp.Properties.Resources;

    public partial class ConnectionPropertiesControl : UserControl, IPropertiesControl, IPropertiesItemAccessSave, INodeRolePropertiesBaseItemAccess
    {
        #region Class Members

        /// <summary>
        /// Created on the first GetProperties call and reused afterwards, so every read of
        /// Properties returns this same instance with refreshed values.
        /// </summary>
        HttpConnectionProperties m_Properties;
        /// <summary>
        /// Private clone of the object last assigned to Properties; it is only used as the source
        /// for filling the controls.
        /// </summary>
        HttpConnectionProperties m_OrgProperties;

        bool m_ReadOnly;
        IBaseItem                   m_BaseItem;
        ICustomPropertiesDialogSave m_SaveOperator;
        AssignedHtmlFields          m_AssignedHtmlFields;
        /// <summary>
        /// Client for the current parse run; each accepted click replaces it with a new instance.
        /// </summary>
        HttpClientControl ctrl;
        /// <summary>
        /// Timeout for the current parse run; each accepted click creates a new timer.
        /// </summary>
        Timer m_Timer;
        #endregion
        #region Init
        /// <summary>
        /// Constructor
        /// </summary>
        public ConnectionPropertiesControl()
        {
            // The designer controls must exist before LocalizeControls writes their texts and
            // fills the combo boxes.
            this.InitializeComponent();
            this.LocalizeControls();

            this.m_AssignedHtmlFields = new AssignedHtmlFields();
            this.m_AssignedHtmlFields.Dock = DockStyle.Fill;

            // The grid goes in row 7, the 100-pixel row, starting at column 1; the span of 3
            // stretches it across columns 1 to 3.
            this.tableLayoutPanel1.Controls.Add(this.m_AssignedHtmlFields, 1, 7);
            this.tableLayoutPanel1.SetColumnSpan(this.m_AssignedHtmlFields, 3);

            this.m_AssignedHtmlFields.DataGrid.SelectionChanged += this.DataGrid_SelectionChanged;
            // Registered after the grid is added, so the grid and its child controls also get the
            // handler.
            this.RegisterFocusLostHandlers(Controls);
        }
        #endregion

        #region Event Handling

        private void DataGrid_SelectionChanged(object sender, EventArgs e)
        {
        }

        void RegisterFocusLostHandlers(Control.ControlCollection controls)
        {
            foreach (Control ctrl in controls)
            {
                // Recursing first covers nested controls at every depth, not just direct children.
                this.RegisterFocusLostHandlers(ctrl.Controls);
                ctrl.LostFocus  += ValueChanged;
            }
        }

        void ValueChanged(object sender, EventArgs e)
        {
            // Each focus loss re-reads every control, so m_Properties stays current without an
            // explicit save step.
            this.GetProperties();
        }

        void LocalizeControls()
        {
            this.labelXGeneral.Text          = Localization.Properties_General_Caption;
            this.labelXFormBasedAssignments.Text = Localization.Properties_FormBased_Caption;
            this.labelCustomBrowser.Text     = Localization.Properties_CustomBrowser;
            this.labelAssignedFields.Text    = Localization.Properties_AssignedFields;
            this.checkBoxSubmit.Text = Localization.Properties_AutoSubmit;
            this.checkBoxStandardBrowser.Text = Localization.Properties_StandardBrowser;
            this.checkBoxIgnoreSecurityCert.Text = Localization.Properties_IgnoreSecurityCertGecko;

            this.labelReadDoc.Text = Localization.Properties_ParseInProgress;
            this.buttonParseDoc.Text = Localization.Properties_ParseDoc;


            // Each item holds the enum value as Key and localized text as Value, matching the
            // designer's ValueMember and DisplayMember; SetProperties and GetProperties both work
            // through Key.
            this.comboBoxExBrowser.Items.Clear();
            this.comboBoxExBrowser.Items.Add(new KeyValueIntString((int) BrowserTypes.Default, CloudAdminResources.Resources.Properties_Browser_IE));
            this.comboBoxExBrowser.Items.Add(new KeyValueIntString((int) BrowserTypes.GeckoFx, CloudAdminResources.Resources.Properties_Browser_GeckoFx));
            this.comboBoxExBrowser.Items.Add(new KeyValueIntString((int) BrowserTypes.Cef, CloudAdminResources.Resources.Properties_Browser_Chromium));


            this.comboBoxExAuthentication.Items.Clear();
            this.comboBoxExAuthentication.Items.Add(new KeyValueIntString((int)HttpAuthTypes.None, Localization.Properties_AuthType_None));
            this.comboBoxExAuthentication.Items.Add(new KeyValueIntString((int)HttpAuthTypes.FormBased, Localization.Properties_AuthType_FormBased));
            this.comboBoxExAuthentication.Items.Add(new KeyValueIntString((int)HttpAuthTypes.Basic, Localization.Properties_AuthType_Basic));

        }
        #endregion
        #region Properties

        /// <summary>
        /// Get / Set Properties
        /// </summary>
        public object Properties
        {
            get
            {
                this.GetProperties();

                return this.m_Properties;
            }
            set
            {
                // A null or any other type falls through to a fresh default
                // HttpConnectionProperties.
                if (value is HttpConnectionProperties)
                    this.m_OrgProperties = (HttpConnectionProperties)((HttpConnectionProperties)value).Clone();
                else
                    this.m_OrgProperties = new HttpConnectionProperties();


                this.SetProperties(this.m_OrgProperties);
            }
        }


        void SetProperties(HttpConnectionProperties props)
        {
            this.checkBoxStandardBrowser.Checked = props.UseStandardBrowser;
  
            // Selects the item whose Key equals the enum cast to int, e.g. BrowserTypes.Cef
            // selects the third entry added in LocalizeControls.
            KeyValueComboHelper.SetComboIndexKeyString(this.comboBoxExBrowser, (int)props.BrowserType);
            KeyValueComboHelper.SetComboIndexKeyString(this.comboBoxExAuthentication, (int)props.AuthType);
            this.checkBoxIgnoreSecurityCert.Checked = props.IgnoreSecurityCertGecko;
            this.checkBoxSubmit.Checked = props.AutoSubmit;

            this.m_AssignedHtmlFields.SetData(props.Arguments);
        }

        void GetProperties()
        {
            // Created lazily so that reading Properties before anything was assigned still yields
            // an object.
            if (this.m_Properties == null)
            {
                this.m_Properties = new HttpConnectionProperties();
            }


            this.m_Properties.UseStandardBrowser= this.checkBoxStandardBrowser.Checked;
            // Both combo reads cast SelectedItem, so each combo needs a selection when this runs.
            this.m_Properties.BrowserType = (BrowserTypes) (((KeyValueIntString) this.comboBoxExBrowser.SelectedItem).Key);
            this.m_Properties.AuthType = (HttpAuthTypes) (((KeyValueIntString) this.comboBoxExAuthentication.SelectedItem).Key);
            this.m_Properties.IgnoreSecurityCertGecko = this.checkBoxIgnoreSecurityCert.Checked;
            this.m_Properties.AutoSubmit = this.checkBoxSubmit.Checked;
            this.m_Properties.Arguments = this.m_AssignedHtmlFields.GetContentFromDataGrid();
        }
        #endregion
        #region Methods
        void CustomizeControls()
        {
            this.checkBoxStandardBrowser.Enabled = !m_ReadOnly;

            // The browser label and combo are enabled only when not read-only and the standard
            // browser is unchecked; for example, ReadOnly false with the box checked disables
            // both.
            this.labelCustomBrowser.Enabled = !this.checkBoxStandardBrowser.Checked && !m_ReadOnly;
            this.comboBoxExBrowser.Enabled = !this.checkBoxStandardBrowser.Checked && !m_ReadOnly;



            this.comboBoxExAuthentication.Enabled = !m_ReadOnly;
            this.checkBoxIgnoreSecurityCert.Enabled =  !m_ReadOnly;
            this.checkBoxSubmit.Enabled = !m_ReadOnly;
            this.m_AssignedHtmlFields.ReadOnly = m_ReadOnly;
            this.labelAssignedFields.Enabled = !m_ReadOnly;
            this.labelAuthentication.Enabled = !m_ReadOnly;
        }
        #endregion

        #region IProperties Interface
        /// <summary>
        /// Interface: Read only mode
        /// </summary>
        public bool ReadOnly
        {
            // Applies the mode at once by re-running CustomizeControls; there is no getter.
            set
            {
                this.m_ReadOnly = value;
                this.CustomizeControls();
            }
        }

        /// <summary>
        /// Interface: Interface for Save Operator
        /// </summary>
        public ICustomPropertiesDialogSave SaveOperator
        {
            set { this.m_SaveOperator = value; }
        }

        /// <summary>
        /// Interface: An IBaseItem that is represented by this control.
        /// </summary>
        public IBaseItem BaseItem
        {
            get { return this.m_BaseItem; }
            set { this.m_BaseItem = value; }
        }
        #endregion

        private void ButtonParseDoc_Click(object sender, EventArgs e)
        {
            // Parsing is refused while the Chromium entry is selected; the user gets a warning,
            // and no save or connection happens.
            if (((KeyValueIntString) this.comboBoxExBrowser.SelectedItem).Key == (int) BrowserTypes.Cef)
            {
                TaskDialog.Show(this, new TaskDialogInfo(CloudAdminResources.Resources.Warning, eTaskDialogIcon.Exclamation,
                    Localization.AquireHtmlFields_Parse, Localization.AquireHtmlFields_ParseChromeOnlyConnActive, eTaskDialogButton.Ok));
                return;
            }
            // Saving comes before the enabled check, so it also runs when a parse is already in
            // progress.
            this.m_SaveOperator.Save(false, false);
            // A disabled button marks a running parse, so further clicks start nothing until a
            // connect or timeout re-enables it.
            if (this.buttonParseDoc.Enabled)
            {
                this.labelReadDoc.Text = Localization.Properties_ParseInProgress;
                this.labelReadDoc.Visible = true;
                this.buttonParseDoc.Enabled = false;
                this.ctrl = new HttpClientControl();

                ConnectionParameter parameter = StandardItemHelper.GetConnection(this.m_BaseItem.ItemId);

                // The handler is attached and the timer started before Connect, so a connection
                // that completes quickly is still handled.
                this.ctrl.OnConnected += this.Ctrl_OnConnected;

                this.m_Timer = new Timer();
                // 30000 ms, a 30-second wait for the connection.
                this.m_Timer.Interval = 30000;
                this.m_Timer.Tick += this.Timer_Tick;
                this.m_Timer.Start();

                this.ctrl.Connect(parameter, null);
            }
        }

        private void Timer_Tick(object sender, EventArgs e)
        {
            // Stopping makes the timeout fire once; detaching the handler keeps a late connection
            // from filling the grid. The label stays visible with the error text.
            m_Timer.Stop();

            this.ctrl.OnConnected -= this.Ctrl_OnConnected;
            this.buttonParseDoc.Enabled = true;
            this.labelReadDoc.Text = Localization.AquireHtmlFields_ParseError;
        }


        private void Ctrl_OnConnected()
        {
            // Stopping first keeps the timeout from overwriting the result with the error text.
            this.m_Timer.Stop();

            List<string> lst = new List<string>();
            string xml = string.Empty;
            // ParseDocument fills the list and the XML string through the ref parameters.
            ctrl.ParseDocument(ref lst, ref xml);

            ParseDocHelper helper = new ParseDocHelper();

            // Field ids already in the grid are read before the grid is refilled and passed along
            // to FillDataGridWithFieldNames.
            List<string> fields = helper.ReadFieldIdsFromList(this.m_AssignedHtmlFields.DataGrid);
            helper.FillDataGridWithFieldNames(this.m_AssignedHtmlFields.DataGrid, lst, xml, fields);

            this.buttonParseDoc.Enabled = true;
            this.labelReadDoc.Visible = false;
        }
        private void Ctrl_OnFirstDocLoaded()
        {
            
        }
        /// <summary>
        /// Toggling the standard browser changes whether the custom browser label and combo are
        /// enabled.
        /// </summary>
        private void checkBoxStandardBrowser_CheckedChanged(object sender, EventArgs e)
        {
            CustomizeControls();
        }
    }
}
