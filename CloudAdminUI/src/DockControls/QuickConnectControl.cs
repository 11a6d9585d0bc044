/*
 * Runs a quick-connect panel: the user types a server (optionally "host:port"), picks a protocol,
 * either stored credentials from a tree or a custom user name and password, and a display place,
 * and GetConnParams turns these into a ConnectionParameter built on the default connection. The
 * constructor fills the combo items, wires the handlers and then calls LoadData, which builds the
 * credential tree before the history list. When LoadData selects the first history entry, the
 * selection handler copies that entry's protocol, credentials and display into the other controls.
 * Protocol and display combo indexes are cast straight to and from enum values, so their item
 * order matters. History and the close-after-connect flag are read and written through
 * ConfigDataAccessor settings.
 */
using System;
using System.Linq;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Collections.Generic;
using DevComponents.AdvTree;
using DevComponents.Editors;
using CloudAdminCommon;
using CloudAdminCommon.Helper;
using CloudAdminCommon.Interfaces;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminResources;
using DevComponents.DotNetBar;

namespace CloudAdminUI.DockControls
{
    /// <summary>
    /// QuickConnect
    /// </summary>
    public partial class QuickConnectControl : UserControl, CloudAdminCommon.Interfaces.IFloatExtension
    {
        #region Members

        /// <summary>
        /// Backing field for FloatWindowIcon; the control only stores and returns it.
        /// </summary>
        private Icon m_Icon;

        /// <summary>
        /// Rebuilt from scratch on every GetConnParams call, so it only ever holds the most
        /// recently built parameters.
        /// </summary>
        private ConnectionParameter m_ConnParams = null;

        /// <summary>
        /// Backing field for the ConnectionPanel property, assigned by whoever hosts this control.
        /// </summary>
        private IConnectionPanel m_ConnectionPanel = null;

        private string m_previousServerName = String.Empty;
        private Guid m_SelectedCredId = Guid.Empty;

        #endregion

        #region Constructor
        /// <summary>
        /// Constructor
        /// </summary>
        public QuickConnectControl()
        {
            // Designer controls must exist before LocalizeControls sets their text and adds combo
            // items.
            InitializeComponent();

            LocalizeControls();

            // Only valid after LocalizeControls has added the protocol items; on an empty list
            // index 0 would throw.
            this.comboBoxProtocol.SelectedIndex = 0;
            // These handlers are attached before LoadData so that its selection of the first
            // history entry fills the other fields and updates the Connect button.
            this.comboBoxServerName.TextChanged += new EventHandler(this.m_cbServerName_TextChanged);
            this.comboBoxServerName.KeyDown += new KeyEventHandler(this.m_cbServerName_KeyDown);
            this.comboBoxServerName.SelectedIndexChanged += new EventHandler(m_cbServerName_SelectedIndexChanged);
            this.comboBoxCredentials.KeyDown += new KeyEventHandler(this.comboTree1_KeyDown);
            this.comboBoxCredentials.SelectionChanging += new DevComponents.AdvTree.AdvTreeNodeCancelEventHandler(this.comboTree1_SelectionChanging);
            this.comboBoxCredentials.PopupShowing += comboBoxCredentials_PopupShowing;
            this.comboBoxProtocol.KeyDown += new KeyEventHandler(this.m_cbProtocol_KeyDown);
            comboBoxCredentials.ButtonClearClick += comboBoxCredentials_ButtonClearClick;
            textBoxCustomPassword.KeyDown += TextBoxCustomPassword_KeyDown;
            textBoxCustomUsername.KeyDown += TextBoxCustomPassword_KeyDown;

            // LoadData may set the custom-credentials checkbox through the server selection
            // handler.
            this.LoadData();

            // Called directly because CheckedChanged only fires on a change; an unchecked box
            // would otherwise leave every custom and stored-credential control enabled.
            checkBoxCustomCreds_CheckedChanged(null, null);
            
            m_previousServerName = this.comboBoxServerName.Text;

            // The checkbox shows the inverse of the stored setting; the handler is attached on the
            // next line so this initial assignment is not written back to the settings.
            checkBoxXCloseAfterConnect.Checked = !ConfigDataAccessor.InternalSettings.QuickConnectCloseAfterConnect;
            checkBoxXCloseAfterConnect.CheckedChanged += checkBoxXCloseAfterConnect_CheckedChanged;

            this.HelpRequested += QuickConnectControl_HelpRequested;
        }

        private void TextBoxCustomPassword_KeyDown(object sender, KeyEventArgs e)
        {
            // Enter (key value 13) in either custom-credential text box connects, but only while
            // the Connect button is enabled, i.e. a server name is present.
            if (e.KeyValue == 13 && this.buttonXConnect.Enabled)
            {
                this.buttonXConnect_Click(null, null);
            }
        }

        private void comboBoxCredentials_PopupShowing(object sender, EventArgs e)
        {
            // Rebuilds the credential tree every time the drop-down opens, so credentials added
            // meanwhile (for example via the Add dialog) become visible.
            RefreshCreds();
        }
        #endregion

        #region Interface Properties

        /// <summary>
        /// Get the IConnectionPanel
        /// </summary>
        /// <remarks>The IConnectionPanel Interface defines methods for a Connection Panel connecting to servers via RDP, Citrix and VNC.</remarks>
        public IConnectionPanel ConnectionPanel
        {
            get { return this.m_ConnectionPanel; }
            set { this.m_ConnectionPanel = value; }
        }

        #region IFloatExtension Members

        /// <summary>
        /// FloatWindowIcon
        /// </summary>
        public Icon FloatWindowIcon
        {
            get { return m_Icon; }
            set { m_Icon = value; }
        }

        #endregion 
        #endregion

        #region Localize

        /// <summary>
        /// Localize controls
        /// </summary>
        private void LocalizeControls()
        {
            this.Text = CloudAdminUI.Properties.Resources.QuickConnectDialog_Title;
            this.labelServerName.Text = CloudAdminUI.Properties.Resources.QuickConnectDialog_LabelServerName;
            this.labelProtocol.Text = CloudAdminUI.Properties.Resources.QuickConnectDialog_LabelProtocol;
            this.labelCred.Text = CloudAdminUI.Properties.Resources.QuickConnectDialog_LabelCred;
            this.labelDisplay.Text = CloudAdminUI.Properties.Resources.QuickConnectDialog_LabelDisplay;
            this.buttonUseConnectionDialog.Text = CloudAdminUI.Properties.Resources.QuickConnectDialog_ButtonUseConnectionDialog;
            this.buttonXConnect.Text = CloudAdminUI.Properties.Resources.QuickConnectDialog_ButtonConnect;
            checkBoxXCloseAfterConnect.Text = CloudAdminUI.Properties.Resources.QuickConnectDialog_CloseAfterConnect;
            checkBoxCustomCreds.Text = CloudAdminUI.Properties.Resources.QuickConnectDialog_UseCustomCreds;
            buttonXAdd.Text = CloudAdminResources.Resources.ButtonAddWithDots;
            labelCustomUsername.Text = CloudAdminUI.Properties.Resources.QuickConnectDialog_CustomUsername;
            labelCustomPassword.Text = CloudAdminUI.Properties.Resources.QuickConnectDialog_CustomPassword;

            // Item order must match the numeric values of ConnectionProtocols, because the
            // selected index is cast to and from that enum in FillServerList, the server selection
            // handler and GetConnParams.
            this.comboBoxProtocol.Items.Add(new ComboItem("RDP"));
            this.comboBoxProtocol.Items.Add(new ComboItem("ICA"));
            this.comboBoxProtocol.Items.Add(new ComboItem("VNC"));
            this.comboBoxProtocol.Items.Add(new ComboItem("SSH"));
            this.comboBoxProtocol.Items.Add(new ComboItem("Telnet"));
            this.comboBoxProtocol.Items.Add(new ComboItem("HTTP/S"));

            // Order must match ConnectionPlace values: GetConnParams casts the selected index to
            // that enum, and the selection handlers set the index from it.
            this.comboBoxDisplay.Items.Add(new ComboItem(CloudAdminUI.Properties.Resources.QuickConnect_Display_Fullscreen));
            this.comboBoxDisplay.Items.Add(new ComboItem(CloudAdminUI.Properties.Resources.QuickConnect_Display_Window));
            this.comboBoxDisplay.Items.Add(new ComboItem(CloudAdminUI.Properties.Resources.QuickConnect_Display_TabView));
        }
        #endregion

        #region LoadData, (Re-)create Tree & FillServerList

        /// <summary>
        /// Reload cred datasource
        /// </summary>
        public void RefreshCreds()
        {
            // Remembers the selected credential id so the same node can be reselected after the
            // tree is rebuilt; with no selection, or a Tag that is not a Guid, Guid.Empty is
            // reselected instead.
            Guid selected = Guid.Empty;

            if (this.comboBoxCredentials.SelectedNode != null &&
                this.comboBoxCredentials.SelectedNode.Tag is Guid)
            {
                selected = (Guid)this.comboBoxCredentials.SelectedNode.Tag;
            }

            this.InitializeTree();

            DotNetBarHelper.SelectItemInComboTree(selected, comboBoxCredentials);
        }

        /// <summary>
        /// On click clear cancel default and set to none
        /// </summary>
        private void comboBoxCredentials_ButtonClearClick(object sender, CancelEventArgs e)
        {
            // Cancels the control's own clearing so the selection moves to the Guid.Empty entry
            // rather than to no node at all.
            e.Cancel = true;
            DotNetBarHelper.SelectItemInComboTree(Guid.Empty, comboBoxCredentials);
        }

        /// <summary>
        /// LoadData
        /// <param>Initialize trees, datasources</param>
        /// </summary>
        /// <remarks>Is called from Constructor</remarks>
        public void LoadData()
        {
            // The tree must be filled first, because FillServerList and the server selection
            // handler select credential nodes by id.
            this.InitializeTree();

            this.FillServerList(true);

            if (this.comboBoxServerName.Items.Count > 0)
            {
                // Setting the index raises SelectedIndexChanged, which copies the first history
                // entry's settings into the protocol, credential and display controls.
                this.comboBoxServerName.SelectedIndex = 0;
                this.comboBoxServerName.Focus();
                this.comboBoxServerName.SelectAll();
            }
            else
            {
                // Without history, FillServerList may already have selected the default
                // connection's credentials; this resets that selection to the Guid.Empty entry.
                DotNetBarHelper.SelectItemInComboTree(Guid.Empty, comboBoxCredentials);

                this.comboBoxServerName.Focus();
            }

            // Called explicitly so the Connect button state matches the current text, even if
            // selecting the first item raised no TextChanged.
            this.m_cbServerName_TextChanged(null, null);
        }
        #endregion

        #region Events
        #region Events Combobox/Treeview

        /// <summary>
        /// Deny credentials folder selection
        /// </summary>
        private void comboTree1_SelectionChanging(object sender, DevComponents.AdvTree.AdvTreeNodeCancelEventArgs e)
        {
            // Any exception, such as a node Tag that is not a Guid, is swallowed and the selection
            // is allowed.
            try
            {
                if (e.Node !=null)
                {
                    // get folderId
                    Guid nodeid = (Guid)e.Node.Tag;

                    // Nodes tagged Guid.Empty are always selectable; every other node is looked
                    // up, and the selection is cancelled only when it is a credentials folder.
                    Guid firstvisibleNode = Guid.Empty;

                    // don't prevent selecting the none node
                    if (!firstvisibleNode.Equals(nodeid))
                    {
                        // get item
                        IBaseItem baseitem = DataAccessor.BaseItemGet(nodeid);

                        // compare nodetype now
                        if ((baseitem != null) && (baseitem.NodeTypeId == CloudAdminAPI.BaseIds.NodeTypeIds.FolderCredentials))
                        {
                            // don't allow selection folders already now
                            e.Cancel = true;
                        }
                    }
                }
            }
            catch (Exception)
            {
            }
        }


        private void QuickConnectControl_HelpRequested(object sender, HelpEventArgs hlpevent)
        {
            // Opens the quick-connect help topic when the user asks for help, for example with F1.
            HelpFileCaller.OpenHelpTopic(CloudAdminCommon.Helper.HelpTopicIds.UI_QuickConnect);
        }
        #endregion

        #region Private FillServerlist
        /// <summary>
        /// FillServerList
        /// </summary>
        private void FillServerList(bool clearList)
        {
            // Stays null when history saving is turned off, which sends the method to the
            // default-connection branch.
            List<QuickConnectItem> quickconnects = null;

            if (clearList)
                this.comboBoxServerName.Items.Clear();

            if (ConfigDataAccessor.ApplicationSettings.SaveQuickConnectHistory)
                quickconnects = ConfigDataAccessor.InternalSettings.QuickConnectItems;

            if (quickconnects != null && quickconnects.Count > 0)
            {
                foreach (QuickConnectItem item in quickconnects)
                {
                    // Skips any item the combo already holds according to its Contains check, so
                    // calling with clearList false does not add duplicates.
                    if (!comboBoxServerName.Items.Contains(item))
                        this.comboBoxServerName.Items.Add(item);
                }
            }
            else //nothing to add to the quickconnect history
            {
                // With no history, the protocol, credentials and display controls are preset from
                // the default connection.
                ConnectionParameter connParameters = new ConnectionParameter(DataAccessor.ID_DEFAULT_CONNECTION);

                this.comboBoxProtocol.SelectedIndex = (int)connParameters.ConnectionProperties.Protocol;

                if (connParameters.ConnectionCredentialsProperties != null)
                {
                    DotNetBarHelper.SelectItemInComboTree(connParameters.ConnectionCredentialsProperties.CredentialsId, this.comboBoxCredentials);
                }

                if (connParameters.DisplayProperties != null)
                {
                    // A negative place is clamped to 0, so the first display entry is chosen
                    // instead of an out-of-range index.
                    int place = (int)connParameters.DisplayProperties.ConnectionPlace;

                    if (place < 0)
                        place = 0;

                    this.comboBoxDisplay.SelectedIndex = place;
                }
            }
        }


        #endregion

        #region Private InitializeTree
        /// <summary>
        /// Initialize trees
        /// </summary>
        private void InitializeTree()
        {
            ComboTreeHelper.FillWithCredentials(this.comboBoxCredentials, false);
        }
        #endregion

        #region ControlEvents
        private void m_cbServerName_TextChanged(object sender, EventArgs e)
        {
            this.EnableDisableConnectButton();
        }//private void m_cbServerName_TextChanged(object sender, EventArgs e)

        /// <summary>
        /// Handle KeyDown Events of ComboBox
        /// </summary>
        private void m_cbServerName_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyValue == 13 && this.buttonXConnect.Enabled)
            {
                // call connect button click eventhandler
                this.buttonXConnect_Click(null, null);
            }
        }//private void m_cbServerName_KeyDown(object sender, KeyEventArgs e)

        /// <summary>
        /// Handle KeyDown Events of Combotree
        /// </summary>
        private void comboTree1_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyValue == 13 && this.buttonXConnect.Enabled)
            {
                // call connect button click eventhandler
                this.buttonXConnect_Click(null, null);
                e.Handled = true;
            }
            else
            {
                e.Handled = false;
            }
        }

        /// <summary>
        /// Handle KeyDown Events of ComboBox
        /// </summary>
        private void m_cbProtocol_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyValue == 13 && this.buttonXConnect.Enabled)
            {
                // call connect button click eventhandler
                this.buttonXConnect_Click(null, null);
            }
        }//private void m_cbProtocol_KeyDown(object sender, KeyEventArgs e)

        /// <summary>
        /// Handle Change of Text in ComboBox
        /// </summary>
        private void m_cbServerName_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The cast assumes every item in the list is a QuickConnectItem, which FillServerList
            // ensures; free-typed text leaves SelectedItem null and the method returns.
            QuickConnectItem item = (QuickConnectItem)this.comboBoxServerName.SelectedItem;

            if (item == null)
                return;

            this.comboBoxProtocol.SelectedIndex = (int)item.Protocol;

            DotNetBarHelper.SelectItemInComboTree(item.CredentialsId, this.comboBoxCredentials);

            // A stored custom user name means the entry carries a Base64 password, which is
            // decoded to bytes and turned back into clear text for the password box.
            if (!String.IsNullOrEmpty(item.CustomUsername))
            {
                textBoxCustomPassword.Text = prileno.vSIT2.vSecureIT2.GetClearTextPassword(Convert.FromBase64String(item.CustomPassword));
                textBoxCustomUsername.Text = item.CustomUsername;

                // Changing Checked raises CheckedChanged, which enables the custom fields and
                // disables the credential tree.
                checkBoxCustomCreds.Checked = true;
            }
            else
            {
                this.checkBoxCustomCreds.Checked = false;
            }

            // Same clamping as in FillServerList: a negative place becomes index 0.
            int place = (int)item.ConnectionPlace;

            if (place < 0)
                place = 0;

            this.comboBoxDisplay.SelectedIndex = place;
        }
        #endregion
        #endregion

        #region Private GetConnParams
        /// <summary>
        /// get connparams
        /// </summary>
        /// <param name="servername"></param>
        /// <returns></returns>
        private ConnectionParameter GetConnParams(string servername)
        {
            // Starts from a fresh copy of the default connection each time, so values not set
            // below keep their defaults.
            m_ConnParams = new ConnectionParameter(DataAccessor.ID_DEFAULT_CONNECTION);

            // Custom credentials are used only when the box is checked and a user name is typed;
            // checked with an empty user name falls through to the tree selection.
            if (checkBoxCustomCreds.Checked && !String.IsNullOrEmpty(textBoxCustomUsername.Text))
            {
                //set custom cred
                m_ConnParams.CredentialsParameter = new CredentialsParameter();
                m_ConnParams.CredentialsParameter.CredentialsProperties = new CredentialsProperties();
                // The typed user name is split into user and domain parts by CredSyncHelper, and
                // the password is passed through SetClearTextPassword before it is stored.
                m_ConnParams.CredentialsParameter.CredentialsProperties.Username = CredSyncHelper.GetUsernameFromFieldUsername(textBoxCustomUsername.Text);
                m_ConnParams.CredentialsParameter.CredentialsProperties.Domain = CredSyncHelper.GetDomainFromFieldUsername(textBoxCustomUsername.Text);
                m_ConnParams.CredentialsParameter.CredentialsProperties.Password = prileno.vSIT2.vSecureIT2.SetClearTextPassword(textBoxCustomPassword.Text);
                m_ConnParams.CredentialsParameter.CredentialsProperties.AlwaysPromptForPassword = false;

                m_ConnParams.CredentialsParameter.BaseItem = new CloudAdminAPI.DataObjects.BaseItem();
                m_ConnParams.CredentialsParameter.BaseItem.Private = false;
            }
            else
            {
                Guid credentials = Guid.Empty;

                // Index 0 is not used, so then no stored credentials are attached and the default
                // connection's credentials stay in place.
                if (this.comboBoxCredentials.SelectedIndex > 0)
                {
                    // Assumes the selected node's Tag is a Guid and that BaseItemGet finds an item
                    // for it; only items of the Credential node type are attached.
                    credentials = (Guid)this.comboBoxCredentials.SelectedNode.Tag;

                    //check whether it really is credentials
                    if (DataAccessor.BaseItemGet(credentials).NodeTypeId == CloudAdminAPI.BaseIds.NodeTypeIds.Credential)
                    {
                        m_ConnParams.CredentialsParameter = StandardItemHelper.GetCredentials(credentials);

                        if (m_ConnParams.ConnectionCredentialsProperties == null)
                            m_ConnParams.ConnectionCredentialsProperties = new AssignedCredentialsProperties();

                        m_ConnParams.ConnectionCredentialsProperties.CredentialsId = credentials;
                    }
                }
            }

            // Gives the result the fixed quick-connect id rather than the default connection's id.
            m_ConnParams.BaseItem.ItemId = ConnectionManager.ID_FOR_QUICKCONNECT;

            string dest = servername;
            
            string port = string.Empty;

            if (dest!=string.Empty) // Quickconnect does not work if there is no server name typed in
            {
                int posport = dest.LastIndexOf(':');
                int posprot = dest.LastIndexOf("//");

                if (posport == posprot -1) //check if we have a double :: so we want to have the :
                    dest = dest;
                else if (posport < 0)//not found - means no port in hostname
                    dest = dest;
                else
                {
                    dest = dest.Substring(0, posport);

                    port = servername.Substring(posport + 1);
                }
            }
            else
                dest = dest;


            // The protocol comes straight from the combo index, e.g. index 2 (VNC) is cast to enum
            // value 2.
            ConnectionProtocols protocol = (ConnectionProtocols)comboBoxProtocol.SelectedIndex;

            m_ConnParams.BaseItem.Text = dest;
            m_ConnParams.BaseItem.ImageId = CloudAdminAPI.BaseIds.ImageIds.Connection; //#21272

            if (m_ConnParams.ConnectionProperties == null)
                m_ConnParams.ConnectionProperties = new ConnectionProperties();

            m_ConnParams.ConnectionProperties.Destination = dest;           
            m_ConnParams.Protocol = protocol;
            m_ConnParams.ConnectionProperties.Protocol = protocol;

            if (m_ConnParams.DisplayProperties == null)
                m_ConnParams.DisplayProperties = new DisplayProperties();

            // A negative index (nothing selected) falls back to TabView; otherwise the index, e.g.
            // 1 for the window entry, is cast to ConnectionPlace.
            if (this.comboBoxDisplay.SelectedIndex < 0)//auto
            {
                m_ConnParams.ConnPlace = CloudAdminAPI.DataObjects.ConnectionPlace.TabView;
                m_ConnParams.DisplayProperties.ConnectionPlace = CloudAdminAPI.DataObjects.ConnectionPlace.TabView;
            }
            else
            {
                m_ConnParams.ConnPlace = (CloudAdminAPI.DataObjects.ConnectionPlace)this.comboBoxDisplay.SelectedIndex;
                m_ConnParams.DisplayProperties.ConnectionPlace = (CloudAdminAPI.DataObjects.ConnectionPlace)this.comboBoxDisplay.SelectedIndex;
            }
            

            // The port text after the colon is used only when it is a plain integer. Otherwise,
            // or with no colon, Port keeps the value loaded from the default connection.
            int parsedPort;
            if (port != string.Empty && Int32.TryParse(port, out parsedPort))
                m_ConnParams.Port=parsedPort;

            m_ConnParams.QuickConnect = true;
            // Copies the final port, either parsed from the server text or inherited from the
            // default connection.
            m_ConnParams.QuickConnectPort = m_ConnParams.Port;

            return m_ConnParams;
        }
        #endregion

        #region Dis/Enable Buttons
        /// <summary>
        /// EnableDisableBasedOnControllList
        /// </summary>
        private void EnableDisableConnectButton()
        {
            // Any non-empty text enables Connect, including text made only of spaces.
            this.buttonXConnect.Enabled = this.comboBoxServerName.Text != "";
        }
        #endregion

        private void checkBoxXCloseAfterConnect_CheckedChanged(object sender, EventArgs e)
        {
            CloudAdminCommon.DataObjects.InternalSettings li = ConfigDataAccessor.InternalSettings;

            // Stores the inverse of the checkbox and writes the settings object back through the
            // property setter so the change is saved.
            li.QuickConnectCloseAfterConnect = !checkBoxXCloseAfterConnect.Checked;

            ConfigDataAccessor.InternalSettings = li;
        }

        public void ResetHistory()
        {
            // Resets all combos to their first entries and empties the history list in the combo;
            // clearing the text raises TextChanged, which disables Connect.
            comboBoxCredentials.SelectedIndex = 0;
            this.comboBoxProtocol.SelectedIndex = 0;
            this.comboBoxDisplay.SelectedIndex = 0;
            this.comboBoxServerName.Text = String.Empty;
            this.comboBoxServerName.Items.Clear();
        }

        /// <summary>
        /// Toggle controls based on checked state
        /// </summary>
        private void checkBoxCustomCreds_CheckedChanged(object sender, EventArgs e)
        {
            // The two credential sources are mutually exclusive: custom mode disables the tree and
            // enables the user name and password fields, and the Add button works only in custom
            // mode.
            bool custom = checkBoxCustomCreds.Checked;

            labelCred.Enabled = !custom;
            comboBoxCredentials.Enabled = !custom;
            buttonXAdd.Enabled = custom;

            labelCustomUsername.Enabled = custom;
            labelCustomPassword.Enabled = custom;
            textBoxCustomUsername.Enabled = custom;
            textBoxCustomPassword.Enabled = custom;
        }

        private void buttonXAdd_Click(object sender, EventArgs e)
        {
            // Prefills the dialog with the typed user name and password; the result is not read
            // here, and the new credentials appear after the next tree refresh when the drop-down
            // opens.
            CloudAdminCommon.Dialogs.AddCredentialsForm af = new CloudAdminCommon.Dialogs.AddCredentialsForm(textBoxCustomUsername.Text, textBoxCustomPassword.Text);
            af.ShowDialog();
        }
    }
}
