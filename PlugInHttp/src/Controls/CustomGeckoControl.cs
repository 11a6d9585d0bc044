/*
 * Wraps a GeckoFx browser behind the ICustomBrowser interfaces. One of two Initialize overloads
 * creates the browser and wires its events, and navigation, history, script evaluation and form
 * helpers then act on that browser. When a page finishes loading under form-based authentication,
 * the configured input rows are filled and, with auto-submit, the button rows are clicked, once
 * per instance. Requests to open a new window are cancelled and reopened as a new HTTP connection
 * through the connection manager, whose document is kept in the sub-window list. Field ids used
 * for filling and clicking may carry a "Frame:name;" prefix that routes them into a named frame,
 * and GetActiveElement builds ids in that same form.
 */
using CloudAdminAPI.Access;
using CloudAdminAPI.DataObjects;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Interfaces;
using Gecko;
using Gecko.DOM;
using Gecko.Events;
using PlugInHttp.DataObjects;
using PlugInHttp.Helper;
using PlugInHttp.Interfaces;
using PlugInHttp.Properties;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;



namespace PlugInHttp.Controls
{
    /// <summary>
    /// Every member that touches geckoWebBrowser needs an Initialize overload to have run first,
    /// since the field is null until then.
    /// </summary>
    public class CustomGeckoControl : ICustomBrowser, ICustomBrowserExtension
    {
        /// <summary>
        /// Created by whichever Initialize overload runs; BrowserControl returns this instance, and
        /// every navigation, DOM and script member uses it.
        /// </summary>
        private Gecko.GeckoWebBrowser geckoWebBrowser;
        /// <summary>
        /// These three are set only by the four-argument Initialize. The URL-based overload leaves
        /// them null, so AuthenticateUsernamePwd and the form-filling and new-window handlers
        /// depend on the other overload.
        /// </summary>
        private ConnectionParameter m_ConnectionParams;
        private CredentialsParameter m_CredParams;
        private HttpConnectionProperties m_HttpConnectionProps;

        /// <summary>
        /// Called with the completed page's address each time a document finishes loading.
        /// </summary>
        private event UrlChangedEventHandlerDelegate m_OnUrlChanged;

        /// <summary>
        /// Called with no arguments when the Gecko window closes.
        /// </summary>
        private event ClientEventHandlerDelegate m_OnDisconnected;

        /// <summary>
        /// Forwarded from the browser's Navigated event, which only the URL-based Initialize
        /// overload subscribes.
        /// </summary>
        public event EventHandler Navigated;


        /// <summary>
        /// Read by the URL-based Initialize at call time, so it must be set before that call for
        /// the certificate-error handler to be attached.
        /// </summary>
        public bool IgnoreCertificateWarning { get; set; }

        /// <summary>
        /// Plain get/set over the field, so assigning replaces any earlier handler instead of
        /// adding to it.
        /// </summary>
        public UrlChangedEventHandlerDelegate OnUrlChanged
        {
            get
            {
                return m_OnUrlChanged;
            }
            set
            {
                m_OnUrlChanged = value;
            }
        }

        public ClientEventHandlerDelegate OnDisconnected
        {
            get
            {
                return m_OnDisconnected;
            }
            set
            {
                m_OnDisconnected = value;
            }
        }

        /// <summary>
        /// Set after the first form-based fill so later page loads in this instance do not refill
        /// fields or click again.
        /// </summary>
        private bool FormBasedAuthDone = false;

        private bool m_SupressJavaScriptMessages = false;

        public bool SupressJavaScriptMessages
        {
            get { return m_SupressJavaScriptMessages; }
            set { m_SupressJavaScriptMessages = value; }
        }



        public Control BrowserControl
        {
            get
            {
                return geckoWebBrowser;
            }
        }



        /// <summary>
        /// Stores the parameters for the later handlers, starts Gecko through the helper, builds
        /// the browser and subscribes the window-closed, document-completed and create-window
        /// events, then loads about:blank. An exception is reported as an error message against the
        /// parent window instead of being thrown.
        /// </summary>
        public void Initialize(IWin32Window parent, ConnectionParameter connParams, CredentialsParameter credParams, HttpConnectionProperties httpConnProps)
        {
            try
            {
                m_ConnectionParams = connParams;
                m_HttpConnectionProps = httpConnProps;
                m_CredParams = credParams;

                GeckoFxHelper.Start();

                geckoWebBrowser = new GeckoWebBrowser();
              

                // geckoWebBrowser1
                this.geckoWebBrowser.Name = "geckoWebBrowser1";
                this.geckoWebBrowser.TabIndex = 0;

                geckoWebBrowser.UseHttpActivityObserver = false;

                geckoWebBrowser.WindowClosed += new EventHandler(browser_WindowClosed);
                geckoWebBrowser.DocumentCompleted += new EventHandler<GeckoDocumentCompletedEventArgs>(geckoWebBrowser_DocumentCompleted);
                geckoWebBrowser.AllowDrop = false;
                geckoWebBrowser.CreateWindow += new EventHandler<GeckoCreateWindowEventArgs>(geckoWebBrowser_CreateWindow);

                
                // The certificate-error handler is attached only when the HTTP connection
                // properties ask for it; otherwise NSS errors are not handled here.
                if (httpConnProps.IgnoreSecurityCertGecko)
                {
                    geckoWebBrowser.NSSError += new EventHandler<GeckoNSSErrorEventArgs>(geckoWebBrowser_NSSError);
                }


                geckoWebBrowser.Navigate("about:blank");
            }
            catch (Exception ex)
            {
                MessagesAccessor.Messages.AddMessage(parent, CloudAdminAPI.Access.MessageTypes.Error, Resources.ErrorInitializingGeckoFX, ex);
            }
        }

        /// <summary>
        /// Lighter setup for a plain browser: it fills its container and forwards Navigated. It
        /// wires no document-completed, window-closed or create-window handlers and stores no
        /// connection parameters. Failures are reported the same way as in the other overload.
        /// </summary>
        public void Initialize(IWin32Window parent, string connectionURL)
        {
            try
            {
                GeckoFxHelper.Start();

                geckoWebBrowser = new GeckoWebBrowser() { Dock = System.Windows.Forms.DockStyle.Fill };

                geckoWebBrowser.Navigated += geckoWebBrowser_Navigated;
                if (IgnoreCertificateWarning)
                {
                    geckoWebBrowser.NSSError += new EventHandler<GeckoNSSErrorEventArgs>(geckoWebBrowser_NSSError);
                }
            }
            catch (Exception ex)
            {
                MessagesAccessor.Messages.AddMessage(parent, CloudAdminAPI.Access.MessageTypes.Error, Resources.ErrorInitializingGeckoFX, ex);
            }
        }

        /// <summary>
        /// Clicks the input element with the given id. For "Frame:main;login" it finds the frame
        /// named main among the top document's frame elements and recurses into that frame's
        /// content document with "login". If no frame has that name, the whole id, prefix included,
        /// is looked up in doc. Elements that are not input elements are ignored.
        /// </summary>
        private void InvokeClick(GeckoDocument doc, string id)
        {
            GeckoElement e;
            if (id.ToLower().StartsWith("frame:"))
            {
                // The start index 6 skips the six characters of "frame:". The prefix test is
                // case-insensitive, so for "Frame:main;login" the semicolon is at index 10, and 10
                // − 6 gives a four-character name, "main".
                string frameId = id.Substring(6, id.IndexOf(';') - 6);
                foreach (Gecko.GeckoHtmlElement gecko in geckoWebBrowser.Document.GetElementsByTagName("frame"))
                {
                    GeckoFrameElement frame = (GeckoFrameElement)gecko;
                    if (frame.Name == frameId)
                    {
                        InvokeClick(frame.ContentDocument, id.Substring(id.IndexOf(';') + 1));
                        return;
                    }
                }
            }
            e = doc.GetElementById(id);

            if (e is GeckoInputElement)
            {
                (((GeckoInputElement)e)).Click();
            }
        }

        /// <summary>
        /// Documents opened from this browser's new-window requests, in the order they were
        /// created.
        /// </summary>
        List<IConnectionDocument> m_subWindows = new List<IConnectionDocument>();

        

        /// <summary>
        /// Reports the completed URL first. On the first completion under form-based
        /// authentication, every Input row's field gets its content after ExtAppManager.ParseArgs
        /// expands it with this item's id and the credentials. Only then, when AutoSubmit is set,
        /// is each Button row's field clicked in row order, so a click sees the values already
        /// filled.
        /// </summary>
        private void geckoWebBrowser_DocumentCompleted(object sender, GeckoDocumentCompletedEventArgs e)
        {
            if (m_OnUrlChanged != null)
            {
                m_OnUrlChanged(e.Uri.ToString());
            }
          
            if (m_HttpConnectionProps.AuthType == HttpAuthTypes.FormBased && !FormBasedAuthDone && m_HttpConnectionProps.Arguments != null)
            {
                foreach (HtmlRowData row in m_HttpConnectionProps.Arguments)
                {
                    if (row.FieldType == HtmlRowType.Input)
                    {
                        SetHtmlElementValue(row.FieldId, ExtAppManager.ParseArgs(row.FieldContent, m_ConnectionParams.BaseItem.ItemId, m_CredParams));
                    }
                }

                if (m_HttpConnectionProps.AutoSubmit)
                {
                    foreach (HtmlRowData row in m_HttpConnectionProps.Arguments)
                    {
                        if (row.FieldType == HtmlRowType.Button && row.FieldType == HtmlRowType.Button)
                        {
                            InvokeClick(geckoWebBrowser.Document, row.FieldId);
                        }
                    }
                }
                // Set even when no row found a matching element, so a later page load does not
                // repeat the fill.
                FormBasedAuthDone = true;
            }
        }

        /// <summary>
        /// Closing the Gecko window is reported to the owner as a disconnect of this client.
        /// </summary>
        private void browser_WindowClosed(object sender, EventArgs e)
        {
            if (m_OnDisconnected != null)
            {
                m_OnDisconnected();
            }
        }


        /// <summary>
        /// Turns a page's request for a new window into a new HTTP connection. The request copies
        /// the parent item's text, targets the new browser's URL with the Gecko browser type, and
        /// is marked NewWindowOnly with a parent connection id. The connection manager creates the
        /// document, its HttpClientControl is connected with the same arguments, and Gecko's own
        /// window is cancelled.
        /// </summary>
        private void geckoWebBrowser_CreateWindow(object sender, GeckoCreateWindowEventArgs e)
        {
            ConnectionParameter args = new ConnectionParameter();
            BaseItem m_baseItem = new BaseItem();
            m_baseItem.Text = m_ConnectionParams.BaseItem.Text;

            ConnectionProperties connProps = new ConnectionProperties();
            connProps.Protocol = ConnectionProtocols.HTTP;
            connProps.Destination = e.WebBrowser.Url.ToString();

            HttpConnectionProperties httpProps = new HttpConnectionProperties();
            httpProps.UseStandardBrowser = false;
            httpProps.BrowserType = BrowserTypes.Gecko;

            if (args.SpecialParameters == null)
            {
                args.SpecialParameters = new System.Collections.Generic.Dictionary<string, object>();
            }
            args.SpecialParameters.Add("NewWindowOnly", true);
            // The parent id defaults to this connection's item id. When this connection is itself
            // a new-window child carrying a valid, non-empty ParentConnId, that id is passed on
            // instead, so windows opened from windows all point at the same root connection. A
            // value that does not parse as a Guid leaves the default.
            System.Guid parentConnId = m_ConnectionParams.BaseItem.ItemId;
            if (m_ConnectionParams.SpecialParameters != null && m_ConnectionParams.SpecialParameters.ContainsKey("NewWindowOnly"))
            {
                if (m_ConnectionParams.SpecialParameters.ContainsKey("ParentConnId"))
                {
                    try
                    {
                        Guid newId = new Guid(m_ConnectionParams.SpecialParameters["ParentConnId"].ToString());
                        if (!newId.Equals(Guid.Empty))
                        {
                            parentConnId = newId;
                        }
                    }
                    catch (Exception exc)
                    {

                    }
                }
            }

            if (args.SpecialParameters.ContainsKey("ParentConnId"))
            {
                args.SpecialParameters["ParentConnId"] = parentConnId;
            }
            else
            {
                args.SpecialParameters.Add("ParentConnId", parentConnId);
            }

            CloudAdminCommon.DataObjects.DisplayProperties displ;
            // The child gets its own DisplayProperties object from Clone, and its connection place
            // is read from that object.
            displ = (CloudAdminCommon.DataObjects.DisplayProperties)m_ConnectionParams.DisplayProperties.Clone();

            args.BaseItem = m_baseItem;
            args.ConnectionProperties = connProps;
            args.DisplayProperties = displ;
            args.ConnPlace = displ.ConnectionPlace;
            if (args.Properties == null)
            {
                args.Properties = new System.Collections.Generic.List<object>();

            }
            args.Properties.Add(m_baseItem);
            args.Properties.Add(connProps);
            args.Properties.Add(httpProps);
            args.Properties.Add(displ);

            
            IConnectionDocument doc = null;
            ConnectionManagerAccessor.ConnectionManager.Connect(args, out doc);

            ((HttpClientControl)doc.ClientControl).Connect(args, null);

            // Cancelling stops Gecko from opening its own window, since the page now opens in the
            // new connection document.
            e.Cancel = true;
            // Kept so callers can reach the child documents through SubWindows.
            m_subWindows.Add(doc);
        }

        /// <summary>
        /// For an NSS error whose message mentions "certificate", records an untrusted-certificate
        /// override for that URI and certificate through the CertOverrideService, reloads the URI
        /// and marks the event handled. Other NSS errors are left unhandled.
        /// </summary>
        private void geckoWebBrowser_NSSError(object sender, GeckoNSSErrorEventArgs e)
        {
            if (e.Message.ToLower().Contains("certificate"))
            {
                CertOverrideService service = CertOverrideService.GetService();
                service.RememberValidityOverride(e.Uri, e.Certificate, CertOverride.Untrusted, false);
                geckoWebBrowser.Navigate(e.Uri.AbsoluteUri);
                e.Handled = true;
            }
        }

        private void geckoWebBrowser_Navigated(object sender, GeckoNavigatedEventArgs e)
        {
            Navigated?.Invoke(sender, e);
        }

        public void NavigateUrl(string url)
        {
            geckoWebBrowser.Navigate(url);
        }

        public string GetCurrentUrl()
        {
            return geckoWebBrowser.Url.ToString();
        }

        /// <summary>
        /// History state and moves are passed straight through to Gecko.
        /// </summary>
        public bool CanGoBack
        {
            get
            {
                return geckoWebBrowser.CanGoBack;
            }
        }
        public void GoBack()
        {
            geckoWebBrowser.GoBack();
        }

        public bool CanGoForward
        {
            get
            {
                return geckoWebBrowser.CanGoForward;
            }
        }

        public void GoForward()
        {
            geckoWebBrowser.GoForward();
        }

        /// <summary>
        /// Returns the live list rather than a copy, so callers also see windows added later.
        /// </summary>
        public List<IConnectionDocument> SubWindows
        {
            get { return m_subWindows; }
        }

        /// <summary>
        /// Stores the credentials under the connection's host in the prompt service held by
        /// GeckoFxHelper. It needs m_ConnectionParams, which only the four-argument Initialize
        /// sets.
        /// </summary>
        public void AuthenticateUsernamePwd(string username, string password)
        {
            // The credentials go only to the host of the connection's address.
            GeckoFxHelper.ThePromptService.SetUserAndPassword(ConnectionHostHelper.GetHost(m_ConnectionParams), username, password);
        }

        /// <summary>
        /// Describes the focused element as a form row. Focus is followed down through frame
        /// elements, each adding "Frame:name;", so focus on input "user" inside frame "main" gives
        /// FieldId "Frame:main;user". The id is used, or the Name attribute when the id is empty.
        /// Input tags become Input rows and every other tag a Button row. On an exception, the row
        /// is returned as filled so far.
        /// </summary>
        public HtmlRowData GetActiveElement()
        {
            HtmlRowData result = new HtmlRowData();
            try
            {
                string prefix = string.Empty;
                GeckoHtmlElement e = geckoWebBrowser.Document.ActiveElement;
                while (e.TagName.ToLower().Contains("frame"))
                {
                    GeckoFrameElement frame = (GeckoFrameElement)e;
                    prefix = prefix + "Frame:" + frame.Name + ";";
                    e = frame.ContentWindow.Document.ActiveElement;
                }

                if (!string.IsNullOrEmpty(e.Id))
                {
                    result.FieldId = prefix + e.Id;
                }
                else
                {
                    result.FieldId = prefix + e.GetAttribute("Name");
                }
                
                if (e.TagName.ToLower().Contains("input"))
                { 
                    result.FieldType = HtmlRowType.Input;
                }
                else 
                {
                    result.FieldType = HtmlRowType.Button;
                }
            }
            catch (Exception)
            {
            }
            return result;
        }

        

        /// <summary>
        /// Sets an input element's value using the same "Frame:name;rest" routing as InvokeClick,
        /// but only one level deep: the rest is looked up directly in each top-level frame with
        /// that name. Unlike InvokeClick, a frame id with no matching frame sets nothing. Non-input
        /// elements and unknown ids are ignored.
        /// </summary>
        public void SetHtmlElementValue(string id, string val)
        {
            if (id.ToLower().StartsWith("frame:"))
            {
                string frameId = id.Substring(6, id.IndexOf(';') - 6);
                foreach (Gecko.GeckoHtmlElement gecko in geckoWebBrowser.Document.GetElementsByTagName("frame"))
                {
                    GeckoFrameElement frame = (GeckoFrameElement)gecko;
                    if (frame.Name == frameId)
                    {
                        Gecko.GeckoElement g_e = frame.ContentWindow.Document.GetElementById(id.Substring(id.IndexOf(';')+1));
                        if (g_e is GeckoInputElement)
                        {
                            ((GeckoInputElement)g_e).Value = val;
                        }
                    }
                }
            }
            else
            {
                GeckoElement e;
                e = geckoWebBrowser.Document.GetElementById(id);
                if (e is GeckoInputElement)
                {
                    ((GeckoInputElement)e).Value = val;
                }
            }
        }

        /// <summary>
        /// Returns the id of the first submit control found in the document's forms, or the empty
        /// string when there is none.
        /// </summary>
        public string GetSubmitButtonFromDocument()
        {
            return GetSubmitButtonFromHtmlCollection(geckoWebBrowser.Document.Forms, string.Empty);
        }

        /// <summary>
        /// Searches depth-first. A frame element's own forms are searched first with the frame
        /// prefix added. Then the element matches when its id or tag name contains "submit" in any
        /// case, and then its child nodes are searched through the node overload. The first match
        /// wins, and the id comes back without a frame prefix. An exception from a child search is
        /// shown in a message box, and the loop moves on.
        /// </summary>
        public string GetSubmitButtonFromHtmlCollection(GeckoElementCollection coll, string prefix)
        {
            foreach (GeckoHtmlElement element in coll)
            {
                if (element.TagName.ToLower().Contains("frame"))
                {
                    GeckoFrameElement frame = (GeckoFrameElement)element;
                    prefix = prefix + "Frame:" + frame.Name + ";";
                    string result_ = GetSubmitButtonFromHtmlCollection(((GeckoDocument)frame.ContentWindow.Document).Forms, prefix);
                    if (!string.IsNullOrEmpty(result_))
                    {
                        return result_;
                    }
                }
                if (element.Id != null)
                {
                    if (element.Id.ToLower().Contains("submit") || element.TagName.ToLower().Contains("submit"))
                    {
                         return element.Id;
                    }
                }
                try
                {
                    if (element.HasChildNodes && element.ChildNodes != null)
                    {
                        string result = GetSubmitButtonFromHtmlCollection(element.ChildNodes, prefix);
                        if (!string.IsNullOrEmpty(result))
                        {
                            return result;
                        }
                    }
                }
                catch (Exception exc)
                {
                    MessageBox.Show(exc.Message);
                }
            }
            return string.Empty;
        }




        /// <summary>
        /// Node overload: returns the id of the first input element in document order whose id
        /// contains "submit", or whose type attribute contains "submit" while its id is non-empty.
        /// For example, an input with id "go" and type "submit" yields "go". Other nodes are
        /// searched through their children.
        /// </summary>
        public string GetSubmitButtonFromHtmlCollection(GeckoNodeCollection coll, string prefix)
        {
            string result = string.Empty;
            foreach (GeckoNode node in coll)
            {
                if (node.NodeName != null)
                {
                    if (node is GeckoInputElement)
                    {
                        GeckoInputElement element = (GeckoInputElement)node;
                        if (element.Id.ToLower().Contains("submit") || (element.Id != string.Empty && element.GetAttribute("type") != null && element.GetAttribute("type").ToLower().Contains("submit")))
                        {
                            return element.Id;
                        }
                    }
                }
                if (node.HasChildNodes && node.ChildNodes != null)
                {
                    string result_ = GetSubmitButtonFromHtmlCollection(node.ChildNodes, prefix);
                    if (!string.IsNullOrEmpty(result_))
                    {
                        return result_;
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Collects the ids of input elements whose ids contain any entry of
        /// HtmlRowHelper.MatchingIds, across the document's forms and their frames.
        /// </summary>
        public List<string> GetUsernamePwdFieldsFromDocument()
        {
            List<string> fields = new List<string>();
            GetUsernamePwdFieldsFromHtmlCollection(ref fields, geckoWebBrowser.Document.Forms, string.Empty);
            return fields;
        }

        /// <summary>
        /// Walks the tree like the submit search but gathers every match instead of stopping at the
        /// first. Frames are searched before the element itself, and ids are added without a frame
        /// prefix.
        /// </summary>
        public void GetUsernamePwdFieldsFromHtmlCollection(ref List<string> myFields, GeckoElementCollection coll, string prefix)
        {
            foreach (GeckoHtmlElement element in coll)
            {
               if (element.TagName.ToLower().Contains("frame"))
                {
                    GeckoFrameElement frame = (GeckoFrameElement)element;
                    prefix = prefix + "Frame:" + frame.Name + ";";
                    GetUsernamePwdFieldsFromHtmlCollection(ref myFields, ((GeckoDocument)frame.ContentWindow.Document).Forms, prefix);
                    
                }
                if (element.Id != null)
                {
                    // Only the id is lower-cased, so an entry must be lower case to match. The
                    // break adds an element at most once even when several entries match.
                    foreach (string match in HtmlRowHelper.MatchingIds)
                    {
                        if (element.Id.ToLower().Contains(match) && element.TagName.ToLower().Contains("input"))
                        {
                            myFields.Add(element.Id);
                            break;
                        }
                    }
                }
                try
                {
                    if (element.HasChildNodes && element.ChildNodes != null)
                    {
                        
                        GetUsernamePwdFieldsFromHtmlCollection(ref myFields, element.ChildNodes, prefix);
                    }
                }
                catch (Exception exc)
                {
                    MessageBox.Show(exc.Message);
                }
            }           
        }

        /// <summary>
        /// Node overload: adds the id of each input element that contains a matching entry, then
        /// recurses into the children, so nested inputs are listed in document order.
        /// </summary>
        public void GetUsernamePwdFieldsFromHtmlCollection(ref List<string> myFields, GeckoNodeCollection coll, string prefix)
        {
            foreach (GeckoNode node in coll)
            {
                if (node.NodeName != null)
                {
                    if (node is GeckoInputElement)
                    {
                        GeckoInputElement element = (GeckoInputElement)node;
                        foreach (string match in HtmlRowHelper.MatchingIds)
                        {
                            if (element.Id.ToLower().Contains(match))
                            {
                                myFields.Add(element.Id);
                                break;
                            }
                        }
                    }
                }
                if (node.HasChildNodes && node.ChildNodes != null)
                {
                    GetUsernamePwdFieldsFromHtmlCollection(ref myFields, node.ChildNodes, prefix);
                }
            }
        }

        /// <summary>
        /// Evaluates the command in a JS context for the page window. Script errors are swallowed,
        /// and any other exception propagates to the caller.
        /// </summary>
        public void RunScripts(string command)
        {
            try
            {
                using (Gecko.AutoJSContext context = new Gecko.AutoJSContext(geckoWebBrowser.Window.DomWindow))
                {
                    context.EvaluateScript(command);
                }
            }
            catch (GeckoJavaScriptException gex)
            {
            }
            catch (Exception ex)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the result only when it is a JS string. For example, "document.title" gives the
        /// title, while "1+1", any other non-string result or a script error gives the empty
        /// string.
        /// </summary>
        public string RunScriptsAndGetString(string command)
        {
            try
            {
                using (Gecko.AutoJSContext context = new Gecko.AutoJSContext(geckoWebBrowser.Window.DomWindow))
                {
                    JsVal val = context.EvaluateScript(command);
                    if (val.IsString)
                    {
                        return val.ToString();
                    }
                }
            }
            catch (GeckoJavaScriptException gex)
            {
                return string.Empty;
            }
            catch (Exception ex)
            {
                throw ex;
            }
            return string.Empty;
        }

        /// <summary>
        /// Returns the result only when it is a JS integer. For example, "1+1" gives 2, while a
        /// string result or a script error gives 0, so 0 cannot tell a real zero from a failure.
        /// </summary>
        public int RunScriptsAndGetInteger(string command)
        {
            try
            {
                using (Gecko.AutoJSContext context = new Gecko.AutoJSContext(geckoWebBrowser.Window.DomWindow))
                {
                    JsVal val = context.EvaluateScript(command);
                    if (val.IsInt)
                    {
                        return val.I32;
                    }
                }
            }
            catch (GeckoJavaScriptException gex)
            {
                return 0;
            }
            catch (Exception ex)
            {
                throw ex;
            }
            return 0;
        }
    }
}
