/*
 * Hosts a remote virtual machine console inside a WinForms user control and supplies two identical
 * menus of power actions for it. Connect saves the connection and credential parameters, picks a
 * stored credential from the host's access or sync properties, fills and connects the shared
 * environment objects, then asks the helper to place the console in the inner panel; the console
 * child it finds there is kept for Ctrl+Alt+Del and Disconnect. The constructor builds every menu
 * entry twice, one copy for the toolbar and one for the context menu, and both copies share the
 * same handlers. Each action handler sends the connection's item id to the action helper, and
 * Reconnect reuses whatever an earlier Connect saved.
 */
namespace PlugInVMware.Controls
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;

    using CloudAdminAPI.Access;

    using CloudAdminCommon;
    using CloudAdminCommon.DataObjects;
    using CloudAdminCommon.Helper;
    using CloudAdminCommon.Interfaces;

    using prileno.vSIT2;
    using prileno.vVE;
    using prileno.vVE.vVM;
    using prileno.vVE.vVM.Frontend;

    /// <summary>
    /// Shows the console of a virtual machine hosted on an ESX server.
    /// </summary>
    public class EsxConsoleControl : System.Windows.Forms.UserControl, IClientControl
    {
        #region private Members
        /// <summary>
        /// Set only when Connect finds a console control as the first child of the returned host;
        /// while it is null, Ctrl+Alt+Del and Disconnect do nothing.
        /// </summary>
        private prileno.vVE.vVM.Frontend.ESXConsoleControlBase m_EsxConsole;
        /// <summary>
        /// Connect calls ConnectEnvironment on this object with m_Env, copies the ConnectUsingHtml
        /// flag onto it, and passes it to GetConsole.
        /// </summary>
        private prileno.vVE.vVM.ESXEnvironment m_Environment = new prileno.vVE.vVM.ESXEnvironment();
        /// <summary>
        /// Holds the server address, user name and clear-text password that Connect fills in; the
        /// same instance is attached to m_VirtualMachine.
        /// </summary>
        private prileno.vVE.VirtualEnvironment m_Env = new prileno.vVE.VirtualEnvironment();
        /// <summary>
        /// Connect fills identifier, name and environment first, then replaces this object with the
        /// VMObject that GetConsole returns.
        /// </summary>
        private prileno.vVE.VirtualMachine m_VirtualMachine = new prileno.vVE.VirtualMachine();
        /// <summary>
        /// Saved by Connect together with m_CredParams so that Reconnect and the menu handlers can
        /// reuse them later.
        /// </summary>
        private CloudAdminCommon.DataObjects.ConnectionParameter m_ConnParams;
        private CloudAdminCommon.DataObjects.CredentialsParameter m_CredParams;
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Panel panel1;
        /// <summary>
        /// Root of the toolbar menu returned by AdministrationToolbarMenuItems; btnVM2 is the
        /// context-menu copy, because a ToolStripItem belongs to only one owning strip at a time,
        /// so every entry below exists twice.
        /// </summary>
        private System.Windows.Forms.ToolStripMenuItem btnVM = new System.Windows.Forms.ToolStripMenuItem();
        private System.Windows.Forms.ToolStripMenuItem btnVM2 = new System.Windows.Forms.ToolStripMenuItem();
        private System.Windows.Forms.ToolStripMenuItem btSendCtrlAltDel = new System.Windows.Forms.ToolStripMenuItem();
        private System.Windows.Forms.ToolStripMenuItem btSendCtrlAltDel2 = new System.Windows.Forms.ToolStripMenuItem();
        private System.Windows.Forms.ToolStripMenuItem buttonItemEsxShutdown = new System.Windows.Forms.ToolStripMenuItem();
        private System.Windows.Forms.ToolStripMenuItem buttonItemEsxShutdown2 = new System.Windows.Forms.ToolStripMenuItem();
        private System.Windows.Forms.ToolStripMenuItem buttonItemEsxReboot = new System.Windows.Forms.ToolStripMenuItem();
        private System.Windows.Forms.ToolStripMenuItem buttonItemEsxReboot2 = new System.Windows.Forms.ToolStripMenuItem();
        private System.Windows.Forms.ToolStripMenuItem buttonItemEsxStart = new System.Windows.Forms.ToolStripMenuItem();
        private System.Windows.Forms.ToolStripMenuItem buttonItemEsxStart2 = new System.Windows.Forms.ToolStripMenuItem();
        private System.Windows.Forms.ToolStripMenuItem buttonItemEsxStop = new System.Windows.Forms.ToolStripMenuItem();
        private System.Windows.Forms.ToolStripMenuItem buttonItemEsxStop2 = new System.Windows.Forms.ToolStripMenuItem();
        private System.Windows.Forms.ToolStripMenuItem buttonItemEsxPause = new System.Windows.Forms.ToolStripMenuItem();
        private System.Windows.Forms.ToolStripMenuItem buttonItemEsxPause2 = new System.Windows.Forms.ToolStripMenuItem();
        private System.Windows.Forms.ToolStripMenuItem buttonItemEsxReset = new System.Windows.Forms.ToolStripMenuItem();
        private System.Windows.Forms.ToolStripMenuItem buttonItemEsxReset2 = new System.Windows.Forms.ToolStripMenuItem();
        /// <summary>
        /// One separator per menu, placed directly after the Ctrl+Alt+Del entry.
        /// </summary>
        private System.Windows.Forms.ToolStripSeparator menEsxSep1 = new System.Windows.Forms.ToolStripSeparator();
        private System.Windows.Forms.ToolStripSeparator menEsxSep2 = new System.Windows.Forms.ToolStripSeparator();
        #endregion

        #region constructor
        public EsxConsoleControl()
        {
            // Creates panel1 and sizes the control before the menus are built.
            InitializeComponent();
            this.CreateMenuItems();
        }

        /// <summary>
        /// Builds both menus. Each menu ends up as Ctrl+Alt+Del, separator, Start, Stop, Pause,
        /// Reset, Reboot, Shutdown, following the order of the Add calls below.
        /// </summary>
        private void CreateMenuItems()
        {
            // create mainmenu item
            this.btnVM.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;
            this.btnVM.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnVM.Name = "btnVM";
            this.btnVM.Size = new System.Drawing.Size(60, 22);
            this.btnVM.Image = global::PlugInVMware.Properties.Resources.VMware16;
            this.btnVM.Text = "VMware";
            // Items are added by reference, so configuring btSendCtrlAltDel after this Add still
            // shows up in the menu.
            this.btnVM.DropDownItems.Add(this.btSendCtrlAltDel);
            this.btnVM.DropDownItems.Add(this.menEsxSep1);

            this.btnVM2.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;
            this.btnVM2.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnVM2.Name = "btnRDP2";
            this.btnVM2.Size = new System.Drawing.Size(60, 22);
            this.btnVM2.Image = global::PlugInVMware.Properties.Resources.VMware16;
            this.btnVM2.Text = "VMware";
            this.btnVM2.DropDownItems.Add(this.btSendCtrlAltDel2);
            this.btnVM2.DropDownItems.Add(this.menEsxSep2);

            this.btSendCtrlAltDel.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;
            this.btSendCtrlAltDel.Name = "btSendCtrlAltDel";
            this.btSendCtrlAltDel.Text = global::PlugInVMware.Properties.Resources.Connection_MenuExtension_SendCtrlAltDel;
            this.btSendCtrlAltDel.Image = global::PlugInVMware.Properties.Resources.keyboard_key16;
            // Both Ctrl+Alt+Del entries are wired to the same handler, so they behave the same.
            this.btSendCtrlAltDel.Click += new System.EventHandler(this.btnSendCtrlAltDel_Click);

            this.btSendCtrlAltDel2.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;
            this.btSendCtrlAltDel2.Name = "btSendCtrlAltDel2";
            this.btSendCtrlAltDel2.Text = global::PlugInVMware.Properties.Resources.Connection_MenuExtension_SendCtrlAltDel;
            this.btSendCtrlAltDel2.Image = global::PlugInVMware.Properties.Resources.keyboard_key16;
            this.btSendCtrlAltDel2.Click += new System.EventHandler(this.btnSendCtrlAltDel_Click);

            this.buttonItemEsxStart.Name = "buttonItemEsxStart";
            this.buttonItemEsxStart.Text = global::PlugInVMware.Properties.Resources.MenuItem_EsxStart;
            this.buttonItemEsxStart.Click += new System.EventHandler(this.buttonItemEsxStart_Click);
            // Each action entry is added right after it is set up, which is what fixes the order
            // of the menu.
            this.btnVM.DropDownItems.Add(this.buttonItemEsxStart);

            this.buttonItemEsxStart2.Name = "buttonItemEsxStart2";
            this.buttonItemEsxStart2.Text = global::PlugInVMware.Properties.Resources.MenuItem_EsxStart;
            this.buttonItemEsxStart2.Click += new System.EventHandler(this.buttonItemEsxStart_Click);
            this.btnVM2.DropDownItems.Add(this.buttonItemEsxStart2);

            this.buttonItemEsxStop.Name = "buttonItemEsxStop";
            this.buttonItemEsxStop.Text = global::PlugInVMware.Properties.Resources.MenuItem_EsxStop;
            this.buttonItemEsxStop.Click += new System.EventHandler(this.buttonItemEsxStop_Click);
            this.btnVM.DropDownItems.Add(this.buttonItemEsxStop);

            this.buttonItemEsxStop2.Name = "buttonItemEsxStop2";
            this.buttonItemEsxStop2.Text = global::PlugInVMware.Properties.Resources.MenuItem_EsxStop;
            this.buttonItemEsxStop2.Click += new System.EventHandler(this.buttonItemEsxStop_Click);
            this.btnVM2.DropDownItems.Add(this.buttonItemEsxStop2);

            this.buttonItemEsxPause.Name = "buttonItemEsxPause";
            this.buttonItemEsxPause.Text = global::PlugInVMware.Properties.Resources.MenuItem_EsxPause;
            this.buttonItemEsxPause.Click += new System.EventHandler(this.buttonItemEsxPause_Click);
            this.btnVM.DropDownItems.Add(this.buttonItemEsxPause);

            this.buttonItemEsxPause2.Name = "buttonItemEsxPause2";
            this.buttonItemEsxPause2.Text = global::PlugInVMware.Properties.Resources.MenuItem_EsxPause;
            this.buttonItemEsxPause2.Click += new System.EventHandler(this.buttonItemEsxPause_Click);
            this.btnVM2.DropDownItems.Add(this.buttonItemEsxPause2);

            this.buttonItemEsxReset.Name = "buttonItemEsxReset";
            this.buttonItemEsxReset.Text = global::PlugInVMware.Properties.Resources.MenuItem_EsxReset;
            this.buttonItemEsxReset.Click += new System.EventHandler(this.buttonItemEsxReset_Click);
            this.btnVM.DropDownItems.Add(this.buttonItemEsxReset);

            this.buttonItemEsxReset2.Name = "buttonItemEsxReset2";
            this.buttonItemEsxReset2.Text = global::PlugInVMware.Properties.Resources.MenuItem_EsxReset;
            this.buttonItemEsxReset2.Click += new System.EventHandler(this.buttonItemEsxReset_Click);
            this.btnVM2.DropDownItems.Add(this.buttonItemEsxReset2);

            this.buttonItemEsxReboot.Name = "buttonItemEsxReboot";
            this.buttonItemEsxReboot.Text = global::PlugInVMware.Properties.Resources.MenuItem_EsxReboot;
            this.buttonItemEsxReboot.Click += new System.EventHandler(this.buttonItemEsxReboot_Click);
            this.btnVM.DropDownItems.Add(this.buttonItemEsxReboot);

            this.buttonItemEsxReboot2.Name = "buttonItemEsxReboot2";
            this.buttonItemEsxReboot2.Text = global::PlugInVMware.Properties.Resources.MenuItem_EsxReboot;
            this.buttonItemEsxReboot2.Click += new System.EventHandler(this.buttonItemEsxReboot_Click);
            this.btnVM2.DropDownItems.Add(this.buttonItemEsxReboot2);

            this.buttonItemEsxShutdown.Name = "buttonItemEsxShutdown";
            this.buttonItemEsxShutdown.Text = global::PlugInVMware.Properties.Resources.MenuItem_EsxShutdown;
            this.buttonItemEsxShutdown.Click += new System.EventHandler(this.buttonItemEsxShutdown_Click);
            this.btnVM.DropDownItems.Add(this.buttonItemEsxShutdown);

            this.buttonItemEsxShutdown2.Name = "buttonItemEsxShutdown2";
            this.buttonItemEsxShutdown2.Text = global::PlugInVMware.Properties.Resources.MenuItem_EsxShutdown;
            this.buttonItemEsxShutdown2.Click += new System.EventHandler(this.buttonItemEsxShutdown_Click);
            this.btnVM2.DropDownItems.Add(this.buttonItemEsxShutdown2);

        }

        /// <summary>
        /// Wraps the single item id from m_ConnParams, which Connect sets, in a list and asks the
        /// helper for the StartVM action; the other action handlers differ only in the action type.
        /// </summary>
        private void buttonItemEsxStart_Click(object sender, EventArgs e)
        {
            PlugInVMware.Helper.VMwareActionHelper.EsxStartAction(
                new List<Guid> { this.m_ConnParams.BaseItem.ItemId },
                PlugInVMware.Helper.EsxActionTypes.StartVM);
        }

        /// <summary>
        /// Same call as Start, with the StopVM action.
        /// </summary>
        private void buttonItemEsxStop_Click(object sender, EventArgs e)
        {
            PlugInVMware.Helper.VMwareActionHelper.EsxStartAction(
                new List<Guid> { this.m_ConnParams.BaseItem.ItemId },
                PlugInVMware.Helper.EsxActionTypes.StopVM);
        }

        /// <summary>
        /// Same call as Start, with the PauseVM action.
        /// </summary>
        private void buttonItemEsxPause_Click(object sender, EventArgs e)
        {
            PlugInVMware.Helper.VMwareActionHelper.EsxStartAction(
                new List<Guid> { this.m_ConnParams.BaseItem.ItemId },
                PlugInVMware.Helper.EsxActionTypes.PauseVM);
        }

        /// <summary>
        /// Same call as Start, with the ResetVM action.
        /// </summary>
        private void buttonItemEsxReset_Click(object sender, EventArgs e)
        {
            PlugInVMware.Helper.VMwareActionHelper.EsxStartAction(
                new List<Guid> { this.m_ConnParams.BaseItem.ItemId },
                PlugInVMware.Helper.EsxActionTypes.ResetVM);
        }

        /// <summary>
        /// Same call as Start, with the RebootVM action.
        /// </summary>
        private void buttonItemEsxReboot_Click(object sender, EventArgs e)
        {
            PlugInVMware.Helper.VMwareActionHelper.EsxStartAction(
                new List<Guid> { this.m_ConnParams.BaseItem.ItemId },
                PlugInVMware.Helper.EsxActionTypes.RebootVM);
        }

        /// <summary>
        /// Same call as Start, with the ShutdownVM action.
        /// </summary>
        private void buttonItemEsxShutdown_Click(object sender, EventArgs e)
        {
            PlugInVMware.Helper.VMwareActionHelper.EsxStartAction(
                new List<Guid> { this.m_ConnParams.BaseItem.ItemId },
                PlugInVMware.Helper.EsxActionTypes.ShutdownVM);
        }

        /// <summary>
        /// Forwards the key combination to the embedded console, but only once Connect has stored
        /// one.
        /// </summary>
        private void btnSendCtrlAltDel_Click(object sender, EventArgs e)
        {
            if (this.m_EsxConsole != null)
            {
                this.m_EsxConsole.SendControlAltDelete();
            }
        }
        #endregion

        #region private Methods
        /// <summary>
        /// Tears down the current console, then runs Connect again with the parameters saved by the
        /// last Connect call and returns its result.
        /// </summary>
        public bool Reconnect()
        {
            this.Disconnect();
            return this.Connect(this.m_ConnParams, this.m_CredParams);
        }

        #endregion

        #region ClientControl Member

        /// <summary>
        /// initiates a connection to an esx server
        /// </summary>
        /// <param name="connParams"></param>
        /// <param name="credParams"></param>
        /// <returns></returns>
        public bool Connect(CloudAdminCommon.DataObjects.ConnectionParameter connParams, CloudAdminCommon.DataObjects.CredentialsParameter credParams)
        {
            // get the server configuration
            try
            {
                // The finally block restores the default cursor on every exit path: the early
                // false return, a thrown exception and success.
                this.Cursor = Cursors.WaitCursor;

                // store connParams to allow later administration
                this.m_ConnParams = connParams;
                this.m_CredParams = credParams;

                // Finds the EsxMachineProperties entry in the connection's property list; its
                // EsxHostId is the key for both host lookups below.
                DataObjects.EsxMachineProperties machineProps = (DataObjects.EsxMachineProperties)PropertiesHelper.GetPropertyObjectFromList(connParams.Properties, typeof(DataObjects.EsxMachineProperties));

                // get esx environment parameter
                DataObjects.EsxSyncProperties serverProp = Helper.VMwareActionHelper.GetEsxEnvironmentParameter(machineProps.EsxHostId);
                // The access properties may be null, and the credential choice below handles that
                // case.
                DataObjects.EsxAccessProperties accessProp = Helper.VMwareActionHelper.GetEsxAccessParameter(machineProps.EsxHostId);

                // get credentials
                Guid credId = Guid.Empty;
                // Uses the access credential only when access properties exist and UseSyncCreds is
                // false; otherwise it falls back to the sync credential. For example, if
                // accessProp is null, credId becomes serverProp.CredId.
                if (accessProp != null && !accessProp.UseSyncCreds)
                {
                    credId = accessProp.CredId;
                }
                else
                {
                    credId = serverProp.CredId;
                }

                CredentialsParameter credentials = StandardItemHelper.GetCredentials(credId);

                // A missing credential, missing properties, or AlwaysPromptForPassword all lead to
                // a warning and a false result, before any environment field is touched or any
                // connection is attempted.
                if (credentials == null || credentials.CredentialsProperties == null || credentials.CredentialsProperties.AlwaysPromptForPassword)
                {
                    MessagesAccessor.Messages.AddMessage(this, MessageTypes.Warning, global::PlugInVMware.Properties.Resources.EsxConsoleControl_Message_NoValidCreds);
                    return false;
                }

                this.m_Env.ServerAddress = serverProp.EsxHost;
                if (string.IsNullOrEmpty(credentials.CredentialsProperties.Domain))
                {
                    this.m_Env.Username = credentials.CredentialsProperties.Username;
                }
                else
                {
                    this.m_Env.Username = credentials.CredentialsProperties.Domain + "\\" + credentials.CredentialsProperties.Username;
                }
                // The stored password is turned into clear text for the environment object.
                this.m_Env.Password = vSecureIT2.GetClearTextPassword(credentials.CredentialsProperties.Password);

                // Connnect to ENV
                this.m_Environment.ConnectEnvironment(this.m_Env);
                // Identifies the machine by the item's ExternalId, the same value passed to
                // GetConsole below.
                this.m_VirtualMachine.Identifier = connParams.BaseItem.ExternalId;
                this.m_VirtualMachine.Name = connParams.BaseItem.Text;
                this.m_VirtualMachine.VMVirtualEnvironment = this.m_Env;
                // Copied onto the environment before GetConsole, which receives the whole
                // environment object.
                this.m_Environment.ConnectUsingHtml = connParams.ConnectUsingHtml;

                // The panel is passed by ref as the host. After the call, success refers to
                // whatever control the helper leaves there, and its first child is checked below.
                Control success = this.panel1;
                // The certificate-ignoring and browser settings are read from the shared
                // configuration and passed along with the machine's ExternalId.
                GetConsoleResult idOrUrl = VMwareLogicHelperClass.GetConsole(this.m_Environment, connParams.BaseItem.ExternalId, ref success, global::CloudAdminCommon.Access.VMwareConfigDataAccessor.VMwareSettings.IgnoreCertificates, global::CloudAdminCommon.Access.VMwareConfigDataAccessor.VMwareSettings.Browser);
                // A non-success result becomes an exception whose text is the result name, a blank
                // line, then the error description; the catch below reports it and returns false.
                if (idOrUrl.Result != FunctionResults.Success)
                    throw new Exception(idOrUrl.Result.ToString() + "\r\n\r\n" + idOrUrl.ErrorDescription);

                // Even a successful result without a VM object is treated as a failure and
                // reported with the item's display text.
                if (idOrUrl.VMObject == null)
                    throw new Exception(string.Format(global::PlugInVMware.Properties.Resources.ErrorExecutingCommandNotAvailable, connParams.BaseItem.Text));

                // Replaces the placeholder machine object filled in above.
                this.m_VirtualMachine = idOrUrl.VMObject;

                // The console is stored only when the first child is an ESXConsoleControlBase;
                // otherwise m_EsxConsole keeps its previous value and Connect still returns true.
                if (success.Controls[0] is prileno.vVE.vVM.Frontend.ESXConsoleControlBase)
                    this.m_EsxConsole = (prileno.vVE.vVM.Frontend.ESXConsoleControlBase)success.Controls[0];

                return true;
            }
            catch (Exception er)
            {
                // Every exception from the steps above, including those thrown by the helpers, is
                // reported as an error with the exception attached, and Connect returns false.
                MessagesAccessor.Messages.AddMessage(this, MessageTypes.Error, global::PlugInVMware.Properties.Resources.ErrorLoadingConsoleControl, er);
                return false;
            }
            finally
            {
                // Runs after both return statements and after the catch.
                this.Cursor = Cursors.Default;
            }
        }

        /// <summary>
        /// closes a connection
        /// </summary>
        public void Disconnect()
        {
            // Only the embedded console is disconnected; the environment objects and saved
            // parameters stay as they are, so Reconnect can reuse them.
            if (this.m_EsxConsole != null)
            {
                this.m_EsxConsole.Disconnect();
            }
        }

        /// <summary>
        /// not used
        /// </summary>
        public void FullScreen()
        {
        }

        /// <summary>
        /// Like FullScreen, this has an empty body and changes nothing.
        /// </summary>
        public void LeaveFullScreen()
        {
        }

        /// <summary>
        ///  not used
        /// </summary>
        public int DesktopWidth
        {
            // Always 0, no matter the connection state.
            get { return 0; }
        }

        /// <summary>
        /// not used
        /// </summary>
        public int DesktopHeight
        {
            // Always 0, no matter the connection state.
            get { return 0; }
        }

        /// <summary>
        ///  not used
        /// </summary>
        public bool SizeAdjusted
        {
            // Always false.
            get { return false; }
        }

        /// <summary>
        /// menu items to administer the virtual machine from the toolbar
        /// </summary>
        public List<ToolStripItem> AdministrationToolbarMenuItems
        {
            get
            {
                // A new list is created on every get, but it always holds the same btnVM instance,
                // so the items and their handlers are shared.
                return new List<ToolStripItem> { this.btnVM };
            }
        }

        /// <summary>
        /// menu items to administer the virtual machine from the context menu
        /// </summary>
        public List<ToolStripItem> AdministrationContextMenuItems
        {
            get
            {
                // Also returns a new list each time, holding the single btnVM2 instance used for
                // the context menu.
                return new List<ToolStripItem> { this.btnVM2 };
            }
        }

        public event ClientEventHandlerDelegate OnConnected;
        public event ClientEventHandlerDelegate OnDisconnected;
        public event ClientEventHandlerDelegate OnRequestLeaveFullScreen;
        public event ClientEventHandlerDelegate OnRequestGoFullScreen;
        public event ClientEventHandlerDelegate OnRequestContainerMinimize;
        public event ClientEventHandlerDelegate OnConfirmClose;
        #endregion

        #region Component Designer generated code
        /// <summary>
        /// Disposes the designer container when it exists, then lets the base class dispose the
        /// control.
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
        /// panel1 fills the whole control and is the host handed to GetConsole during Connect.
        /// </summary>
        private void InitializeComponent()
        {
            this.panel1 = new System.Windows.Forms.Panel();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.panel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(413, 321);
            this.panel1.TabIndex = 0;
            // 
            // EsxConsoleControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.panel1);
            this.Name = "EsxConsoleControl";
            this.Size = new System.Drawing.Size(413, 321);
            this.ResumeLayout(false);
        }
        #endregion
    }
}
