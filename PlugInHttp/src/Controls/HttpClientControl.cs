using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using CloudAdminCommon;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Interfaces;
using PlugInHttp.Interfaces;
using PlugInHttp.Helper;
using PlugInHttp.DataObjects;
using CloudAdminCommon.Dialogs;
using CloudAdminCommon.Access;
using CloudAdminCommon.Helper;
using PlugInHttp.Dialogs;
using System.ComponentModel;
using System.Runtime.InteropServices;
using CefSharp;
using CefSharp.WinForms;
using Gecko;

namespace PlugInHttp.Controls
{
    /// <summary>
    /// IE Control for the PlugIn HTTP
    /// </summary>
    public class HttpClientControl : UserControl, IClientControl, IClientControlReconnect, IClientControlSaveProperties
    {
        #region Class members

        private bool m_BrowserInitialized = false;

        public ICustomBrowser m_CustomBrowser = null;

        private int SizeX;
        private int SizeY;

        private string m_FirstUrl = string.Empty;

        public ConnectionParameter m_ConnectionParams = null;
        public CredentialsParameter m_CredentialsParams = null;
        private HttpConnectionProperties m_HttpProperties = null;

        private bool m_connectedSent = false;

        private bool m_ConnectUsingExistingPosition = false;

        private bool m_CloseOnDisconnect = true;
        #endregion

        #region Implementation of IClientControl
        #region Events

        /// <summary>
        /// Is raised when the remote external program was started and the connection is available.
        /// </summary>
        public event ClientEventHandlerDelegate OnConnected;

        public event ClientEventHandlerDelegate OnFirstDocLoaded;
        /// <summary>
        /// Is raised when the remote external program was closed and the connection is no more available.
        /// </summary>
        public event ClientEventHandlerDelegate OnDisconnected;

        /// <summary>
        /// Is raised when the connection screen should leave fullscreen mode.
        /// </summary>
        public event ClientEventHandlerDelegate OnRequestLeaveFullScreen;

        /// <summary>
        /// Is raised when the connection screen should go fullscreen.
        /// </summary>
        public event ClientEventHandlerDelegate OnRequestGoFullScreen;

        /// <summary>
        /// Is raised when the connection container is requested to minimize.
        /// </summary>
        public event ClientEventHandlerDelegate OnRequestContainerMinimize = null;

        /// <summary>
        /// Called when a connection is being closed
        /// </summary>
        public event ClientEventHandlerDelegate OnConfirmClose;

        #endregion
        #endregion
        #region HTTP Menu

        private ToolStripMenuItem btnAdministration2 = new ToolStripMenuItem();
        private ToolStripButton btnHttpBack = new ToolStripButton();
        private ToolStripButton btnHttpForward = new ToolStripButton();
        private ToolStripButton btnHttpRefresh = new ToolStripButton();
        private ToolStripButton btnHttpHome = new ToolStripButton();
        private ToolStripButton btnAquireFields = new ToolStripButton();
        private ToolStripMenuItem btnHttpBack2 = new ToolStripMenuItem();
        private ToolStripMenuItem btnHttpForward2 = new ToolStripMenuItem();
        private ToolStripMenuItem btnHttpRefresh2 = new ToolStripMenuItem();
        private ToolStripMenuItem btnHttpHome2 = new ToolStripMenuItem();
        private ToolStripMenuItem btnAquireFields2 = new ToolStripMenuItem();
        private ToolStripSpringTextBox txtHttpUrl = new ToolStripSpringTextBox();

        #endregion
        private void CreateMenuItems()
        {
            //
            // btnAdministration
            // 
            this.btnAdministration2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.ImageAndText;
            this.btnAdministration2.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnAdministration2.Name = "btnAdministration2";
            this.btnAdministration2.Image = CloudAdminResources.ProtocolImages.HTTP;
            this.btnAdministration2.Text = Properties.Resources.MenuItem_Administration;
            this.btnAdministration2.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnHttpBack2,
            this.btnHttpForward2,
            this.btnHttpRefresh2,
            this.btnHttpHome2,
            this.btnAquireFields2});
            // 
            // btnHttpBack
            // 
            this.btnHttpBack.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnHttpBack.Image = global::PlugInHttp.Properties.Resources.arrow_left_blue16;
            this.btnHttpBack.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnHttpBack.Name = "btnHttpBack";
            this.btnHttpBack.Text = Properties.Resources.Connection_MenuExtension_HTTPBack;
            this.btnHttpBack.Click += new System.EventHandler(this.btnHttpBack_Click);
            // 
            // btnHttpBack2
            // 
            this.btnHttpBack2.Image = global::PlugInHttp.Properties.Resources.arrow_left_blue16;
            this.btnHttpBack2.Name = "btnHttpBack2";
            this.btnHttpBack2.Text = Properties.Resources.Connection_MenuExtension_HTTPBack;
            this.btnHttpBack2.Click += new System.EventHandler(this.btnHttpBack_Click);
            // 
            // btnHttpForward
            // 
            this.btnHttpForward.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnHttpForward.Image = global::PlugInHttp.Properties.Resources.arrow_right_blue16;
            this.btnHttpForward.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnHttpForward.Name = "btnHttpForward";
            this.btnHttpForward.Text = Properties.Resources.Connection_MenuExtension_HTTPForward;
            this.btnHttpForward.Click += new System.EventHandler(this.btnHttpForward_Click);
            // 
            // btnHttpForward2
            // 
            this.btnHttpForward2.Image = global::PlugInHttp.Properties.Resources.arrow_right_blue16;
            this.btnHttpForward2.Name = "btnHttpForward2";
            this.btnHttpForward2.Text = Properties.Resources.Connection_MenuExtension_HTTPForward;
            this.btnHttpForward2.Click += new System.EventHandler(this.btnHttpForward_Click);
            // 
            // btnHttpRefresh
            // 
            this.btnHttpRefresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnHttpRefresh.Image = global::PlugInHttp.Properties.Resources.nav_refresh_blue16;
            this.btnHttpRefresh.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnHttpRefresh.Name = "btnHttpRefresh";
            this.btnHttpRefresh.Text = Properties.Resources.Connection_MenuExtension_HTTPRefresh;
            this.btnHttpRefresh.Click += new System.EventHandler(this.btnHttpRefresh_Click);
            // 
            // btnHttpRefresh2
            // 
            this.btnHttpRefresh2.Image = global::PlugInHttp.Properties.Resources.nav_refresh_blue16;
            this.btnHttpRefresh2.Name = "btnHttpRefresh2";
            this.btnHttpRefresh2.Text = Properties.Resources.Connection_MenuExtension_HTTPRefresh;
            this.btnHttpRefresh2.Click += new System.EventHandler(this.btnHttpRefresh_Click);
            // 
            // btnHttpHome
            // 
            this.btnHttpHome.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnHttpHome.Image = global::PlugInHttp.Properties.Resources.home16;
            this.btnHttpHome.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnHttpHome.Name = "btnHttpHome";
            this.btnHttpHome.Text = Properties.Resources.Connection_MenuExtension_HTTPHome;
            this.btnHttpHome.Click += new System.EventHandler(this.btnHttpHome_Click);
            // 
            // btnHttpHome2
            // 
            this.btnHttpHome2.Image = global::PlugInHttp.Properties.Resources.home16;
            this.btnHttpHome2.Name = "btnHttpHome2";
            this.btnHttpHome2.Text = Properties.Resources.Connection_MenuExtension_HTTPHome;
            this.btnHttpHome2.Click += new System.EventHandler(this.btnHttpHome_Click);
            // 
            // btnAquireFields
            // 
            this.btnAquireFields.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnAquireFields.Image = global::PlugInHttp.Properties.Resources.documents_preferences16;
            this.btnAquireFields.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnAquireFields.Name = "btnAquireFields";
            this.btnAquireFields.Text = Properties.Resources.Connection_MenuExtension_AquireFields;
            this.btnAquireFields.Click += new System.EventHandler(this.btnAquireFields_Click);
            // 
            // btnAquireFields2
            // 
            this.btnAquireFields2.Image = global::PlugInHttp.Properties.Resources.documents_preferences16;
            this.btnAquireFields2.Name = "btnAquireFields2";
            this.btnAquireFields2.Text = Properties.Resources.Connection_MenuExtension_AquireFields;
            this.btnAquireFields2.Click += new System.EventHandler(this.btnAquireFields_Click);
            // 
            // txtHttpUrl
            // 
            this.txtHttpUrl.Name = "txtHttpUrl";
            this.txtHttpUrl.Size = new System.Drawing.Size(100, 22);
            this.txtHttpUrl.KeyUp += new System.Windows.Forms.KeyEventHandler(this.txtHttpUrl_KeyUp);
        }
        /// <summary>
        /// Constructor
        /// </summary>
        public HttpClientControl()
        {
            CreateMenuItems();
            // WinForms-designer is causing problems when embedding a form with a browser-control. Therefore the controls are created and docked manual herein.
        }

        #region Browser Methods
        /// <summary>
        /// Initializes the browser object to show the HTTP page
        /// </summary>
        private void InitializeBrowser()
        {
            Cursor = Cursors.WaitCursor;

            // check which browser type shall be used
            BrowserTypes browserType;
            // Internal help links always open in the IE engine, regardless of the connection's or
            // the global browser setting.
            if (m_ConnectionParams.BaseItem.ItemId == ConnectionManager.ID_FOR_INTERNAL_HELPLINKS)
                browserType = BrowserTypes.IE;
            else if (m_HttpProperties.UseStandardBrowser)
                browserType = HttpConfigDataAccessor.HttpSettings.StandardBrowser;
            else
                browserType = m_HttpProperties.BrowserType;

            // create the browser
            switch (browserType)
            {
                case BrowserTypes.IE:
                    m_CustomBrowser = new global::PlugInHttp.Controls.CustomIEControl();
                    break;

                case BrowserTypes.Gecko:
                    m_CustomBrowser = new global::PlugInHttp.Controls.CustomGeckoControl();
                    break;

                case BrowserTypes.Chromium:
                    m_CustomBrowser = new global::PlugInHttp.Controls.CustomChromiumControl();
                    break;
            }

            // Only the presence of the key matters here. Its value is never read.
            if (m_ConnectionParams.SpecialParameters != null && m_ConnectionParams.SpecialParameters.ContainsKey("IgnoreJavaScriptErrors"))
                m_CustomBrowser.SupressJavaScriptMessages = true;

            // The handlers are attached after Initialize, so any URL change raised during
            // Initialize does not reach DocumentCompleted.
            m_CustomBrowser.Initialize(this, m_ConnectionParams, m_CredentialsParams, m_HttpProperties);
            m_CustomBrowser.OnUrlChanged += DocumentCompleted;
            m_CustomBrowser.OnDisconnected += OnDisconnected;
            m_BrowserInitialized = true;

            // The browser control is docked to fill this control. It is added in code, after it
            // has been created, rather than in the designer.
            m_CustomBrowser.BrowserControl.Dock = DockStyle.Fill;

            // load page
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            Controls.Add(m_CustomBrowser.BrowserControl);
            Refresh();

            Cursor = Cursors.Default;
        }

        /// <summary>
        /// Called when a page has loaded
        /// </summary>
        /// <param name="url"></param>
        private void DocumentCompleted(string url)
        {
            // Blank pages and empty URLs are reported while a page is still being set up. They are
            // mapped back to the configured Url, or to Destination when Url is empty, and they
            // never raise OnConnected. Only the first real page raises it.
            if (url.ToLower().Trim().Contains("about:blank") || url.Trim() == string.Empty)
            {
                url = m_ConnectionParams.ConnectionProperties.Url;
                if (url == string.Empty)
                    url = m_ConnectionParams.ConnectionProperties.Destination;
            }
            else
            {
                if (OnConnected != null && !m_connectedSent)
                {
                    // The flag is set before the handler is invoked, so that OnConnected fires at
                    // most once per control even if the handler causes another URL change.
                    // Reconnect does not reset the flag, so a reconnect never raises it again.
                    m_connectedSent = true;
                    OnConnected.Invoke();
                }
            }
            FixHttpMenu();
        }

        public bool CloseOnDisconnect
        {
            get
            {
                return m_CloseOnDisconnect;
            }
        }

        public bool ConnectUsingExistingPosition
        {
            get
            {
                return m_ConnectUsingExistingPosition;
            }
            set
            {
                m_ConnectUsingExistingPosition = value;
            }
        }

        public bool Reconnect()
        {
            // GoHome may trigger the browser's disconnect path. CloseOnDisconnect is cleared for
            // the duration of GoHome so that the host can tell that this disconnect belongs to a
            // reconnect. It is restored afterwards, and Reconnect always reports success.
            m_CloseOnDisconnect = false;

            GoHome();

            m_CloseOnDisconnect = true;
            return true;
        }
        #endregion

        #region IClientControl methodes

        public bool Connect(ConnectionParameter connParams, CredentialsParameter credParams)
        {
            bool retValue = false;
            m_ConnectionParams = connParams;
            m_CredentialsParams = credParams;
            // The HTTP properties must be resolved before InitializeBrowser, which reads
            // UseStandardBrowser and BrowserType from them.
            m_HttpProperties = (HttpConnectionProperties)PropertiesHelper.GetPropertyObjectFromList(connParams.Properties, typeof(HttpConnectionProperties));

            // Capturing login fields requires the "_Edit_" right on the connection item. The
            // buttons are only ever disabled here and never re-enabled.
            if (!DataAccessor.SecurityItemIsAllowedForIdent(m_ConnectionParams.BaseItem.ItemId, "_Edit_"))
            {
                btnAquireFields.Enabled = false;
                btnAquireFields2.Enabled = false;
            }

            // The browser is created only once per control. A second Connect call reuses it and
            // only navigates home again with the new parameters.
            if (!m_BrowserInitialized)
                InitializeBrowser();

            retValue = true;
            GoHome();

            return retValue;
        }
        
        private void GoHome()
        {
            #region Screen resolution

            // The stored size is taken from the display settings only for windowed connections. In
            // a tab, DesktopWidth and DesktopHeight keep their previous values.
            if (!m_ConnectionParams.DisplayProperties.ShowInTab)
            {
                SizeX = m_ConnectionParams.DisplayProperties.ResolutionX;
                SizeY = m_ConnectionParams.DisplayProperties.ResolutionY;
            }

            #endregion

            #region Authentication
            if (m_CredentialsParams != null)
            {
                string username = string.Empty;
                string pwd = string.Empty;

                if (m_CredentialsParams.CredentialsProperties.AlwaysPromptForPassword)
                {
                    // The prompt is shown only when AlwaysPromptForPassword is true, so the
                    // condition on the password argument is always false here and the dialog
                    // always starts with an empty password.
                    LoginDialog dlg = new LoginDialog(m_CredentialsParams.CredentialsProperties.Username,
                                                      !m_CredentialsParams.CredentialsProperties.AlwaysPromptForPassword ? prileno.vSIT2.vSecureIT2.GetClearTextPassword(m_CredentialsParams.CredentialsProperties.Password) : string.Empty,
                                                      m_CredentialsParams.CredentialsProperties.Domain, LoginDialog.ActiveFields.Username | LoginDialog.ActiveFields.Password);
                    if (dlg.ShowDialog() == DialogResult.OK)
                    {
                        username = dlg.Domain + (dlg.Domain != string.Empty ? "\\" : string.Empty) + dlg.Username;
                        pwd = dlg.Password;
                    }
                }

                // The stored credentials are used when no prompt was shown, when the prompt was
                // cancelled, and also when the user confirmed an empty name and password. With
                // domain "CORP" and user "admin" the name becomes "CORP\admin". With an empty
                // domain it is just "admin", with no leading backslash.
                if (username == string.Empty && pwd == string.Empty) // use stored password
                {
                    username = m_CredentialsParams.CredentialsProperties.Domain + (m_CredentialsParams.CredentialsProperties.Domain != string.Empty ? "\\" : string.Empty) + m_CredentialsParams.CredentialsProperties.Username;
                    if (m_CredentialsParams.CredentialsProperties.Password != null)
                        pwd = prileno.vSIT2.vSecureIT2.GetClearTextPassword(m_CredentialsParams.CredentialsProperties.Password);
                }

                // The browser is asked to authenticate only when both name and password are
                // non-empty. A stored user with a null password therefore navigates without
                // credentials.
                if (username != string.Empty && pwd != string.Empty)
                {
                    m_CustomBrowser.AuthenticateUsernamePwd(username, pwd);
                }
            }
            #endregion
            // get url
            string url = m_ConnectionParams.ConnectionProperties.Url;
            if (url == string.Empty)
                url = m_ConnectionParams.ConnectionProperties.Destination;

            // save url as first url
            m_FirstUrl = url;

            // With the NewWindowOnly special parameter, the home URL is recorded but the browser
            // is not navigated.
            if (m_ConnectionParams.SpecialParameters == null || !m_ConnectionParams.SpecialParameters.ContainsKey("NewWindowOnly"))
                m_CustomBrowser.NavigateUrl(url);

        }
        public void GoTo(string url)
        {
            m_CustomBrowser.NavigateUrl(url);
        }
        public void Disconnect()
        {
            // Only sub-windows opened from the browser are closed here. The main browser control
            // itself stays in place.
            if (m_CustomBrowser.SubWindows == null)
                return;

            foreach (IConnectionDocument connDoc in m_CustomBrowser.SubWindows)
            {
                if (connDoc != null)
                    connDoc.CloseDocument();
            }
        }

        /// <summary>
        /// Forces the control to conduct the external program to go fullscreen (if implemented)
        /// </summary>
        public void FullScreen()
        {
            if (OnRequestGoFullScreen != null)
                OnRequestGoFullScreen();
        }

        /// <summary>
        /// Forces the control to conduct the external program to leave fullscreen mode (if implemented)
        /// </summary>
        public void LeaveFullScreen()
        {
            if (OnRequestLeaveFullScreen != null)
                OnRequestLeaveFullScreen();
        }

        /// <summary>
        /// Gets the width of the current remote desktop window
        /// </summary>
        public int DesktopWidth
        {
            get { return SizeX; }
            set { SizeX = value; }
        }

        /// <summary>
        /// Gets the height of the current remote desktop window
        /// </summary>
        public int DesktopHeight
        {
            get { return SizeY; }
            set { SizeY = value; }
        }

        /// <summary>
        /// Specifies whether the display options have been adjusted or not
        /// </summary>
        public bool SizeAdjusted
        {
            get
            {
                return false;
            }
        }
        #endregion

        #region Browser Controls
        /// <summary>
        /// Get/set current displayed URL
        /// </summary>
        public string CurrentUrl
        {
            get
            {
                string curUrl = m_CustomBrowser.GetCurrentUrl();
                // This applies the same blank-page fallback as DocumentCompleted, so the address
                // box never shows "about:blank" or an empty string.
                if (curUrl.ToLower().Trim().Contains("about:blank") || curUrl.Trim() == string.Empty)
                {
                    curUrl = m_ConnectionParams.ConnectionProperties.Url;
                    if (curUrl == string.Empty)
                        curUrl = m_ConnectionParams.ConnectionProperties.Destination;
                }

                return curUrl;
            }

            set
            {
                m_CustomBrowser.NavigateUrl(value);
            }
        }

        /// <summary>
        /// Tells whether we can go back
        /// </summary>
        public bool CanGoBack
        {
            get { return m_CustomBrowser.CanGoBack; }
        }

        /// <summary>
        /// Tells whether we can go forward
        /// </summary>
        public bool CanGoForward
        {
            get { return m_CustomBrowser.CanGoForward; }
        }

        /// <summary>
        /// Go back
        /// </summary>
        private void Back()
        {
            m_CustomBrowser.GoBack();
        }

        /// <summary>
        /// Go forward
        /// </summary>
        private void Forward()
        {
            m_CustomBrowser.GoForward();
        }

        /// <summary>
        /// Go to home page
        /// </summary>
        private void Home()
        {
            GoHome();
        }

        /// <summary>
        /// Refresh current page
        /// </summary>
        private void _Refresh()
        {
            // The WinForms WebBrowser reloads on Refresh. For the Chromium and Gecko controls
            // Refresh only repaints, so they reload through their own Reload.
            if (m_CustomBrowser.BrowserControl is ChromiumWebBrowser)
                ((ChromiumWebBrowser)m_CustomBrowser.BrowserControl).Reload();
            else if (m_CustomBrowser.BrowserControl is GeckoWebBrowser)
                ((GeckoWebBrowser)m_CustomBrowser.BrowserControl).Reload();
            else
                m_CustomBrowser.BrowserControl.Refresh();
        }
        #endregion

        #region IHttpConnControlExtension methods
        public List<ToolStripItem> AdministrationToolbarMenuItems
        {
            get
            {
                // A new list is built on every call. The item instances themselves are shared, and
                // they are the same ones that FixHttpMenu updates.
                return new List<ToolStripItem>() { btnHttpBack, btnHttpForward, btnHttpRefresh, btnHttpHome, btnAquireFields, txtHttpUrl };
            }
        }

        public List<ToolStripItem> AdministrationContextMenuItems
        {
            get
            {
                return new List<ToolStripItem>() { btnAdministration2 };
            }
        }

        #endregion

        #region UI events
        /// <summary>
        /// Restores Back session
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnHttpBack_Click(object sender, EventArgs e)
        {
            Back();
        }

        /// <summary>
        /// Restores Forward session
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnHttpForward_Click(object sender, EventArgs e)
        {
            Forward();
        }

        /// <summary>
        /// Restores Refresh session
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnHttpRefresh_Click(object sender, EventArgs e)
        {
            _Refresh();
        }

        /// <summary>
        /// Restores Home session
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnHttpHome_Click(object sender, EventArgs e)
        {
            Home();
        }

        private void btnAquireFields_Click(object sender, EventArgs e)
        {
            // The form is modeless and owned by this control, and it works directly on the live
            // browser.
            AquireHtmlFields frmAcquireFields = new AquireHtmlFields(m_CustomBrowser, m_HttpProperties, m_ConnectionParams.BaseItem.ItemId);
            frmAcquireFields.Show(this);
        }

        private void txtHttpUrl_KeyUp(object sender, KeyEventArgs e)
        {
            // Navigation is triggered only by Return. Every other key just edits the text.
            if (e.KeyCode == Keys.Return)
            {
                System.Windows.Forms.ToolStripTextBox txt = (System.Windows.Forms.ToolStripTextBox)sender;
                CurrentUrl = txt.Text;
            }
        }

        #endregion

        /// <summary>
        /// Updates the url box and the navigation buttons
        /// </summary>
        private void FixHttpMenu()
        {
            bool urlReadOnly;
            // The address box is editable only for real connections other than the help links. An
            // empty id and the internal web-links id are read-only.
            if (!m_ConnectionParams.BaseItem.ItemId.Equals(Guid.Empty) && !m_ConnectionParams.BaseItem.ItemId.Equals(ConnectionManager.ID_FOR_INTERNAL_WEBLINKS))
                urlReadOnly = m_ConnectionParams.BaseItem.ItemId.Equals(ConnectionManager.ID_FOR_INTERNAL_HELPLINKS);
            else
                urlReadOnly = true;

            // Any exception from the toolstrip item is swallowed, so that the URL and button
            // updates below still run.
            try
            {
                txtHttpUrl.ReadOnly = urlReadOnly;
                txtHttpUrl.Visible = true;
            }
            catch (Exception)
            {
            }

            string curUrl = CurrentUrl;
            bool canGoBack = CanGoBack;
            bool canGoForward = CanGoForward;

            txtHttpUrl.Text = curUrl;
            btnHttpBack.Enabled = canGoBack;
            btnHttpBack2.Enabled = canGoBack;
            btnHttpForward.Enabled = canGoForward;
            btnHttpForward2.Enabled = canGoForward;
        }

        /// <summary>
        /// Looks for the username/password fields and the submit button of the current document
        /// </summary>
        /// <param name="fields">Found fields</param>
        /// <param name="submitButton">Found submit button</param>
        public void ParseDocument(ref List<string> fields, ref string submitButton)
        {
            // Both results replace whatever the caller passed in. The incoming values are ignored.
            fields = m_CustomBrowser.GetUsernamePwdFieldsFromDocument();
            submitButton = m_CustomBrowser.GetSubmitButtonFromDocument();
        }

        public class ExtendedWebBrowser : WebBrowser
        {
            #region Messages
            private const int WM_PARENTNOTIFY = 0x210;
            private const int WM_DESTROY = 0x0002; 
            #endregion
            #region Events 
            /// <summary> 
            /// Event that is raised when the parent window is closed. 
            /// </summary> 
            public event EventHandler WindowClosed; 
            #endregion 
            #region Protected Methods 
            /// <summary> 
            /// Hooks to parent window events. 
            /// </summary> 
            protected override void WndProc(ref Message m)
            {
                switch (m.Msg)
                {
                    case WM_PARENTNOTIFY:
                        if (!this.DesignMode)
                        {//In Message m, the LoWord of wParam contains the event type (create, destroy,) that the child window sends //and the HiWord of wParam defines the ID value if the child window. //We're checking to see if the window is being destroyed. 
                            // For WM_PARENTNOTIFY the low word of wParam holds the child event.
                            // This compares the whole wParam, so it matches only when the high
                            // word, the child id, is zero.
                            if (m.WParam.ToInt32() == WM_DESTROY)
                            {
                                Message msg = new Message();
                                msg.Msg = WM_DESTROY;
                                if (WindowClosed != null)
                                    WindowClosed(this, new EventArgs());
                            }
                        }
                        // WM_PARENTNOTIFY goes to DefWndProc instead of base.WndProc, which
                        // bypasses the WebBrowser's own handling of this message.
                        DefWndProc(ref m);
                        break;
                    default:
                        base.WndProc(ref m);
                        break;
                }
            }
            #endregion 
        } 

    }
    public class ToolStripSpringTextBox : System.Windows.Forms.ToolStripTextBox
    {
        public override System.Drawing.Size GetPreferredSize(System.Drawing.Size constrainingSize)
        {
            // Use the default size if the item is on the overflow menu 
            // or on a vertical ToolStrip.
            if (this.IsOnOverflow || this.Owner.Orientation == System.Windows.Forms.Orientation.Vertical)
                return this.DefaultSize;

            // Declare a variable to store the total available width 
            // as it is calculated, starting with the display width of the  
            // owner minus the widths of the other items in the owner. 
            int width = this.Owner.DisplayRectangle.Width;

            // Subtract the width of the overflow button if it is displayed.  
            if (this.Owner.OverflowButton.Visible)
            {
                width = width - this.Owner.OverflowButton.Width - this.Owner.OverflowButton.Margin.Horizontal;
            }

            // Declare a variable to maintain a count of ToolStripSpringTextBox  
            // items currently displayed in the owning ToolStrip. 
            int springBoxCount = 0;

            // Subtract the width of the other items of the ToolStrip. 
            foreach (ToolStripItem item in this.Owner.Items)
            {
                // Ignore items on the overflow menu and hidden items. 
                if (item.IsOnOverflow || !item.Visible)
                    continue;
                if (item is ToolStripSpringTextBox)
                {
                    // For ToolStripSpringTextBox items, increment the count and  
                    // subtract the margin width from the total available width. 
                    springBoxCount++;
                    // Spring boxes subtract only their margins. Their widths are what is being
                    // computed, so counting them would shrink them against themselves.
                    width -= item.Margin.Horizontal;
                }
                else
                {
                    // For all other items, subtract the full width from the total  
                    // available width. 
                    width = width - item.Width - item.Margin.Horizontal;
                }
            }

            // If there are multiple ToolStripSpringTextBox items in the owning 
            // ToolStrip, divide the total available width between them. 
            if (springBoxCount > 1)
                width /= springBoxCount;

            // If the available width is less than the default width, use the  
            // default width, forcing one or more items onto the overflow menu. 
            if (width < this.DefaultSize.Width)
                width = this.DefaultSize.Width;

            // load the size into a Size object
            System.Drawing.Size overFlowFix = base.GetPreferredSize(constrainingSize);
            overFlowFix.Width = width;

            // Retrieve the preferred size from the base class, but change the 
            // width to the calculated width. 
            return overFlowFix;
        }
    }

    #region Authentication-Interfaces
    public struct HRESULT
    {
        public const int S_OK = 0x00000000;
        public const int S_FALSE = 0x00000001;
        public const int E_NOTIMPL = unchecked((int)0x80004001);
        public const int E_INVALIDARG = unchecked((int)0x80070057);
        public const int E_NOINTERFACE = unchecked((int)0x80004002);
        public const int E_FAIL = unchecked((int)0x80004005);
        public const int E_UNEXPECTED = unchecked((int)0x8000FFFF);
    }

    /// <summary>
    /// These are COM interop declarations. The GUIDs and member order must match the native
    /// interfaces exactly, or calls go to the wrong vtable slots.
    /// </summary>
    [ComImport, ComConversionLoss, InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("79EAC9D0-BAF9-11CE-8C82-00AA004BA90B")]
    public interface IAuthenticate
    {
        /// <summary>
        /// Authenticate returns a window handle and, as wide strings, a user name and password to
        /// the caller.
        /// </summary>
        void Authenticate([ComAliasName("UrlMonInterop.wireHWND")] out IntPtr phwnd, [MarshalAs(UnmanagedType.LPWStr)] out string pszUsername, [MarshalAs(UnmanagedType.LPWStr)] out string pszPassword);
    }

    [ComImport, InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("CB728B20-F786-11CE-92AD-00AA00A74CD0")]
    public interface IProfferService
    {
        /// <summary>
        /// The cookie returned here is the value that RevokeService later expects.
        /// </summary>
        void ProfferService([In] ref Guid rguidService, [In, MarshalAs(UnmanagedType.Interface)] IServiceProvider psp, out uint pdwCookie);
        void RevokeService([In] uint dwCookie);
    }

    [ComImport, InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("6D5140C1-7436-11CE-8034-00AA006009FA")]
    public interface IServiceProvider
    {
        void QueryService([In] ref Guid guidService, [In] ref Guid riid, out IntPtr ppvObject);
    }
    #endregion
}
