/*
 * Hosts a CefSharp Chromium browser as a Windows Forms control and drives it for a connection: it
 * starts the process-wide CEF runtime once, loads the connection's address, fills and optionally
 * submits a login form, and answers HTTP authentication challenges. One of the two Initialize
 * overloads must run first, because they create the browser field that most other members use.
 * Pages are read and changed through JavaScript built as strings and run with EvaluateScriptAsync.
 * The methods that return a page value block by pumping the Windows message loop until a task
 * continuation sets a local flag. Elements inside nested frames are addressed by paths such as
 * Frame:outer;Frame:inner;idOrName, which the reading methods build and the writing scripts walk.
 */
using System;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Threading.Tasks;
using CefSharp;
using CefSharp.WinForms;
using PlugInHttp.DataObjects;
using PlugInHttp.Interfaces;
using CloudAdminCommon.Interfaces;
using CloudAdminCommon.DataObjects;
using PlugInHttp.Helper;

namespace PlugInHttp.Controls
{
    /// <summary>
    /// Adapts ChromiumWebBrowser to the plug-in's browser interfaces. The form filling in
    /// OnLoadingStateChanged needs the connection, credential and HTTP settings that only the first
    /// Initialize overload stores.
    /// </summary>
    public class CustomChromiumControl : ICustomBrowser, ICustomBrowserExtension 
    {
        private ChromiumWebBrowser chromiumBrowser;
        public bool IgnoreCertificateWarning { get; set; }
        /// <summary>
        /// Becomes true once CEF raises IsBrowserInitializedChanged. NavigateUrl ignores calls
        /// until then.
        /// </summary>
        private bool m_Initialized = false;
        private IWin32Window m_Parent = null;
        #region IBrowser Members

        private event UrlChangedEventHandlerDelegate m_OnUrlChanged;
        private event ClientEventHandlerDelegate m_OnDisconnected;
        private ConnectionParameter m_ConnectionParams = null;
        private HttpConnectionProperties m_HttpConnectionProps = null;
        private CredentialsParameter m_CredParams = null;
        /// <summary>
        /// Makes the automatic form fill run once per control, on the first completed load after
        /// Initialize. Later loads of the same control skip it.
        /// </summary>
        private bool FormBasedAuthDone = false;

        public UrlChangedEventHandlerDelegate OnUrlChanged
        {
            get { return m_OnUrlChanged; }
            set { m_OnUrlChanged = value; }
        }

        public ClientEventHandlerDelegate OnDisconnected
        {
            get { return m_OnDisconnected; }
            set { m_OnDisconnected = value; }
        }

        public event EventHandler Navigated;

        private bool m_SupressJavaScriptMessages;
        public bool SupressJavaScriptMessages
        {
            get { return m_SupressJavaScriptMessages; }
            set { m_SupressJavaScriptMessages = value; }
        }
        public Control BrowserControl
        {
            get { return chromiumBrowser; }
        }

        /// <summary>
        /// Stores the connection, credential and HTTP settings for the later form fill, then
        /// creates the browser on the connection's address. Any exception is added to the
        /// application's message list instead of being thrown, and the browser field may then stay
        /// unset.
        /// </summary>
        public void Initialize(IWin32Window parent, ConnectionParameter connParams, CloudAdminCommon.DataObjects.CredentialsParameter credParams, HttpConnectionProperties httpConnProps)
        {
            m_ConnectionParams = connParams;
            m_HttpConnectionProps = httpConnProps;
            m_CredParams = credParams;
            m_Parent = parent;

            try
            {
                // CEF settings apply to the whole process and can be given only once. If another
                // control has already started CEF, these settings are skipped and the earlier ones
                // stay in force.
                if (!Cef.IsInitialized)
                {
                    // High-DPI support is turned on before Cef.Initialize, because it must be in
                    // place when the runtime starts.
                    if (HttpConfigDataAccessor.HttpSettings.EnableHighDPIChromium)
                        Cef.EnableHighDPISupport();
                    CefSettings settings = new CefSettings();
                    // The certificate choice is set both as a CefSettings property and as the
                    // matching command-line switch.
                    settings.IgnoreCertificateErrors = httpConnProps.IgnoreSecurityCertGecko;
                    if (settings.IgnoreCertificateErrors)
                        settings.CefCommandLineArgs.Add("ignore-certificate-errors", "1");
                    Cef.Initialize(settings);
                }
                // An empty Url falls back to the Destination property, so a connection that
                // defines only a destination still loads a page.
                string url = connParams.ConnectionProperties.Url;
                if (string.IsNullOrEmpty(url))
                    url = connParams.ConnectionProperties.Destination;

                chromiumBrowser = new ChromiumWebBrowser(url, null);

                chromiumBrowser.AllowDrop = false;
                chromiumBrowser.Name = "chromiumWebBrowser1";
                chromiumBrowser.TabIndex = 0;
                chromiumBrowser.Dock = DockStyle.Fill;

                string username = string.Empty;
                string password = string.Empty;

                if (credParams != null && credParams.CredentialsProperties != null)
                {
                    username = credParams.CredentialsProperties.Username;
                    password = prileno.vSIT2.vSecureIT2.GetClearTextPassword(credParams.CredentialsProperties.Password);
                }

                // The handlers are attached right after construction, so the browser's first
                // initialization and load events reach this control.
                AddEvents(chromiumBrowser);

                chromiumBrowser.InitializeLifetimeService();
            }
            catch (Exception ex)
            {
                CloudAdminAPI.Access.MessagesAccessor.Messages.AddMessage(parent,
                    CloudAdminAPI.Access.MessageTypes.Error,
                      global::PlugInHttp.Properties.Resources.ErrorInitializingChromium, ex);
            }
        }

        /// <summary>
        /// Lighter overload that only loads the given address. It stores no connection or HTTP
        /// settings, so the automatic form fill never runs for a control set up this way. Set
        /// IgnoreCertificateWarning before calling; it has an effect only if this call is the one
        /// that starts CEF.
        /// </summary>
        public void Initialize(IWin32Window parent, string connectionURL)
        {
            try
            {
                if (!Cef.IsInitialized)
                {
                    if (HttpConfigDataAccessor.HttpSettings.EnableHighDPIChromium)
                        Cef.EnableHighDPISupport();

                    CefSettings settings = new CefSettings();
                    if (IgnoreCertificateWarning)
                    {
                        settings.IgnoreCertificateErrors = IgnoreCertificateWarning;
                        if (settings.IgnoreCertificateErrors)
                            settings.CefCommandLineArgs.Add("ignore-certificate-errors", "1");
                    }

                    Cef.Initialize(settings);
                }

                chromiumBrowser = new ChromiumWebBrowser(connectionURL, null);

                chromiumBrowser.Dock = DockStyle.Fill;

                AddEvents(chromiumBrowser);

                chromiumBrowser.InitializeLifetimeService();

            }
            catch (Exception ex)
            {
                CloudAdminAPI.Access.MessagesAccessor.Messages.AddMessage(parent,
                    CloudAdminAPI.Access.MessageTypes.Error,
                      global::PlugInHttp.Properties.Resources.ErrorInitializingChromium, ex);
            }
        }

        /// <summary>
        /// Subscribes to the four browser events this control reacts to: initialization, loading
        /// state, title and address.
        /// </summary>
        private void AddEvents(ChromiumWebBrowser chromiumBrowser)
        {
            chromiumBrowser.IsBrowserInitializedChanged += new EventHandler(ChromiumBrowser_IsBrowserInitializedChanged);
            chromiumBrowser.LoadingStateChanged += new EventHandler<LoadingStateChangedEventArgs>(OnLoadingStateChanged);
            chromiumBrowser.TitleChanged += new EventHandler<TitleChangedEventArgs>(OnBrowserTitleChanged);
            chromiumBrowser.AddressChanged += new EventHandler<AddressChangedEventArgs>(OnBrowserAddressChanged);
        }

        private void OnBrowserConsoleMessage(object sender, ConsoleMessageEventArgs args)
        {
            DisplayOutput(string.Format("Line: {0}, Source: {1}, Message: {2}", args.Line, args.Source, args.Message));
        }

        private void OnBrowserStatusMessage(object sender, StatusMessageEventArgs args)
        {

        }

        /// <summary>
        /// Runs the form-based login once, when a load has finished, the connection uses form
        /// authentication, arguments exist and the fill has not yet run. All Input rows are written
        /// first. Button rows are clicked only when AutoSubmit is set. m_ConnectionParams is
        /// non-null here, because the only Initialize overload that sets m_HttpConnectionProps also
        /// sets it.
        /// </summary>
        private void OnLoadingStateChanged(object sender, LoadingStateChangedEventArgs args)
        {
            SetCanGoBack(args.CanGoBack);
            SetCanGoForward(args.CanGoForward);

            SetIsLoading(!args.CanReload);

            if (!args.IsLoading && m_HttpConnectionProps != null && m_HttpConnectionProps.AuthType == HttpAuthTypes.FormBased && !FormBasedAuthDone && m_HttpConnectionProps.Arguments != null)
            {
                foreach (HtmlRowData row in m_HttpConnectionProps.Arguments)
                {
                    if (row.FieldType == HtmlRowType.Input)
                    {
                        //Perform here because a lot of pages are like Gmail, that a add a new form after click of next button
                        //Therefore you have to try to search for the fields, before submittion
                        SetHtmlElementValue(row.FieldId, CloudAdminCommon.Access.ExtAppManager.ParseArgs(row.FieldContent, m_ConnectionParams.BaseItem.ItemId, m_CredParams));
                    }
                }
                if (m_HttpConnectionProps.AutoSubmit)
                {
                    foreach (HtmlRowData row in m_HttpConnectionProps.Arguments)
                    {
                        if (row.FieldType == HtmlRowType.Button)
                        {
                            // Walks the frame path the same way SetHtmlElementValue does.
                            // substring(6) removes the six-character "Frame:" prefix. A frame name
                            // that matches nothing leaves the search in the current document. The
                            // element is clicked by id if one exists, otherwise the first element
                            // with that name is clicked; if neither exists, nothing happens.
                            string scriptClickElement = "var elem = '" + EscapeJavaScriptString(row.FieldId) + "';\r\n" +
                                "\r\nvar splitToProcessFrames = elem.split(';');" +
                                "\r\nvar elementIdOrName = splitToProcessFrames[splitToProcessFrames.length-1];" + "\r\n" +
                                "\r\nvar finalFrameDoc = window.document;" + "\r\n\r\n" +

                                "if(splitToProcessFrames.length > 1){\r\n" +
                                "\tfor (var frmIndex=0;frmIndex<splitToProcessFrames.length-1;frmIndex++)" + "\r\n" +
                                "\t{" + "\r\n" +
                                "\t\tvar frameName = splitToProcessFrames[frmIndex].substring(6);" +"\r\n" +
                                "\t\t" + "\r\n" +
                                "\t\tvar nextFrame = finalFrameDoc.getElementsByName(frameName);" + "\r\n" +
                                "\t\t" + "\r\n" +
                                "\t\tif(nextFrame != undefined && nextFrame.length > 0)" + "\r\n" +
                                "\t\t{" + "\r\n" +
                                "\t\t\tfinalFrameDoc = finalFrameDoc.getElementsByName(frameName)[0].contentDocument;" + "\r\n" +
                                "\t\t}" + "\r\n" +
                                "\t}" + "\r\n" +
                                "}" + "\r\n\r\n" +

                                "if(finalFrameDoc.getElementById(elementIdOrName) !== undefined " + "\r\n" +
                                "&& finalFrameDoc.getElementById(elementIdOrName) !== null)" + "\r\n" +
                                "{" + "\r\n" +
                                "\tfinalFrameDoc.getElementById(elementIdOrName).click();" + "\r\n" +
                                "}" + "\r\n" +
                                "else if(finalFrameDoc.getElementsByName(elementIdOrName) !== undefined " + "\r\n" +
                                "&& finalFrameDoc.getElementsByName(elementIdOrName) !== null " + "\r\n" +
                                "&& finalFrameDoc.getElementsByName(elementIdOrName).length > 0)" + "\r\n" +
                                "{" + "\r\n" +
                                "\tfinalFrameDoc.getElementsByName(elementIdOrName)[0].click();" + "\r\n" +
                                "}";

                            // The click script is started without waiting for it to finish, so
                            // this handler returns before the page reacts.
                            chromiumBrowser.GetMainFrame().EvaluateScriptAsync(scriptClickElement).ContinueWith(x =>
                            {
                                JavascriptResponse response = x.Result;
                            });
                        }
                    }
                }
                // Set even when no field or button matched, so only this first completed load is
                // filled.
                FormBasedAuthDone = true;
            }
        }

        private void OnBrowserTitleChanged(object sender, TitleChangedEventArgs args)
        {
        }

        private void OnBrowserAddressChanged(object sender, AddressChangedEventArgs args)
        {
            // On address changed goes here because it can have in order to redirect to the right
            //url while is a single sign on with yahoo page for example.

            // Because of this, it is necessary to recreate the validation.
            if (m_OnUrlChanged != null)
            {
                // Reports each new address, including redirects, to whoever registered
                // OnUrlChanged.
                OnUrlChanged(args.Address);
            }

        }

        private List<IConnectionDocument> m_subWindows = new List<IConnectionDocument>();
        private List<CefSharp.IFrame> m_DocFrames = new List<CefSharp.IFrame>();

        private void SetCanGoBack(bool canGoBack)
        {
        }

        private void SetCanGoForward(bool canGoForward)
        {
        }

        private void SetIsLoading(bool isLoading)
        {
        }

        public void DisplayOutput(string output)
        {
        }

        private void ChromiumBrowser_IsBrowserInitializedChanged(object sender, EventArgs e)
        {
            m_Initialized = true;
        }

        #region Common browser functions
        public bool CanGoBack
        {
            get { return chromiumBrowser.CanGoBack; }
        }
        public void GoBack()
        {
            chromiumBrowser.Back();
        }

        public bool CanGoForward
        {
            get { return chromiumBrowser.CanGoForward; }
        }
        public void GoForward()
        {
            chromiumBrowser.Forward();
        }

        public void NavigateUrl(string url)
        {
            // Until the browser reports that it is initialized, only the address given to its
            // constructor loads.
            if (!m_Initialized) return;

            chromiumBrowser.GetMainFrame().LoadUrl(url);
        }
        /// <summary>
        /// Returns the main frame's address, which can differ from the address the browser was
        /// constructed with after redirects or navigation.
        /// </summary>
        public string GetCurrentUrl()
        {
            return chromiumBrowser.GetMainFrame().Url;
        }

        public List<IConnectionDocument> SubWindows
        {
            // This implementation always returns null instead of a list.
            get { return null; }
        }
        #endregion

        /// <summary>
        /// Each call replaces the browser's request handler, so only the most recent username and
        /// password are offered to authentication challenges.
        /// </summary>
        public void AuthenticateUsernamePwd(string username, string password)
        {
            // The credentials go only to the host of the connection's address.
            chromiumBrowser.RequestHandler = new MyRequestHandler(ConnectionHostHelper.GetHost(m_ConnectionParams), username, password);
        }

        /// <summary>
        /// Returns the id of the focused element in the focused frame, or its name when the id is
        /// empty, with FieldType set to Input. If the script fails or returns nothing, FieldId
        /// keeps its default value, but the frame prefix is still added.
        /// </summary>
        public HtmlRowData GetActiveElement()
        {
            HtmlRowData field = new HtmlRowData();

            string script = "document.activeElement.id? document.activeElement.id: document.activeElement.name";

            bool finish = false;

            IFrame chromiumFrame = chromiumBrowser.GetFocusedFrame();
            chromiumFrame.EvaluateScriptAsync(script).ContinueWith(x =>
            {
                JavascriptResponse response = x.Status == TaskStatus.RanToCompletion ? x.Result : null;

                if (response != null && response.Success && response.Result != null)
                {
                    object myValue = response.Result;
                    field.FieldId = myValue.ToString();
                    field.FieldType = global::PlugInHttp.DataObjects.HtmlRowType.Input;
                }

                finish = true;
            });

            // Pumps Windows messages until the continuation sets finish. Other UI events can run
            // in the meantime, and the loop does not end until the script task completes.
            while(!finish)
            {
                System.Windows.Forms.Application.DoEvents();
            }

            // Builds the frame path by climbing from the focused frame to the main frame. Example:
            // element "pass" in frame "bar" inside frame "foo" becomes "Frame:bar;pass" and then
            // "Frame:foo;Frame:bar;pass".
            while(chromiumFrame.IsMain == false)
            {
                field.FieldId = "Frame:" + chromiumFrame.Name + ";" + field.FieldId;
                chromiumFrame = chromiumFrame.Parent;
            }

            return field;
        }

        /// <summary>
        /// Finds a likely submit control. The script searches every form in the main document
        /// first, then each &lt;frame&gt; element's document recursively, adding "Frame:name;" for
        /// each level; iframe elements are not searched. Inside a form it goes depth-first and
        /// returns the first node that is a submit input (id preferred over name), has "submit" in
        /// its name, or is a BUTTON with "login" in its name. Returns an empty string when nothing
        /// matches or the script fails.
        /// </summary>
        public string GetSubmitButtonFromDocument()
        {
            string fieldId = string.Empty;

            string scriptFindByName = "function findRecursively(aNode, prefix) {\r\n" +
                "\tif (!aNode)\r\n" +
                "\t\treturn '';\r\n" +
                "\t\r\n" +
                "\tif(aNode.type === 'submit'){\r\n" +
                "\t\tif(aNode.id !== undefined && aNode.id !== null && aNode.id !== ''){\r\n" +
                "\t\t\treturn prefix + aNode.id;\r\n" +
                "\t\t}\r\n" +
                "\t\t\r\n" +
                "\t\tif(aNode.name !== undefined && aNode.name !== null && aNode.name !== ''){\r\n" +
                "\t\t\treturn prefix + aNode.name;\r\n" +
                "\t\t}\r\n" +
                "\t}\r\n" +
                "\t\r\n" +
                "\tif(aNode.name !== undefined && aNode.name.toLowerCase().includes('submit')){\r\n" +
                "\t\treturn prefix + aNode.name;\r\n" +
                "\t}\r\n" +
                "\t\r\n" +
                "\tif(aNode.name !== undefined && aNode.name.toLowerCase().includes('login') && aNode.nodeName === 'BUTTON'){\r\n" +
                "\t\treturn prefix + aNode.name;\r\n" +
                "\t}\r\n" +
                "\t\r\n" +
                "\tfor (var idx =0; idx<aNode.childNodes.length;idx++){\r\n" +
                "\t\tvar result = findRecursively(aNode.childNodes[idx], prefix);\r\n" +
                "\t\tif(result !== ''){\r\n" +
                "\t\t\treturn result;\r\n" +
                "\t\t}\r\n" +
                "\t}\r\n" +
                "\t\r\n" +
                "\treturn '';\r\n" +
                "}\r\n" +
                "\r\n" +
                "function parseDocument(docElem, prefix)\r\n" +
                "{\r\n" +
                "\tvar formsFound = docElem.getElementsByTagName('form');\r\n" +
                "\t\r\n" +
                "\tfor(var frmIndex =0; frmIndex < formsFound.length; frmIndex++)\r\n" +
                "\t{\r\n" +
                "\t\tvar result = findRecursively(formsFound[frmIndex], prefix);\r\n" +
                "\t\tif(result !== ''){\r\n" +
                "\t\t\treturn result;\r\n" +
                "\t\t}\r\n" +
                "\t}\r\n" +
                "\t\r\n" +
                "\tvar docFrames = docElem.getElementsByTagName('frame');\r\n" +
                "\t\r\n" +
                "\tif(docFrames !== undefined && docFrames.length > 0){\r\n" +
                "\t\tfor (var frameIndex =0; frameIndex < docFrames.length; frameIndex++)\r\n" +
                "\t\t{\r\n" +
                "\t\t\tvar result = parseDocument(docFrames[frameIndex].contentDocument, prefix + 'Frame:' + docFrames[frameIndex].name + ';');\r\n" +
                "\t\t\tif(result !== ''){\r\n" +
                "\t\t\t\treturn result;\r\n" +
                "\t\t\t}\r\n" +
                "\t\t}\r\n" +
                "\t}\r\n" +
                "\t\r\n" +
                "\treturn '';\r\n" +
                "}\r\n" +
                "\r\n" +
                "parseDocument(window.document, '');";

            bool finish = false;
            IFrame mainFrames = chromiumBrowser.GetMainFrame();

            mainFrames.EvaluateScriptAsync(scriptFindByName).ContinueWith(x =>
            {
                JavascriptResponse response = x.Status == TaskStatus.RanToCompletion ? x.Result : null;

                if (response != null && response.Success && response.Result != null)
                {
                    object myValue = response.Result;
                    fieldId = myValue.ToString();
                }

                finish = true;
            });

            // Blocks the same way GetActiveElement does, pumping messages until the continuation
            // has run.
            while (!finish)
            {
                System.Windows.Forms.Application.DoEvents();
            }

            return fieldId;
        }

        /// <summary>
        /// Lists INPUT elements whose id or name looks like a username or password field, searching
        /// forms and then nested &lt;frame&gt; documents with frame-path prefixes. Each element is
        /// added at most once: the id is checked against the username pattern, then the name, then
        /// both against the password pattern. The script joins the matches with commas. Example: id
        /// "UserName" and name "password" give "UserName,password", which becomes two list entries.
        /// </summary>
        public List<string> GetUsernamePwdFieldsFromDocument()
        {
            List<string> myFields = new List<string>();

            string scriptFindByName = "function findRecursively(aNode, prefix) {\r\n" +
                "\tif (!aNode)\r\n" +
                "\t\treturn;\r\n" +
                "\r\n" +
                "\tif (aNode.nodeName === 'INPUT' && aNode.id !== undefined && aNode.id.search(reUser) != -1){\r\n" +
                "\t\tmatchElements.push(prefix + aNode.id);\r\n" +
                "\t}\r\n" +
                "\telse if(aNode.nodeName === 'INPUT' && aNode.name !== undefined && aNode.name.search(reUser) != -1){\r\n" +
                "\t\tmatchElements.push(prefix + aNode.name);\r\n" +
                "\t}\r\n" +
                "\telse if (aNode.nodeName === 'INPUT' && aNode.id !== undefined && aNode.id.search(rePwd) != -1){\r\n" +
                "\t\tmatchElements.push(prefix + aNode.id);\r\n" +
                "\t}\r\n" +
                "\telse if(aNode.nodeName === 'INPUT' && aNode.name !== undefined && aNode.name.search(rePwd) != -1){\r\n" +
                "\t\tmatchElements.push(prefix + aNode.name);\r\n" +
                "\t}\r\n" +
                "\r\n" +
                "\tfor (var idx=0; idx<aNode.childNodes.length;idx++)\r\n" +
                "\t\tfindRecursively(aNode.childNodes[idx], prefix);\r\n" +
                "}\r\n" +
                "\r\n" +
                "function parseDocument(docElem, prefix)\r\n" +
                "{\r\n" +
                "\tvar formsFound = docElem.getElementsByTagName('form');\r\n" +
                "\t\r\n" +
                "\tfor(var frmIndex =0; frmIndex < formsFound.length; frmIndex++)\r\n" +
                "\t{\r\n" +
                "\t\tfindRecursively(formsFound[frmIndex], prefix);\r\n" +
                "\t}\r\n" +
                "\t\r\n" +
                "\tvar docFrames = docElem.getElementsByTagName('frame');\r\n" +
                "\t\r\n" +
                "\tif(docFrames !== undefined && docFrames.length > 0){\r\n" +
                "\t\tfor (var frameIndex =0; frameIndex < docFrames.length; frameIndex++)\r\n" +
                "\t\t{\r\n" +
                "\t\t\tparseDocument(docFrames[frameIndex].contentDocument, prefix + 'Frame:' + docFrames[frameIndex].name + ';');\r\n" +
                "\t\t}\r\n" +
                "\t}\r\n" +
                "}\r\n" +
                "\r\n" +
                "var matchElements = [];\r\n" +
                "var reUser = new RegExp('us[e]{0,1}r[-|_]{0,1}name|login[-|_]{0,1}user', 'i');\r\n" +
                "var rePwd = new RegExp('^pwd$|pass[-|_]{0,1}word', 'i');\r\n" +
                "\r\n" +
                "parseDocument(window.document, '');\r\n" +
                "\r\n" +
                "var result = '';\r\n" +
                "\r\n" +
                "for(var matchIndex=0; matchIndex<matchElements.length; matchIndex++){\r\n" +
                "\t\r\n" +
                "\tif(result === ''){\r\n" +
                "\t\tresult = matchElements[matchIndex];\r\n" +
                "\t}\r\n" +
                "\telse{\r\n" +
                "\t\tresult = result + ',' + matchElements[matchIndex];\r\n" +
                "\t}\r\n" +
                "}\r\n" +
                "\r\n" +
                "result;";

            bool finish = false;
            IFrame mainFrames = chromiumBrowser.GetMainFrame();

            mainFrames.EvaluateScriptAsync(scriptFindByName).ContinueWith(x =>
            {
                JavascriptResponse response = x.Status == TaskStatus.RanToCompletion ? x.Result : null;

                if (response != null && response.Success && response.Result != null)
                {
                    // When nothing matched, the script returns an empty string, so Split yields
                    // one empty entry and the list holds a single "".
                    string myValue = (string)response.Result;

                    foreach (string test in myValue.Split(','))
                        myFields.Add(test);
                }

                finish = true;
            });

            while (!finish)
            {
                System.Windows.Forms.Application.DoEvents();
            }

            return myFields;
        }

        /// <summary>
        /// Writes val into the value property of the element the path points to, looking it up by
        /// id first and then taking the first element with that name. Both the path and the value
        /// are escaped before being placed in single-quoted script literals. The script is started
        /// without waiting, so the method returns before the page changes.
        /// </summary>
        public void SetHtmlElementValue(string id, string val)
        {
            // The delimiter between frames and the element is ';'
            // Example:
            //          Frame:foo;Frame:bar;pass
            // foo -> frame, with name foo
            // bar -> frame inside foo, with name bar
            // pass -> id or name of the element

            string script = "var elem = '" + EscapeJavaScriptString(id) + "';var val = '" + EscapeJavaScriptString(val) + "';" +
                "\r\nvar splitToProcessFrames = elem.split(';');" +
                "\r\nvar elementIdOrName = splitToProcessFrames[splitToProcessFrames.length-1];" + "\r\n" +
                "\r\nvar finalFrameDoc = window.document;" + "\r\n\r\n" +

                "if(splitToProcessFrames.length > 1){\r\n" +
                "\tfor (var frmIndex=0;frmIndex<splitToProcessFrames.length-1;frmIndex++)" + "\r\n" +
                "\t{" + "\r\n" +
                "\t\tvar frameName = splitToProcessFrames[frmIndex].substring(6);" +"\r\n" +
                "\t\t" + "\r\n" +
                "\t\tvar nextFrame = finalFrameDoc.getElementsByName(frameName);" + "\r\n" +
                "\t\t" + "\r\n" +
                "\t\tif(nextFrame != undefined && nextFrame.length > 0)" + "\r\n" +
                "\t\t{" + "\r\n" +
                "\t\t\tfinalFrameDoc = finalFrameDoc.getElementsByName(frameName)[0].contentDocument;" + "\r\n" +
                "\t\t}" + "\r\n" +
                "\t}" + "\r\n" +
                "}" + "\r\n\r\n" +

                "if(finalFrameDoc.getElementById(elementIdOrName) !== undefined " + "\r\n" +
                "&& finalFrameDoc.getElementById(elementIdOrName) !== null)" + "\r\n" +
                "{" + "\r\n" +
                "\tfinalFrameDoc.getElementById(elementIdOrName).value = val;" + "\r\n" +
                "}" + "\r\n" +
                "else if(finalFrameDoc.getElementsByName(elementIdOrName) !== undefined " + "\r\n" +
                "&& finalFrameDoc.getElementsByName(elementIdOrName) !== null " + "\r\n" +
                "&& finalFrameDoc.getElementsByName(elementIdOrName).length > 0)" + "\r\n" +
                "{" + "\r\n" +
                "\tfinalFrameDoc.getElementsByName(elementIdOrName)[0].value = val;" + "\r\n" +
                "}";

            chromiumBrowser.GetMainFrame().EvaluateScriptAsync(script).ContinueWith(x =>
            {
                JavascriptResponse response = x.Result;
            });

        }

        /// <summary>
        /// Makes a string usable inside a single-quoted JavaScript literal. Backslashes are doubled
        /// first, so the backslashes added by the later replacements are not doubled again.
        /// Example: O'Brien becomes O\'Brien. CR, LF, U+2028 and U+2029 are escaped because each of
        /// them ends a line in JavaScript. Null becomes an empty string.
        /// </summary>
        private static string EscapeJavaScriptString(string value)
        {
            if (value == null)
                return string.Empty;

            return value.Replace("\\", "\\\\")
                .Replace("'", "\\'")
                .Replace("\r", "\\r")
                .Replace("\n", "\\n")
                .Replace("\u2028", "\\u2028")
                .Replace("\u2029", "\\u2029");
        }

        /// <summary>
        /// Queues the script on the browser's main frame without waiting for a result. Exceptions
        /// raised by the call are caught and dropped.
        /// </summary>
        public void RunScripts(string command)
        {
            try
            {
                chromiumBrowser.ExecuteScriptAsync(command);
            }
            catch (Exception ex)
            {

            }

        }

        /// <summary>
        /// Runs the script and converts its result to an int. The continuation is scheduled on the
        /// caller's synchronization context and runs while the loop pumps messages. A failed script
        /// yields its error message and a null result yields the text "null"; Convert.ToInt32
        /// throws on either, and the catch returns 0. Example: "1+2" returns 3. Calling without a
        /// synchronization context makes FromCurrentSynchronizationContext throw, which also
        /// returns 0.
        /// </summary>
        public int RunScriptsAndGetInteger(string command)
        {
            try
            {
                object javascriptResult = null;
                bool finish = false;

                chromiumBrowser.EvaluateScriptAsync(command).ContinueWith(t =>
                {
                    if (t.Status == TaskStatus.RanToCompletion)
                    {
                        var response = t.Result;

                        javascriptResult = response.Success ? (response.Result ?? "null") : response.Message;
                    }

                    finish = true;

                }, System.Threading.Tasks.TaskScheduler.FromCurrentSynchronizationContext());

                while (!finish)
                {
                    System.Windows.Forms.Application.DoEvents();
                }

                // A faulted or canceled task leaves javascriptResult null, so the method returns 0.
                if (javascriptResult != null)
                    return Convert.ToInt32(javascriptResult);
            }
            catch (Exception)
            {
                return 0;
            }

            return 0;
        }

        /// <summary>
        /// Same flow as RunScriptsAndGetInteger, but returns the result as text. A failed script
        /// returns its error message, a null result returns "null", and a faulted or canceled task
        /// or any exception returns an empty string.
        /// </summary>
        public string RunScriptsAndGetString(string command)
        {
            try
            {
                object javascriptResult = null;
                bool finish = false;

                chromiumBrowser.EvaluateScriptAsync(command).ContinueWith(t =>
                {
                    if (t.Status == TaskStatus.RanToCompletion)
                    {
                        var response = t.Result;

                        javascriptResult = response.Success ? (response.Result ?? "null") : response.Message;
                    }

                    finish = true;

                }, System.Threading.Tasks.TaskScheduler.FromCurrentSynchronizationContext());

                while (!finish)
                {
                    System.Windows.Forms.Application.DoEvents();
                }

                if (javascriptResult != null)
                    return javascriptResult.ToString();
            }
            catch (Exception)
            {
                return string.Empty;
            }

            return string.Empty;
        }
        #endregion
    }

    /// <summary>
    /// Holds UI-thread marshalling helpers for controls.
    /// </summary>
    public static class ControlExtensions
    {
        /// <summary>
        /// Runs the action at once when already on the control's thread. Otherwise it is queued
        /// with BeginInvoke, and the method returns without waiting for it.
        /// </summary>
        public static void InvokeOnUiThreadIfRequired(this Control control, Action action)
        {
            if (control.InvokeRequired)
            {
                control.BeginInvoke(action);
            }
            else
            {
                action();
            }
        }
    }

    /// <summary>
    /// Request handler whose only active member is GetAuthCredentials. The other members return the
    /// values that keep CEF's default behavior, and all cookies are allowed.
    /// </summary>
    public class MyRequestHandler : IRequestHandler
    {
        private string host, userName, password;

        public MyRequestHandler(String host, String userName, String password)
        {
            this.host = host;
            this.userName = userName;
            this.password = password;
        }

        /// <summary>
        /// Returning false lets every navigation go ahead.
        /// </summary>
        bool IRequestHandler.OnBeforeBrowse(IWebBrowser browserControl, IBrowser browser, IFrame frame, IRequest request, bool isRedirect, bool test)
        {
            return false;
        }

        bool IRequestHandler.OnOpenUrlFromTab(IWebBrowser browserControl, IBrowser browser, IFrame frame, string targetUrl, WindowOpenDisposition targetDisposition, bool userGesture)
        {
            return OnOpenUrlFromTab(browserControl, browser, frame, targetUrl, targetDisposition, userGesture);
        }

        protected virtual bool OnOpenUrlFromTab(IWebBrowser browserControl, IBrowser browser, IFrame frame, string targetUrl, WindowOpenDisposition targetDisposition, bool userGesture)
        {
            return false;
        }

        /// <summary>
        /// Returning false leaves certificate errors unhandled here, so this handler does not let
        /// such requests continue.
        /// </summary>
        bool IRequestHandler.OnCertificateError(IWebBrowser browserControl, IBrowser browser, CefErrorCode errorCode, string requestUrl, ISslInfo sslInfo, IRequestCallback callback)
        {
            return false;
        }

        void IRequestHandler.OnPluginCrashed(IWebBrowser browserControl, IBrowser browser, string pluginPath)
        {

        }

        public bool GetAuthCredentials(IWebBrowser chromiumWebBrowser, IBrowser browser, string originUrl, bool isProxy, string host, int port, string realm, string scheme, IAuthCallback callback)
        {
            // Sends the stored credentials only to a challenge of the connection's own host, whatever
            // the realm or scheme; any other host gets none.
            if (!string.Equals(host, this.host, StringComparison.OrdinalIgnoreCase))
                return false;
            // Continue passes the stored credentials to CEF, and returning true tells CEF the
            // challenge is being answered.
            callback.Continue(userName, password);
            return true;
        }

        void IRequestHandler.OnRenderProcessTerminated(IWebBrowser browserControl, IBrowser browser, CefTerminationStatus status)
        {
        }

        bool IRequestHandler.OnQuotaRequest(IWebBrowser browserControl, IBrowser browser, string originUrl, long newSize, IRequestCallback callback)
        {
            return false;
        }

        void IRequestHandler.OnRenderViewReady(IWebBrowser browserControl, IBrowser browser)
        {
        }

        /// <summary>
        /// Returning false leaves client-certificate selection to CEF's default handling.
        /// </summary>
        public bool OnSelectClientCertificate(IWebBrowser browserControl, IBrowser browser, bool isProxy, string host, int port, System.Security.Cryptography.X509Certificates.X509Certificate2Collection certificates, ISelectClientCertificateCallback callback)
        {
            return false;
        }

        public void OnResourceRedirect(IWebBrowser browserControl, IBrowser browser, IFrame frame, IRequest request, IResponse response, ref string newUrl)
        {

        }

        public bool CanGetCookies(IWebBrowser chromiumWebBrowser, IBrowser browser, IFrame frame, IRequest request)
        {
            return true;
        }

        public bool CanSetCookie(IWebBrowser chromiumWebBrowser, IBrowser browser, IFrame frame, IRequest request, Cookie cookie)
        {
            return true;
        }

        public IResourceRequestHandler GetResourceRequestHandler(IWebBrowser chromiumWebBrowser, IBrowser browser, IFrame frame, IRequest request, bool isNavigation, bool isDownload, string requestInitiator, ref bool disableDefaultHandling)
        {
            // Returning null leaves resource loading to CEF's default handling.
            return null;
        }

        public void OnDocumentAvailableInMainFrame(IWebBrowser chromiumWebBrowser, IBrowser browser)
        {

        }
    }

    /// <summary>
    /// Decides certificate errors by the public IgnoreCertWarning flag, which must be set before a
    /// certificate error occurs.
    /// </summary>
    public class CustomRequestHandler : CefSharp.Handler.RequestHandler
    {
        public bool IgnoreCertWarning;

        protected override bool OnCertificateError(IWebBrowser chromiumWebBrowser, IBrowser browser, CefErrorCode errorCode, string requestUrl, ISslInfo sslInfo, IRequestCallback callback)
        {
            // With the flag true, the request continues despite the certificate error and true is
            // returned. With the flag false, the callback is told not to continue and false is
            // returned.
            callback.Continue(IgnoreCertWarning);
            return IgnoreCertWarning;
        }
    }
}
