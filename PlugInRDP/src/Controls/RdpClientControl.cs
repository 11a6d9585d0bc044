/*
 * Hosts an embedded RDP client inside a WinForms user control and adapts it to the host
 * application's client-control interfaces. Connect stores the connection and credential
 * parameters, translates them in SetParams into settings on the inner RdpControl, and then starts
 * the session; Reconnect, Disconnect and the full-screen methods act on that same control. Events
 * from the RdpControl are relayed to the container. The disconnect handler uses the reason code
 * and the configured retry policy to choose between a message, an inline reconnect button, a retry
 * dialog and a timed automatic retry. m_CloseOnDisconnect and m_ReconnectAttempts carry state
 * between Reconnect, the disconnect handler and the retry timer.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using prileno.vSIT2;
using PlugInRDP.RDPControl;
using CloudAdminCommon.Interfaces;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Helper;
using System.DirectoryServices;
using CloudAdminAPI.Access;
using CloudAdminAPI.DataObjects;
using CloudAdminCommon.Access;
using CloudAdminCommon.User;
using CloudAdminAPI.User;
using CommonHelper.Directory;
using CloudAdminCommon;
using static CloudAdminCommon.DataObjects.CredentialsProperties;
using PlugInRDP.DataObjects;

namespace PlugInRDP.Controls
{
    /// <summary>
    /// Implements several client-control interfaces over the single RdpControl created in the
    /// constructor. Nearly every public member delegates to that one instance, so it must exist
    /// before properties such as SmartSize or DesktopWidth are read.
    /// </summary>
    public class RdpClientControl : UserControl, IClientControl, IClientControlSpan, IClientControlMultiMonitor, IClientControlReconnect, IClientControlHandleWindowMessages, IClientControlLoginCompleted
    {
        /// <summary>
        /// The embedded client. InitRdpControl creates it once, and most members of this class read
        /// it.
        /// </summary>
        private RdpControl m_rdpControl;
        /// <summary>
        /// Together with m_CredParams, kept from the last Connect so the disconnect handler can
        /// call Connect again with the same values during a same-window reconnect.
        /// </summary>
        private ConnectionParameter m_connParams;
        private CredentialsParameter m_CredParams;
        /// <summary>
        /// Logon options read in SetParams and applied in rdpControl_OnConnected, which checks them
        /// for null before sending any keys.
        /// </summary>
        private RDPLogonProperties m_RdpLogonProperties;
        /// <summary>
        /// Drives automatic reconnects. TryReconnect sets its interval and starts it, and the Tick
        /// handler AutomaticConnectRetry stops it before calling Reconnect, so each scheduled retry
        /// fires only once.
        /// </summary>
        private System.Windows.Forms.Timer m_Timer = new System.Windows.Forms.Timer();
        /// <summary>
        /// Counts the retries scheduled by TryReconnect since the last successful connect.
        /// rdpControl_OnConnected resets it to zero, and TryReconnect compares it against the
        /// configured maximum.
        /// </summary>
        private int m_ReconnectAttempts;
        /// <summary>
        /// When true, a disconnect ends the session for the container. Reconnect clears it for
        /// same-window reconnects so rdpControl_OnDisconnected knows to connect again. Connect and
        /// that handler both set it back to true.
        /// </summary>
        private bool m_CloseOnDisconnect = true;
        /// <summary>
        /// Set to true by the disconnect handler just before it reconnects in the same window, and
        /// exposed through ConnectUsingExistingPosition for the container to read.
        /// </summary>
        private bool m_ConnectUsingExistingPosition;
        private CloudAdminAPI.Interfaces.IBaseItem m_BaseItem = null;
        private System.ComponentModel.IContainer components = null;
        /// <summary>
        /// These four controls are created only when AddReconnectButtonToControl runs, so they stay
        /// null until a failure is shown with the reconnect button.
        /// </summary>
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.Button buttonReconnect;
        private System.Windows.Forms.Label labelMsg1;
        private System.Windows.Forms.Label labelMsg2;

        /// <summary>
        /// Two parallel menu trees are built. The items without a suffix go into the toolbar list
        /// and the items ending in 2 go into the context-menu list. A ToolStripItem has only one
        /// owner, so the same instance could not appear in both menus. Both trees share the same
        /// click handlers.
        /// </summary>
        private ToolStripMenuItem btnRDP = new ToolStripMenuItem();
        private ToolStripMenuItem btnRDP2 = new ToolStripMenuItem();
        private ToolStripMenuItem btnRdpSmartSizing = new ToolStripMenuItem();
        private ToolStripMenuItem btnRdpSmartSizing2 = new ToolStripMenuItem();
        private ToolStripMenuItem btnRdpLogOffUserSession = new ToolStripMenuItem();
        private ToolStripMenuItem btnRdpLogOffUserSession2 = new ToolStripMenuItem();
        private ToolStripMenuItem btnRdpSendCtrlAltDel = new ToolStripMenuItem();
        private ToolStripMenuItem btnRdpSendCtrlAltDel2 = new ToolStripMenuItem();

        /// <summary>
        /// Returns the instance that InitRdpControl created. Changes made through it bypass this
        /// wrapper's own state, such as the smart-sizing check marks on the menu items.
        /// </summary>
        public RdpControl RdpControl
        {
            get
            {
                return m_rdpControl;
            }
        }

        //event for changes of connection status
        public event CloudAdminCommon.Interfaces.ClientEventHandlerDelegate OnConnected;
        //event that occurs if connection to the remote desktop has been closed
        public event CloudAdminCommon.Interfaces.ClientEventHandlerDelegate OnDisconnected;
        //event that occurs if the plugin wants to leave full screen
        public event CloudAdminCommon.Interfaces.ClientEventHandlerDelegate OnRequestLeaveFullScreen;
        //event that occurs if the plugin wants to go full screen
        public event CloudAdminCommon.Interfaces.ClientEventHandlerDelegate OnRequestGoFullScreen;
        //Event that occurs if the container should minimize
        public event CloudAdminCommon.Interfaces.ClientEventHandlerDelegate OnRequestContainerMinimize;
        //Event that occurs if the container should handle close
        public event CloudAdminCommon.Interfaces.ClientEventHandlerDelegate OnConfirmClose;
        //event that occures after login
        public event CloudAdminCommon.Interfaces.ClientEventHandlerDelegate OnLoginCompleted;

        /// <summary>
        /// Creates the client and wires its events, then builds the menu items. No connection is
        /// started until Connect is called.
        /// </summary>
        public RdpClientControl()
        {
            InitRdpControl();
            CreateMenuItems();
        }

        /// <summary>
        /// Forwards a window message to the embedded client when one exists. The message is passed
        /// by reference, so any change the client makes to it reaches the caller.
        /// </summary>
        public void HandleWindowMessages(ref Message m)
        {
            if(RdpControl != null)
            {
                RdpControl.HandleWindowMessages(ref m);
            }
        }

        /// <summary>
        /// Builds both RDP menu trees. Each tree holds the smart sizing, log-off and Ctrl+Alt+Del
        /// entries, separated by new ToolStripSeparator instances, because a separator, like any
        /// item, can have only one parent.
        /// </summary>
        private void CreateMenuItems()
        {
            btnRDP.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;
            btnRDP.ImageTransparentColor = System.Drawing.Color.Magenta;
            btnRDP.Name = "btnRDP";
            btnRDP.Size = new System.Drawing.Size(60, 22);
            btnRDP.Image = CloudAdminResources.ProtocolImages.RDP;
            btnRDP.Text = "RDP";

            btnRDP.DropDownItems.Add(btnRdpSmartSizing);
            btnRDP.DropDownItems.Add(new ToolStripSeparator());
            btnRDP.DropDownItems.Add(btnRdpLogOffUserSession);
            btnRDP.DropDownItems.Add(new ToolStripSeparator());
            btnRDP.DropDownItems.Add(btnRdpSendCtrlAltDel);

            btnRDP2.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;
            btnRDP2.ImageTransparentColor = System.Drawing.Color.Magenta;
            btnRDP2.Name = "btnRDP2";
            btnRDP2.Size = new System.Drawing.Size(60, 22);
            btnRDP2.Image = CloudAdminResources.ProtocolImages.RDP;
            btnRDP2.Text = "RDP";

            btnRDP2.DropDownItems.Add(btnRdpSmartSizing2);
            btnRDP2.DropDownItems.Add(new ToolStripSeparator());
            btnRDP2.DropDownItems.Add(btnRdpLogOffUserSession2);
            btnRDP2.DropDownItems.Add(new ToolStripSeparator());
            btnRDP2.DropDownItems.Add(btnRdpSendCtrlAltDel2);

            // Both smart-sizing items use one handler, which keeps their check marks equal.
            btnRdpSmartSizing.Name = "btnRdpSmartSizing";
            btnRdpSmartSizing.Text = PlugInRDP.Properties.Resources.Connection_MenuExtension_SmartSizing;
            btnRdpSmartSizing.Click += new System.EventHandler(this.btnRdpSmartSizing_Click);

            btnRdpSmartSizing2.Name = "btnRdpSmartSizing2";
            btnRdpSmartSizing2.Text = PlugInRDP.Properties.Resources.Connection_MenuExtension_SmartSizing;
            btnRdpSmartSizing2.Click += new System.EventHandler(this.btnRdpSmartSizing_Click);

            btnRdpLogOffUserSession.Name = "btnRdpLogOffUserSession";
            btnRdpLogOffUserSession.Text = PlugInRDP.Properties.Resources.Connection_MenuExtension_LogOffCurrentUser;
            btnRdpLogOffUserSession.Click += new EventHandler(btnRdpLogOffUserSession_Click);

            btnRdpLogOffUserSession2.Name = "btnRdpLogOffUserSession";
            btnRdpLogOffUserSession2.Text = PlugInRDP.Properties.Resources.Connection_MenuExtension_LogOffCurrentUser;
            btnRdpLogOffUserSession2.Click += new EventHandler(btnRdpLogOffUserSession_Click);

            btnRdpSendCtrlAltDel.Name = "btnRdpSendCtrlAltDel";
            btnRdpSendCtrlAltDel.Text = PlugInRDP.Properties.Resources.Connection_MenuExtension_SendCtrlAltDel;
            btnRdpSendCtrlAltDel.Click += new EventHandler(btnRdpSendCtrlAltDel_Click);

            btnRdpSendCtrlAltDel2.Name = "btnRdpSendCtrlAltDel2";
            btnRdpSendCtrlAltDel2.Text = PlugInRDP.Properties.Resources.Connection_MenuExtension_SendCtrlAltDel;
            btnRdpSendCtrlAltDel2.Click += new EventHandler(btnRdpSendCtrlAltDel_Click);
        }

        /// <summary>
        /// Logs off the remote user session through a helper keyed by the item id of the
        /// connection's base item. It relies on Connect having already set m_connParams.
        /// </summary>
        private void btnRdpLogOffUserSession_Click(object sender, EventArgs e)
        {
            WindowsShutdownRestartHelper.UserSessionLogOff(m_connParams.BaseItem.ItemId, m_connParams);
        }

        /// <summary>
        /// Activates the embedded client first and then sends Ctrl+Alt+Del through it. The items in
        /// both menu trees use this handler.
        /// </summary>
        private void btnRdpSendCtrlAltDel_Click(object sender, EventArgs e)
        {
            m_rdpControl.ActivateRdpControl();
            m_rdpControl.SendCtrlAltDel();
        }

        /// <summary>
        /// Toggles smart sizing on the client and copies the new state to both menu items, so
        /// either menu shows the same check mark. Example: if smart sizing is off before the click,
        /// SmartSize becomes true and both items are checked.
        /// </summary>
        private void btnRdpSmartSizing_Click(object sender, EventArgs e)
        {
            this.SmartSize = !this.SmartSize;
            btnRdpSmartSizing.Checked = this.SmartSize;
            btnRdpSmartSizing2.Checked = btnRdpSmartSizing.Checked;
        }

        /// <summary>
        /// Each read returns a new list that holds the same btnRDP instance, so repeated reads
        /// share one menu item rather than copies of it.
        /// </summary>
        public List<ToolStripItem> AdministrationToolbarMenuItems
        {
            get {
                ToolStripMenuItem item = btnRDP;
                return new List<ToolStripItem>() { item };
            }
        }

        /// <summary>
        /// Returns btnRDP2, the twin of the toolbar item, for context menus, following the same
        /// one-new-list-per-read pattern.
        /// </summary>
        public List<ToolStripItem> AdministrationContextMenuItems
        {
            get
            {
                ToolStripMenuItem item = btnRDP2;
                return new List<ToolStripItem>() { item };
            }
        }

        //initializes the containerControl (but does not connect)
        private void InitRdpControl()
        {
            //instantiate the remote desktop client
            this.Controls.Clear();
            // Controls.Clear runs first so only the new client remains as a child. The client is
            // added only at the end, after its events are wired.
            m_rdpControl = new RdpControl();

            //fill the whole container control
            m_rdpControl.Dock = DockStyle.Fill;

            m_rdpControl.TabIndex = 0;

            //connect the events
            m_rdpControl.OnConnected += rdpControl_OnConnected;
            // Each subscribed client event has a relay handler in the event-handler region.
            // Together these handlers map client events to this control's events and to its retry
            // logic.
            m_rdpControl.OnLoginComplete += rdpControl_OnLoginCompleted;
            m_rdpControl.OnDisconnected += rdpControl_OnDisconnected;
            m_rdpControl.OnRequestContainerMinimize += rdpControl_OnRequestContainerMinimize;
            m_rdpControl.OnConfirmClose += rdpControl_OnConfirmClose;
            m_rdpControl.OnFatalError += rdpControl_OnFatalError;

            //initialize the reconnect timer
            m_Timer.Tick += new EventHandler(AutomaticConnectRetry);

            // Docked to fill, the client occupies the whole control until
            // AddReconnectButtonToControl hides it.
            this.Controls.Add(m_rdpControl);
        }

        /// <summary>
        /// Same forwarding as HandleWindowMessages, except that it checks the field directly
        /// instead of going through the property.
        /// </summary>
        public void _WndProc(ref System.Windows.Forms.Message m)
        {
            if (m_rdpControl != null)
            {
                m_rdpControl.HandleWindowMessages(ref m);
            }
        }

        #region IPluginControl Members

        //function returns the plugin version as a string
        public static string GetVersion()
        {
            // Static, so the version can be read without a connected instance. The value comes
            // from RdpControl's static Version.
            return RdpControl.Version.ToString();
        }

        /// <summary>
        /// A static capability flag. rdpControl_OnDisconnected also reads it to choose between the
        /// two messages for reason 2825.
        /// </summary>
        public static bool SupportsNLA
        {
            get {
                return RdpControl.SupportsNLA;
            }
        }

        //property that can be read to see if the connection is smart sized
        public bool SmartSize
        {
            // Reads and writes the client directly. Only btnRdpSmartSizing_Click and SetParams
            // also update the menu check marks.
            get
            {
                return m_rdpControl.SmartSize;
            }
            set
            {
                m_rdpControl.SmartSize = value;
            }
        }

        //function that starts a new with the passed connection parameters
        public bool Connect(ConnectionParameter connParams, CredentialsParameter credParams)
        {
            // Resets m_CloseOnDisconnect so that both a fresh connect and a repeated connect start
            // with disconnects closing the session. SetParams runs outside the try block, so its
            // exceptions propagate to the caller; only exceptions from the client's Connect give a
            // false result. SetParams can also return early, after a hostname or LAPS failure,
            // without throwing, and the connect below still runs.
            m_CloseOnDisconnect = true;
            bool functionReturnValue = true;
            m_BaseItem = connParams.BaseItem;
            //store the parameters
            this.SetParams(connParams, credParams);
            try
            {
                m_rdpControl.ThrowReflectionErrors = true;
                //connect to
                m_rdpControl.Connect();
                m_rdpControl.ThrowReflectionErrors = false;
            }
            catch (Exception)
            {
                //return false if something goes wrong
                functionReturnValue = false;
            }
            return functionReturnValue;
        }

        //function to disconnect an established connection
        public void Disconnect()
        {
            // Picks one of three disconnect strategies from the ConnectionManager flags, checked
            // in order: dispose the client, disconnect on a BackgroundWorker thread, or disconnect
            // on the calling thread. Exceptions from any of them are swallowed.
            try
            {
                if (ConnectionManager.DisposeRdpConnections)
                {
                    m_rdpControl.Dispose();
                }
                else if (ConnectionManager.DisconnectInOwnThread)
                {
                    //use another thread
                    BackgroundWorker oKillThread = new BackgroundWorker();
                    // The worker has no completion handler. Disconnect returns at once while
                    // KillThread_DoWork runs on a thread-pool thread.
                    oKillThread.DoWork += KillThread_DoWork;
                    oKillThread.RunWorkerAsync();
                }
                else
                {
                    //disconnect in current thread
                    m_rdpControl.Disconnect();
                }
            }
            catch (Exception)
            {
            }
        }

        private void KillThread_DoWork(object sender, DoWorkEventArgs e)
        {
            m_rdpControl.Disconnect();
        }

        /// <summary>
        /// Read by the container after a disconnect. It is false only during a same-window
        /// Reconnect, from the Reconnect call until the handler's new Connect.
        /// </summary>
        public bool CloseOnDisconnect
        {
            get {
                return m_CloseOnDisconnect;
            }
        }

        public bool ConnectUsingExistingPosition
        {
            get {
                return m_ConnectUsingExistingPosition;
            }
            set {
                m_ConnectUsingExistingPosition = value;
            }
        }

        //function to disconnect and reconnect the session
        public bool Reconnect()
        {
            // When the session is connected and ReconnectUseSameWindow is set, this method only
            // disconnects and returns true. The new connect then happens in
            // rdpControl_OnDisconnected, which sees m_CloseOnDisconnect as false. In every other
            // case the client connects again directly, after a disconnect if it was connected. Any
            // exception returns false.
            try
            {
                if(m_rdpControl.IsConnected)
                {
                    if(ConfigDataAccessor.ConnectionSettings.ReconnectUseSameWindow)
                    {
                        m_CloseOnDisconnect = false;
                    }
                    m_rdpControl.Disconnect();

                    if(!m_CloseOnDisconnect)
                    {
                        return true;
                    }
                }
                
                // Same pattern as Connect but without SetParams, so the settings already on the
                // client are reused.
                m_rdpControl.ThrowReflectionErrors = true;
                m_rdpControl.Connect();
                m_rdpControl.ThrowReflectionErrors = false;
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        //function to span the window on all monitors
        public void Span()
        {
            // Spanning sets the same full-screen flag as FullScreen but raises no container event.
            SetRdpFullscreen(true);
        }

        //function to enter full screen mode
        public void FullScreen()
        {
            // The client switches first, then the container is asked to follow through the event.
            SetRdpFullscreen(true);
            if(OnRequestGoFullScreen != null)
            {
                OnRequestGoFullScreen();
            }
        }

        //function to leave full screen mode
        public void LeaveFullScreen()
        {
            SetRdpFullscreen(false);
            if(OnRequestLeaveFullScreen != null)
            {
                OnRequestLeaveFullScreen();
            }
        }

        /// <summary>
        /// Only toggles the client's flag. SetParams resets it to false on every connect.
        /// </summary>
        private void SetRdpFullscreen(bool fullscreen)
        {
            m_rdpControl.Fullscreen = fullscreen;
        }

        public int DesktopWidth
        {
            get {
                return m_rdpControl.DesktopWidth;
            }
        }

        public int DesktopHeight
        {
            get {
                return m_rdpControl.DesktopHeight;
            }
        }

        /// <summary>
        /// Always false: this control never reports that it adjusted its size.
        /// </summary>
        public bool SizeAdjusted
        {
            get {
                return false;
            }
        }
        #endregion

        #region EventHandler of RDPControl

        /// <summary>
        /// Relays the close request and always answers true to the client, whether or not the
        /// container has a handler.
        /// </summary>
        private bool rdpControl_OnConfirmClose(object sender, System.EventArgs e)
        {
            if (OnConfirmClose != null)
            {
                OnConfirmClose();
            }
            return true;
        }

        private void rdpControl_OnRequestContainerMinimize(object sender, System.EventArgs e)
        {
            if (OnRequestContainerMinimize != null)
            {
                OnRequestContainerMinimize();
            }     
        }

        /// <summary>
        /// Chooses the user feedback from the disconnect reason. Reasons 2825 and 2308 get fixed
        /// messages, a listed set of codes and any value up to 3 stay silent, and all other reasons
        /// go through the RetryConnectFails policy. The Button path, Yes in the retry dialog, and a
        /// scheduled automatic retry all return early, so OnDisconnected is not raised. Every other
        /// path raises OnDisconnected and then connects again if a same-window Reconnect cleared
        /// m_CloseOnDisconnect.
        /// </summary>
        private void rdpControl_OnDisconnected(object sender, RdpControl.OnDisconnectedEventArgs e)
        {
            string sSERVER = m_rdpControl.Hostname;

            // The message chosen depends on SupportsNLA. The host name and the reason code are
            // formatted into both variants.
            if(e.DisconnectReason == 2825)
            {
                if (!SupportsNLA)
                {
                    //NLA not supported
                    MessagesAccessor.Messages.AddMessage(this, CloudAdminAPI.Access.MessageTypes.Warning, string.Format(PlugInRDP.Properties.Resources.MessageBox_Warning_RDPClient_Disconnect_NLANotSupported, sSERVER, e.DisconnectReason, string.Empty));
                }
                else
                {
                    //NLA not enabled
                    MessagesAccessor.Messages.AddMessage(this, CloudAdminAPI.Access.MessageTypes.Warning, string.Format(PlugInRDP.Properties.Resources.MessageBox_Warning_RDPClient_Disconnect_NLANotEnabled, sSERVER, e.DisconnectReason, string.Empty));
                }
            }
            else if(e.DisconnectReason == 2308)
            {
                //get reason description
                string sDescription = m_rdpControl.GetDisconnectErrorDescription(e.DisconnectReason);
                // An empty description suppresses the message entirely for this reason. The detail
                // text is the description followed by a fixed resource line.
                if(sDescription != "")
                {
                    MessagesAccessor.Messages.AddMessage(this, 
                        CloudAdminAPI.Access.MessageTypes.Warning, 
                        string.Format(PlugInRDP.Properties.Resources.MessageBox_Warning_RDPClient_Disconnect_Error, sSERVER, e.DisconnectReason, sDescription), 
                        sDescription + Environment.NewLine + PlugInRDP.Properties.Resources.MessageBox_Warning_RDPClient_Disconnect_SocketClosedError);
                }
            }
            else if(e.DisconnectReason == 7943 ||
            e.DisconnectReason == 2824 ||
            e.DisconnectReason == 1289 ||
            e.DisconnectReason == 263 ||
            e.DisconnectReason <= 3)
            {
                //do not show error message
            }
            else
            {
                // The description is fetched before any policy runs. If it is empty, no policy
                // runs and control falls through to OnDisconnected.
                string sDescription = m_rdpControl.GetDisconnectErrorDescription(e.DisconnectReason);
                //error
                //get reason description
                if (sDescription != "")
                {
                    //add reconnect button
                    if(ConfigDataAccessor.ConnectionSettings.RetryConnectFails == CloudAdminCommon.DataObjects.ConnectionSettings.RetryConnectFailedTypes.Button)
                    {
                        // Replaces the session view with labels and a reconnect button. Returning
                        // here skips OnDisconnected, so the control stays in place for the user to
                        // click.
                        AddReconnectButtonToControl(string.Format(PlugInRDP.Properties.Resources.MessageBox_Warning_RDPClient_Disconnect_Error, sSERVER, e.DisconnectReason, sDescription), sDescription);
                        return;
                    }
                    //show error message and a retry button
                    else if(ConfigDataAccessor.ConnectionSettings.RetryConnectFails == CloudAdminCommon.DataObjects.ConnectionSettings.RetryConnectFailedTypes.ErrorMessageWithRetry)
                    {
                        // Blocking dialog with Yes and No buttons. Only Yes reconnects and returns
                        // early; No falls through to OnDisconnected, as the plain message path
                        // does.
                        DevComponents.DotNetBar.eTaskDialogResult result = MessagesAccessor.Messages.AddMessage(this, 
                            CloudAdminAPI.Access.MessageTypes.Warning, 
                            string.Format(PlugInRDP.Properties.Resources.MessageBox_Warning_RDPClient_Disconnect_Error, sSERVER, e.DisconnectReason, sDescription), 
                            sDescription,
                            false,
                            DevComponents.DotNetBar.eTaskDialogButton.Yes | 
                            DevComponents.DotNetBar.eTaskDialogButton.No);
                        if(result == DevComponents.DotNetBar.eTaskDialogResult.Yes)
                        {
                            Reconnect();
                            return;
                        }
                    }
                    //try to reconnect
                    else if(ConfigDataAccessor.ConnectionSettings.RetryConnectFails == CloudAdminCommon.DataObjects.ConnectionSettings.RetryConnectFailedTypes.AutomaticReconnect)
                    {
                        // True means a retry is now scheduled on m_Timer. False means the attempts
                        // are used up or the code is not listed, and the handler continues to
                        // OnDisconnected without showing any message here.
                        if(TryReconnect(e))
                        {
                            return;
                        }
                    }
                    //just show the error message
                    else
                    {
                        MessagesAccessor.Messages.AddMessage(this, 
                            CloudAdminAPI.Access.MessageTypes.Warning, 
                            string.Format(PlugInRDP.Properties.Resources.MessageBox_Warning_RDPClient_Disconnect_Error, sSERVER, e.DisconnectReason, sDescription), 
                            sDescription);
                    }
                }
            }

            // Reached by every path that did not return early, after any message has been shown.
            if (OnDisconnected != null)
            {
                OnDisconnected();
            }

            // Second half of a same-window Reconnect. The flag is restored to true first, so a
            // disconnect during this new connect closes normally. ConnectUsingExistingPosition
            // becomes true before Connect applies the stored parameters again.
            if(!m_CloseOnDisconnect)
            {
                //RDP Reconnect we need another connect
                m_CloseOnDisconnect = true;
                m_rdpControl.ThrowReflectionErrors = true;
                m_ConnectUsingExistingPosition = true;
                Connect(m_connParams,m_CredParams);
                m_rdpControl.ThrowReflectionErrors = false;
            }
        }

        /// <summary>
        /// Shows the failure inline. The 3 x 5 grid centres its content: columns of 50%, 120 px and
        /// 50% put the button in the middle column, and rows of 50%, 60, 60, 60 and 50% put the two
        /// message labels and the button in the three fixed rows between equal spacers. Both labels
        /// span all three columns.
        /// </summary>
        private void AddReconnectButtonToControl(string msg1, string msg2)
        {
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.buttonReconnect = new System.Windows.Forms.Button();
            this.labelMsg1 = new System.Windows.Forms.Label();
            this.labelMsg2 = new System.Windows.Forms.Label();
            this.tableLayoutPanel1.SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.tableLayoutPanel1.ColumnCount = 3;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanel1.Controls.Add(this.labelMsg1, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.labelMsg2, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.buttonReconnect, 1, 3);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 5;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(283, 240);
            this.tableLayoutPanel1.TabIndex = 2;
            // The button's click hides this panel and shows the client again before reconnecting;
            // see buttonReconnect_Click.
            this.buttonReconnect.Click += new System.EventHandler(this.buttonReconnect_Click);
            this.buttonReconnect.Dock = DockStyle.Fill;
            // 
            // buttonReconnect
            // 
            this.buttonReconnect.Location = new System.Drawing.Point(94, 108);
            this.buttonReconnect.MaximumSize = new System.Drawing.Size(120, 23);
            this.buttonReconnect.Name = "buttonReconnect";
            this.buttonReconnect.Size = new System.Drawing.Size(94, 23);
            this.buttonReconnect.TabIndex = 0;
            this.buttonReconnect.Text = PlugInRDP.Properties.Resources.Button_Reconnect;
            this.buttonReconnect.UseVisualStyleBackColor = true;
            // 
            // labelMsg1
            // 
            this.labelMsg1.Dock = DockStyle.Fill;
            this.labelMsg1.Location = new System.Drawing.Point(94, 108);
            this.labelMsg1.TextAlign = ContentAlignment.MiddleCenter;
            this.labelMsg1.Name = "labelMsg1";
            this.labelMsg1.AutoSize = true;
            this.labelMsg1.TabIndex = 0;
            this.labelMsg1.Text = msg1;
            this.tableLayoutPanel1.SetColumnSpan(this.labelMsg1, 3);
            // 
            // labelMsg2
            // 
            this.labelMsg2.Dock = DockStyle.Fill;
            this.labelMsg2.Location = new System.Drawing.Point(94, 108);
            this.labelMsg2.TextAlign = ContentAlignment.MiddleCenter;
            this.labelMsg2.Name = "labelMsg2";
            this.labelMsg2.AutoSize = true;
            this.labelMsg2.TabIndex = 0;
            this.labelMsg2.Text = msg2;
            this.tableLayoutPanel1.SetColumnSpan(this.labelMsg2, 3);
            //
            this.m_rdpControl.Visible = false;
            this.Controls.Add(this.tableLayoutPanel1);
            this.tableLayoutPanel1.ResumeLayout();
            this.buttonReconnect.Visible = true;
        }

        /// <summary>
        /// Decides whether to schedule a retry. An empty or blank RetryReturnCodes means retry for
        /// any reason. Otherwise the list is split on semicolons, commas and spaces and must
        /// contain the reason. Example with a maximum of 3: the first three qualifying disconnects
        /// schedule retries, and the fourth finds 3 &lt; 3 false, stops the timer and returns
        /// false. Any exception shows the wrong-input message and also returns false.
        /// </summary>
        private bool TryReconnect(RdpControl.OnDisconnectedEventArgs e)
        {
            try
            {
                bool bTryReconnect = false;
                //is the retry code list empty...
                if(ConfigDataAccessor.ConnectionSettings.RetryReturnCodes.Trim().Equals(string.Empty))
                {
                    //always retry if retry code list is empty
                    bTryReconnect = true;
                }
                //get the list
                string[] codes = ConfigDataAccessor.ConnectionSettings.RetryReturnCodes.Split(new char[] { ';', ',', ' ' });
                //wait how many seconds?
                int wait = ConfigDataAccessor.ConnectionSettings.RetryWaitTime;

                //have we already reached max attempts?
                if(m_ReconnectAttempts < ConfigDataAccessor.ConnectionSettings.RetryMaxAttempts)
                {
                    //check return codes
                    foreach(string code in codes)
                    {
                        // An entry that fails to parse leaves retCode at 0. This includes the
                        // single empty entry from an empty list and the empty entries between
                        // adjacent separators. This method only runs for reasons above 3, so 0
                        // never matches, and such entries count only when bTryReconnect is already
                        // true. Example: an empty list splits into one empty entry, and that entry
                        // still triggers the retry.
                        int retCode = 0;
                        try
                        {
                            retCode = Convert.ToInt32(code);
                        }
                        catch (Exception)
                        { }
                        if(bTryReconnect || (retCode == e.DisconnectReason))
                        {
                            //yep retry
                            //increment reconnect count
                            m_ReconnectAttempts += 1;
                            //reconnect after x milliseconds
                            m_Timer.Interval = wait * 1000;
                            // RetryWaitTime is in seconds, so a value of 5 gives an interval of
                            // 5000 ms. A value of 0 or less makes the Interval setter above throw,
                            // which lands in the outer catch. Stopping and starting a running
                            // timer begins the wait anew.
                            if(m_Timer.Enabled)
                            {
                                m_Timer.Stop();
                            }
                            m_Timer.Start();
                            return true;
                        }
                    }
                }
                else
                {
                    // Once the limit is reached, stopping here cancels any retry still pending
                    // from an earlier call.
                    m_Timer.Stop();
                }
            }
            catch(Exception ex)
            {
                MessagesAccessor.Messages.AddMessage(this,CloudAdminAPI.Access.MessageTypes.Error,PlugInRDP.Properties.Resources.MessageBox_Warning_AutomaticReconnect_WrongInput, ex);
            }
            return false;
        }

        /// <summary>
        /// Stopped first so the timer fires only once per scheduled retry. Reconnect then reuses
        /// the settings already on the client.
        /// </summary>
        private void AutomaticConnectRetry(System.Object sender, System.EventArgs args)
        {
            m_Timer.Stop();
            this.Reconnect();
        }

        private void rdpControl_OnLoginCompleted(object sender, EventArgs e)
        {
            if (OnLoginCompleted != null)
            {
                OnLoginCompleted();
            }
        }

        /// <summary>
        /// A successful connect resets the retry counter, so the attempt limit applies per run of
        /// consecutive failures. After raising OnConnected, the handler sends custom keys and then
        /// Return if the logon properties ask for them. Each send is preceded by the same
        /// WaitSecForSendReturn delay, so with both enabled and 2 seconds configured, the thread
        /// raising this event is blocked for 4 seconds in total.
        /// </summary>
        private void rdpControl_OnConnected(object sender, System.EventArgs e)
        {
            m_ReconnectAttempts = 0;
            if (OnConnected != null)
            {
                OnConnected();
            }

            //if we're connected and got a RDPLogonProperty -> preform the action
            if (m_RdpLogonProperties != null)
            {
                //if we need to press keys
                if (m_RdpLogonProperties.UseCustomKeys)
                {
                    //wait until we continue
                    if(m_RdpLogonProperties.WaitSecForSendReturn > 0)
                    {
                        System.Threading.Thread.Sleep(m_RdpLogonProperties.WaitSecForSendReturn * 1000);
                    }
                    //and press
                    m_rdpControl.SendCustomKeys(m_RdpLogonProperties.CustomKeys);
                }

                //if we need to send return
                if (m_RdpLogonProperties.SendReturn)
                {
                    //wait until we continue
                    if (m_RdpLogonProperties.WaitSecForSendReturn > 0)
                    {
                        System.Threading.Thread.Sleep(m_RdpLogonProperties.WaitSecForSendReturn * 1000);
                    }
                    //and send
                    m_rdpControl.SendReturn();
                }
            }
        }

        /// <summary>
        /// Reports the error only when the client supplies a description. It raises no event of
        /// this control and leaves the connection state to the client.
        /// </summary>
        private void rdpControl_OnFatalError(object sender, RdpControl.OnFatalErrorEventArgs e)
        {
            //get the error description
            string sDescription = m_rdpControl.GetFatalErrorDescription(e.ErrorCode);
            string sSERVER = m_rdpControl.Hostname;

            if (!string.IsNullOrEmpty(sDescription))
            {
                MessagesAccessor.Messages.AddMessage(this, CloudAdminAPI.Access.MessageTypes.Warning, string.Format(PlugInRDP.Properties.Resources.MessageBox_Warning_RDPClient_Fatal_Error, sSERVER, e.ErrorCode.ToString()), sDescription);
            }
        }

        /// <summary>
        /// These two relay handlers forward a client request unchanged to this control's matching
        /// event when it has subscribers.
        /// </summary>
        private void rdpControl_OnRequestLeaveFullScreen(object sender, EventArgs e)
        {
            if (OnRequestLeaveFullScreen != null)
            {
                OnRequestLeaveFullScreen();
            }
        }

        private void rdpControl_OnRequestGoFullScreen(object sender, EventArgs e)
        {
            if (OnRequestGoFullScreen != null)
            {
                OnRequestGoFullScreen();
            }
        }
        #endregion

        //function that sets the connection parameters to the remote desktop client
        private void SetParams(ConnectionParameter connParams, CredentialsParameter credParams)
        {
            // Applies the stored parameters to the client in this order: display, host, port,
            // security, console and Hyper-V overrides, redirection, experience, load balancing,
            // credentials, then gateway. Later steps can override earlier ones: for example, the
            // Hyper-V branch replaces hostname, port and smart sizing, and RestrictedAdmin forces
            // a console connection. A failure setting the hostname or reading a LAPS password
            // returns early and leaves every later setting unapplied.
            m_connParams = connParams;
            m_CredParams = credParams;
            //get connection settings
            RDPConnectionProperties oConnProps = (RDPConnectionProperties)PropertiesHelper.GetPropertyObjectFromList(connParams.Properties, typeof(RDPConnectionProperties));
            RDPExperienceProperties oExpProps = (RDPExperienceProperties)PropertiesHelper.GetPropertyObjectFromList(connParams.Properties, typeof(RDPExperienceProperties));
            RDPGatewayProperties oGWProps = (RDPGatewayProperties)PropertiesHelper.GetPropertyObjectFromList(connParams.Properties, typeof(RDPGatewayProperties));
            RDPLocalResourcesProperties oLocalRes = (RDPLocalResourcesProperties)PropertiesHelper.GetPropertyObjectFromList(connParams.Properties, typeof(RDPLocalResourcesProperties));
            RDPStartProgramProperties oStartProgram = (RDPStartProgramProperties)PropertiesHelper.GetPropertyObjectFromList(connParams.Properties, typeof(RDPStartProgramProperties));
            RDPLAPSProperties oLAPS = (RDPLAPSProperties)PropertiesHelper.GetPropertyObjectFromList(connParams.Properties, typeof(RDPLAPSProperties));
            m_RdpLogonProperties = (RDPLogonProperties)PropertiesHelper.GetPropertyObjectFromList(connParams.Properties, typeof(RDPLogonProperties));

            m_rdpControl.ConnectingText = PlugInRDP.Properties.Resources.RdpClient_Connecting_Text;
            m_rdpControl.DisconnectedText = PlugInRDP.Properties.Resources.RdpClient_Disconnected_Text;


            //SmartSize
            m_rdpControl.SmartSize = oExpProps.SmartSizing;
            // The menu check marks follow the configured value, so they match the client after
            // each connect.
            btnRdpSmartSizing.Checked = oExpProps.SmartSizing;
            btnRdpSmartSizing2.Checked = oExpProps.SmartSizing;

            //if the session has been moved to another window => no fullscreen
            m_rdpControl.Fullscreen = false;

            //adjust the window size
            int adjustedWidth = 0;
            int adjustedHeight = 0;

            // Sets the desktop size from ConnectionPlace. Both full-screen places use the
            // configured ResolutionX and ResolutionY. Container uses the control size when
            // AutoSize is set and the configured resolution otherwise. Any other place leaves 0 x
            // 0. Example: an auto-sized container of 283 x 240 gives a desktop of 283 x 238.
            if(connParams.DisplayProperties.ConnectionPlace == ConnectionPlace.FullscreenOnStartmonitor)
            {
                //really fullscreen => either set the auto-detected resolution or the configured one
                adjustedWidth = connParams.DisplayProperties.ResolutionX;
                adjustedHeight = connParams.DisplayProperties.ResolutionY;
            }
            else if(connParams.DisplayProperties.ConnectionPlace == ConnectionPlace.FullscreenOnAllMonitors)
            {
                //really fullscreen => either set the auto-detected resolution or the configured one
                adjustedWidth = connParams.DisplayProperties.ResolutionX;
                adjustedHeight = connParams.DisplayProperties.ResolutionY;
            }
            else if(connParams.DisplayProperties.ConnectionPlace == ConnectionPlace.Container)
            {
                if(connParams.DisplayProperties.AutoSize)
                {
                    adjustedWidth = this.Size.Width;
                    adjustedHeight = this.Size.Height - 2; // -2 because of the thin border
                }
                else
                {
                    //not so fullscreen => set the configured resolution
                    adjustedWidth = connParams.DisplayProperties.ResolutionX;
                    adjustedHeight = connParams.DisplayProperties.ResolutionY;
                }
            }

            //Set the desktop size
            m_rdpControl.DesktopWidth = adjustedWidth;
            m_rdpControl.DesktopHeight = adjustedHeight;
            //return true from OnRequestGoFullScreen for fullscreen settings
            m_rdpControl.HandleAsFullscreen = true;

            //set the connbar properties.. hide the connectionbar
            m_rdpControl.PinConnectionBar = false;
            m_rdpControl.DisplayConnectionBar = false;
            m_rdpControl.DisableConnectionBar = true;

            //set server
            try
            {
                //test that this does not throw an exception
                m_rdpControl.ThrowReflectionErrors = true;
                //set the server
                if(!string.IsNullOrEmpty(connParams.ConnectionProperties.Destination))
                {
                    //use the real connection information
                    m_rdpControl.Hostname = connParams.ConnectionProperties.Destination;
                }
                else if(!string.IsNullOrEmpty(connParams.ConnectionProperties.IpAddress))
                {
                    //use the ip address if no destination is specified
                    m_rdpControl.Hostname = connParams.ConnectionProperties.IpAddress;
                }
                else
                {
                    //use the server name
                    m_rdpControl.Hostname = connParams.BaseItem.Text;
                }
                // At this point the hostname has been set from Destination, or else IpAddress, or
                // else the base item's text. The Hyper-V branch below may replace it.
                m_rdpControl.ThrowReflectionErrors = false;
            }
            catch (Exception ex)
            {
                //the servername has illegal characters.. this should not happen.. show an error message
                MessagesAccessor.Messages.AddMessage(this,CloudAdminAPI.Access.MessageTypes.Warning,PlugInRDP.Properties.Resources.MessageBox_Warning_RDPClient_IllegalCharactersServerName, ex);
                // Returning here skips every remaining setting, but the caller's Connect still
                // runs with whatever values the client already holds.
                return;
            }

            //Plugins
            m_rdpControl.PluginsEnabled = oConnProps.PluginsEnabled;

            //set the port
            try
            {
                //test that this does not throw an exception
                m_rdpControl.ThrowReflectionErrors = true;
                // A quick connect with a positive port overrides the configured port; a
                // quick-connect port of 0 falls back to the connection properties. If either
                // assignment throws, the catch assigns the fixed fallback port instead.
                if (m_connParams.QuickConnect && m_connParams.QuickConnectPort > 0)
                {
                    m_rdpControl.Port = m_connParams.QuickConnectPort;
                }
                else
                {
                    m_rdpControl.Port = oConnProps.Port;
                }
                m_rdpControl.ThrowReflectionErrors = false;
            }
            catch (Exception)
            {
                //fall back to the default RDP port
                m_rdpControl.Port = 3389;
            }

            //Authentication Level
            m_rdpControl.AuthenticationLevel = (RdpControl.AuthenticationLevelMode)oConnProps.Authentication;
            // NLA is enabled exactly when DisableCredSSP is false. The numeric Authentication
            // value is cast straight to the client's enum, so both types must use the same
            // numbering.
            m_rdpControl.NLAEnabled = !oConnProps.DisableCredSSP;

            //console session
            m_rdpControl.ConnectToConsole = oConnProps.ConnectToConsole;
            // Special parameters only add to the configured values. The Console key forces a
            // console session. The HyperVConsole key switches to the Hyper-V console settings,
            // using HyperV-Host as the host and HyperV-ConsoleIdentifier as PCB when those keys
            // are present.
            if (connParams.SpecialParameters != null)
            {
                if(connParams.SpecialParameters.ContainsKey("Console"))
                {
                    m_rdpControl.ConnectToConsole = true;
                }
                //hyper-v console
                if (connParams.SpecialParameters.ContainsKey("HyperVConsole"))
                {
                    if(connParams.SpecialParameters.ContainsKey("HyperV-Host"))
                    {
                        m_rdpControl.Hostname = connParams.SpecialParameters["HyperV-Host"].ToString();
                    }

                    m_rdpControl.RelativeMouseMode = true;
                    m_rdpControl.SmartSize = true;

                    m_rdpControl.AuthenticationLevel = RdpControl.AuthenticationLevelMode.RequireAuth;
                    m_rdpControl.AuthenticationServiceClass = "Microsoft Virtual Console Service";
                    m_rdpControl.NLAEnabled = true;
                    m_rdpControl.NegotiateSecurityLayer = false;
                    if (connParams.SpecialParameters.ContainsKey("HyperV-ConsoleIdentifier"))
                    {
                        m_rdpControl.PCB = connParams.SpecialParameters["HyperV-ConsoleIdentifier"].ToString();
                    }
                    // Fixed port for the Hyper-V console; it replaces the port chosen earlier.
                    m_rdpControl.Port = 2179;

                    // The extended setting takes an object, so the flag is boxed first. The
                    // RestrictedAdmin branch below sets the same property in the same way.
                    object oValue = true;
                    m_rdpControl.ExtendedSettings.Property["DisableCredentialsDelegation"] = oValue;

                    m_rdpControl.MaxReconnectAttempts = 4;
                    m_rdpControl.MinInputSendInterval = 10;

                }
            }

            //Enhanced Connection Quality
            m_rdpControl.Compress = oConnProps.Compression ? 1 : 0;
            //Multimonitor
            m_rdpControl.UseMultiMon = oConnProps.UseMultiMonitor;

            //local resources

            //clipboard is on/off
            m_rdpControl.RedirectClipboard = oLocalRes.ClipBoard;
            //printers
            m_rdpControl.RedirectPrinters = oLocalRes.Printer;
            //serial ports
            m_rdpControl.RedirectPorts = oLocalRes.Serial;
            //smartcard
            m_rdpControl.RedirectSmartCards = oLocalRes.SmartCard;
            //drives
            m_rdpControl.RedirectDrives = oLocalRes.LocalDrives;
            //drives dynamically
            m_rdpControl.RedirectDrivesDynamically = oLocalRes.DynamicLocalDrives;
            //share specified drives
            m_rdpControl.SetRdpDrives(oLocalRes.RdpDrives);
            //share plug and play devices
            m_rdpControl.RedirectPnpDevices = oLocalRes.PlugAndPlayDevices;
            //dynamical plug and play
            m_rdpControl.RedirectPnpDevicesDynamically = oLocalRes.PlugAndPlayDevices;
            //keyboard mode
            m_rdpControl.RedirectKeys = (RdpControl.KeyboardMode)oLocalRes.KeyboardMode;

            //remote audio.. mode
            m_rdpControl.RedirectAudio = (RdpControl.RemoteAudioPlaybackMode)oLocalRes.RemoteAudioPlayback;
            //and recording..
            m_rdpControl.RedirectAudioRecording = (RdpControl.RemoteAudioRecordingMode)oLocalRes.RemoteAudioRecording;

            //Directx
            m_rdpControl.RedirectDirectX = oExpProps.DirectX;

            //Connection quality
            if (!oExpProps.DetectConnectionQuality)
            {
                //always use the best connection quality (at least RDP uses it only initial for a fast roundtrip
                m_rdpControl.NetworkConnectionType = RdpControl.ConnectionType.Lan;
            }
            else
            {
                //use rdp's autodetection
                m_rdpControl.NetworkConnectionType = RdpControl.ConnectionType.AutoDetect;
            }

            //Start Program
            m_rdpControl.StartProgramPath = CloudAdminCommon.Access.ExtAppManager.ParseArgs(oStartProgram.ExecutablePath, connParams.BaseItem.ItemId);
            // The working directory and the enable flag are copied unchanged, whereas the path
            // above was first passed through ExtAppManager.ParseArgs with the base item's id.
            m_rdpControl.StartProgramWorkingDirectory = oStartProgram.StartFolder;
            m_rdpControl.StartProgramEnabled = oStartProgram.StartProgram;

            //color depth
            m_rdpControl.ColorDepth = (RdpControl.ColorDepthBit)oExpProps.ColorDepth;

            //Desktop Background
            m_rdpControl.DisplayDesktopBackground = oExpProps.DesktopBackground;
            //ShowContentWhileDrag
            m_rdpControl.DisplayWindowDrag = oExpProps.ShowContentsWhileDraging;
            //Visual styles
            m_rdpControl.DisplayThemes = oExpProps.VisualStyles;
            //FontSmoothing
            m_rdpControl.FontSmoothingEnabled = oExpProps.FontSmoothing;
            //Desktop Composition (Transparent menus)
            m_rdpControl.DisplayDesktopComposition = oExpProps.DesktopComposition;
            //use bmp cache
            m_rdpControl.UseBitmapCaching = oExpProps.BitmapCaching;

            //load balancer information
            if (!string.IsNullOrEmpty(oConnProps.LoadBalancerInfo))
            {
                //the load balance information field must be supplied with an extra space
                //if the string length is not even the balance info will not be recognized
                //(max. string-length is 63 !!)
                string sLoadBalaceInfo = oConnProps.LoadBalancerInfo;
                // Example: "abc" has the odd length 3 and becomes "abc ", then "abc " plus CR LF,
                // which is 6 ASCII bytes and decodes as UTF-16 to 3 characters, two bytes per
                // character. An even-length value such as "ab" skips the padding and gives 4
                // bytes, or 2 characters. The padding keeps the byte count even, so no byte is
                // left over when the bytes are reinterpreted.
                if ((sLoadBalaceInfo.Length % 2) == 1)
                {
                    sLoadBalaceInfo += " ";
                }
                //the data shown in the field are the binary representation of them unicode numbers
                sLoadBalaceInfo += "\r\n";
                // The UTF-8 bytes are decoded as UTF-16, so the field holds the raw bytes packed
                // two per character rather than the readable text.
                byte[] utf8Bytes = System.Text.Encoding.UTF8.GetBytes(sLoadBalaceInfo);
                string sFieldData = System.Text.Encoding.Unicode.GetString(utf8Bytes);

                m_rdpControl.LoadBalanceInfo = sFieldData;
            }

            //LAPS configuration
            if (oLAPS.ActivateLAPS)
            {
                // LAPS takes precedence over SSO and stored credentials. The directory provider is
                // opened either for the domain of the current Windows identity or with the stored
                // credentials. The computer named by Destination is then searched with its name
                // escaped, and the ms-Mcs-AdmPwd attribute is read as the password. If the search
                // finds nothing, only a notice is shown and reading continues. Any exception shows
                // a notice and returns, which skips the credential and gateway settings.
                string sPassword = string.Empty;
                try
                {
                    //get the Access-Account / Windows Identity
                    DirProvider oProv = null;
                    if (oLAPS.UseWindowsIdentity)
                    {
                        oProv = Config.GetDirProvider.GetProvider(vCCUser.GetUserIdentity().Domain);
                    }
                    else
                    {
                        oProv = Config.GetDirProvider.GetProvider(credParams.CredentialsProperties.Domain, 
                            credParams.CredentialsProperties.Username, 
                            vSecureIT2.GetClearTextPassword(credParams.CredentialsProperties.Password));
                    }
                    //check if computer-object exists
                    if (oProv.SearchDirObject("(&(objectClass=computer)(name=" + EscapeLdapFilterValue(connParams.ConnectionProperties.Destination) + "))") == 0)
                    {
                        MessagesAccessor.Messages.AddMessage(this, CloudAdminAPI.Access.MessageTypes.Notice, "JALVOTRO-RemoteDesktop 2020", string.Format(PlugInRDP.Properties.Resources.ErrorReadLAPSComputer, connParams.ConnectionProperties.Destination));
                    }

                    sPassword = oProv.GetStringForSearchObject("ms-Mcs-AdmPwd");                    
                }
                catch(Exception ex)
                {
                    MessagesAccessor.Messages.AddMessage(this, CloudAdminAPI.Access.MessageTypes.Notice, PlugInRDP.Properties.Resources.ErrorReadLAPSPwd, ex);
                    return;
                }

                // The local admin name from the LAPS settings is paired with Destination as its
                // domain, and the client is told not to prompt.
                m_rdpControl.Username = oLAPS.LocalAdminLAPS;
                m_rdpControl.Domain = connParams.ConnectionProperties.Destination;

                m_rdpControl.Password = sPassword;
                m_rdpControl.PromptForCredentials = false;
            }
            //SSO requested
            else if (connParams.ConnectionCredentialsProperties != null && connParams.ConnectionCredentialsProperties.SSO && (!connParams.DoNotUseSSO))
            {
                //we need the windows identity
                vCCIdentity oIdentity = null;
                // SSO applies only when the thread's identity is exactly a vCCIdentity. A derived
                // or different identity type leaves username, domain and prompt unset. No password
                // is given in either case.
                if (System.Threading.Thread.CurrentPrincipal.Identity.GetType().Equals(typeof(vCCIdentity)))
                {
                    oIdentity = (vCCIdentity)System.Threading.Thread.CurrentPrincipal.Identity;
                    m_rdpControl.Username = oIdentity.Name;
                    m_rdpControl.Domain = oIdentity.Domain;
                    m_rdpControl.PromptForCredentials = false;
                }
            }
            //Credentials
            else if (credParams != null)
            {
                // Domain rules for stored credentials: the credential's own domain, unless
                // UseLocalComputer is set. In that case the domain is Destination when it contains
                // no dot, and "." otherwise. Example: Destination pc1 gives domain pc1, while
                // pc1.corp gives ".". The password is decrypted only when the credential is not
                // set to always prompt.
                m_rdpControl.Username = credParams.CredentialsProperties.Username;
                if (!credParams.CredentialsProperties.UseLocalComputer)
                {
                    m_rdpControl.Domain = credParams.CredentialsProperties.Domain;
                }
                else if (!connParams.ConnectionProperties.Destination.Contains("."))
                {
                    m_rdpControl.Domain = connParams.ConnectionProperties.Destination;
                }
                else
                {
                    m_rdpControl.Domain = ".";
                }
                if (!credParams.CredentialsProperties.AlwaysPromptForPassword)
                {
                    m_rdpControl.Password = vSecureIT2.GetClearTextPassword(credParams.CredentialsProperties.Password);
                }
            }
            else
            {
                //prompt always
                m_rdpControl.PromptForCredentials = true;
            }

            //auto reconnect if connection is dropped
            m_rdpControl.AutoReconnectEnabled = oConnProps.ReconnectIfConnectionDroped;

            //Desktop Protocol Spec
            m_rdpControl.ClientProtocolSpec = (RdpControl.ClientSpec)oConnProps.ClientProtocolSpec;

            //RestrictedAdmin enabled??
            if(oConnProps.RestrictedAdmin)
            {
                // Restricted admin sets both extended flags to true and forces a console session,
                // overriding the ConnectToConsole value chosen earlier.
                object value = true;
                m_rdpControl.ExtendedSettings.Property["DisableCredentialsDelegation"] = value;
                m_rdpControl.ExtendedSettings.Property["RestrictedLogon"] = value;
                m_rdpControl.ConnectToConsole = true;
            }

            //RD Gateway Settings
            m_rdpControl.TSGatewayUsageMethod = (RdpControl.TSGUsageMethod)oGWProps.UsageType;

            // Gateway details are applied only for UseThese. BypassRDG changes the method to the
            // bypass-local variant after this check, so the rest of the block still runs. Any
            // profile method other than Default maps to Explicit, and a logon type outside the
            // three listed cases leaves the credential mode unchanged.
            if (m_rdpControl.TSGatewayUsageMethod == RdpControl.TSGUsageMethod.UseThese)
            {
                if (oGWProps.BypassRDG)
                {
                    m_rdpControl.TSGatewayUsageMethod = RdpControl.TSGUsageMethod.UseTheseBypassLocal;
                }
                switch (oGWProps.ProfileMethod)
                {
                    case RDGatewayProfileMethodTypes.Default:
                        m_rdpControl.TSGatewayProfileUsageMethod = RdpControl.TSGProfileUsageMethod.Default;
                        break;
                    default:
                        m_rdpControl.TSGatewayProfileUsageMethod = RdpControl.TSGProfileUsageMethod.Explicit;
                        break;
                }
                m_rdpControl.TSGatewayHostname = oGWProps.Servername;
                switch(oGWProps.LogonType)
                {
                    case RDGatewayLogonTypes.Auto:
                        m_rdpControl.TSGatewayCredentialMode = RdpControl.TSGCredMode.Auto;
                        break;
                    case RDGatewayLogonTypes.UsernamePassword:
                        m_rdpControl.TSGatewayCredentialMode = RdpControl.TSGCredMode.UserPass;
                        break;
                    case RDGatewayLogonTypes.SmartCard:
                        m_rdpControl.TSGatewayCredentialMode = RdpControl.TSGCredMode.SmartCard;
                        break;
                }
                
                //set credentials
                bool bCredentialSharing = true;

                // Picks the gateway credentials, reusing the credParams parameter as a local
                // variable. With UseConnectionCredentials, the connection's own
                // CredentialsParameter replaces it when present; otherwise the session credentials
                // are shared, with sharing left true. Without that flag, a non-empty CredentialsId
                // loads those credentials and an empty one clears them, so no gateway user is set.
                // m_CredParams is not affected.
                if(oGWProps.UseConnectionCredentials)
                {
                    //connectiosn credentials...
                    if(connParams.CredentialsParameter != null)
                    {
                        credParams = connParams.CredentialsParameter;
                        bCredentialSharing = false;
                    }
                }
                else
                {
                    //specific ones
                    if (!Guid.Empty.Equals(oGWProps.CredentialsId))
                    {
                        credParams = StandardItemHelper.GetCredentials(oGWProps.CredentialsId);
                        bCredentialSharing = false;
                    }

                    if (Guid.Empty.Equals(oGWProps.CredentialsId))
                    {
                        credParams = null;
                        bCredentialSharing = false;
                    }
                }

                // Sharing is true only when the session credentials remain in use. The password is
                // decrypted unless the credential is set to always prompt.
                if (credParams != null)
                {
                    m_rdpControl.TSGatewayCredentialSharing = bCredentialSharing;
                    m_rdpControl.TSGatewayUsername = credParams.CredentialsProperties.Username;
                    m_rdpControl.TSGatewayDomain = credParams.CredentialsProperties.Domain;
                    if (!credParams.CredentialsProperties.AlwaysPromptForPassword)
                    {
                        m_rdpControl.TSGatewayPassword = vSecureIT2.GetClearTextPassword(credParams.CredentialsProperties.Password);
                    }
                }
            }
        }

        //escapes the special characters of an LDAP filter value
        private static string EscapeLdapFilterValue(string value)
        {
            // Escapes characters that have special meaning in an LDAP search filter as a backslash
            // followed by two hex digits. Example: a*(b) becomes a\2a\28b\29. Null or empty input
            // is returned unchanged, and all other characters, including non-ASCII ones, are
            // copied as they are.
            if (string.IsNullOrEmpty(value))
            {
                return value;
            }
            StringBuilder sbEscaped = new StringBuilder();
            foreach (char c in value)
            {
                switch (c)
                {
                    case '\\':
                        sbEscaped.Append("\\5c");
                        break;
                    case '*':
                        sbEscaped.Append("\\2a");
                        break;
                    case '(':
                        sbEscaped.Append("\\28");
                        break;
                    case ')':
                        sbEscaped.Append("\\29");
                        break;
                    case '\0':
                        sbEscaped.Append("\\00");
                        break;
                    default:
                        sbEscaped.Append(c);
                        break;
                }
            }
            return sbEscaped.ToString();
        }

        /// <summary>
        /// Reports the multi-monitor setting that SetParams applied from UseMultiMonitor.
        /// </summary>
        public bool MultiMonitor
        {
            get {
                return m_rdpControl.UseMultiMon;
            }
        }

        /// <summary>
        /// Asks the client for the remote monitor bounds on every read; nothing is cached here.
        /// </summary>
        public Rectangle RemoteMonitorBounds
        {
            get {
                return m_rdpControl.GetRemoteMonitorBounds();
            }
        }

        /// <summary>
        /// Explicit interface implementation that returns the form hosting this control, or null
        /// when the control is not on a form.
        /// </summary>
        Form IClientControlMultiMonitor.FindForm()
        {
            return this.FindForm();
        }

        /// <summary>
        /// Reverses AddReconnectButtonToControl: the panel is hidden and the client shown before
        /// Reconnect, which connects again with the settings already on the client.
        /// </summary>
        private void buttonReconnect_Click(object sender, EventArgs e)
        {
            this.tableLayoutPanel1.Visible = false;
            this.m_rdpControl.Visible = true;
            this.Reconnect();
        }

        /// <summary>
        /// Disposes the designer container when present. The embedded client is a child control, so
        /// the base class disposes it along with the rest of Controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer-style layout setup that sets the default size to 283 x 240, the same size the
        /// reconnect panel uses.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Name = "RdpClientControl";
            this.Size = new System.Drawing.Size(283, 240);
            this.ResumeLayout(false);
        }
    }
}
