/*
 * Hosts Internet Explorer in a WinForms browser control so the HTTP plug-in can show a page, fill
 * in a form-based login and turn pop-ups into connections of their own. An Initialize overload
 * must run first. It creates the browser, and the connection overload also stores the connection,
 * credential and HTTP properties that the page-load and pop-up handlers read. The discovery
 * methods return field locators that carry one "Frame:name;" prefix per frame level. The value and
 * click helpers parse that same prefix to reach an element inside nested frames. Each completed
 * page reports its URL and applies the configured login fields until one of them succeeds, and IE
 * pop-ups are opened through the connection manager as new documents kept in a list.
 */
using CloudAdminAPI.DataObjects;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Interfaces;
using static PlugInHttp.Controls.HttpClientControl;
using Microsoft.Win32;
using PlugInHttp.DataObjects;
using PlugInHttp.Forms;
using PlugInHttp.Helper;
using PlugInHttp.Interfaces;
using SHDocVw;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Security.Cryptography.X509Certificates;
using System.Windows.Forms;

namespace PlugInHttp.Controls
{
  /// <summary>
  /// Implements both browser interfaces over a single ExtendedWebBrowser, which is created by
  /// Initialize; every other member uses ieBrowser, so call Initialize first.
  /// </summary>
  public class CustomIEControl : global::PlugInHttp.Interfaces.ICustomBrowser, global::PlugInHttp.Interfaces.ICustomBrowserExtension
  {
    /// <summary>
    /// Represents the control which will be shown to the user.
    /// </summary>
    public ExtendedWebBrowser ieBrowser;

    /// <summary>
    /// IE automation object behind ieBrowser; it stays null until the control's handle is created,
    /// and ie_NewWindow2 reads it from the child control to hand a pop-up over.
    /// </summary>
    public SHDocVw.InternetExplorer ie;

    public WebBrowserAuthenticator browserAuth;

    public bool IgnoreCertificateWarning { get; set; }

    /// <summary>
    /// An overall event handler which will be triggered when the Internet Explorer page/url changes caused by any type of event.
    /// </summary>
    private event UrlChangedEventHandlerDelegate m_OnUrlChanged;

    /// <summary>
    /// Exposes the private event's delegate directly, so assigning replaces any earlier handler
    /// instead of adding one; browser_DocumentCompleted calls it with each completed URL.
    /// </summary>
    public UrlChangedEventHandlerDelegate OnUrlChanged
    {
      get { return m_OnUrlChanged; }
      set { m_OnUrlChanged = value; }
    }

    /// <summary>
    /// An overall event handler which will be triggered when the browser window is closed.
    /// </summary>
    private event ClientEventHandlerDelegate m_OnDisconnected;

    /// <summary>
    /// Assigning replaces any earlier handler; browser_WindowClosed invokes it with no arguments.
    /// </summary>
    public ClientEventHandlerDelegate OnDisconnected
    {
      get { return m_OnDisconnected; }
      set { m_OnDisconnected = value; }
    }

    public event EventHandler Navigated;

    private ConnectionParameter m_ConnectionParams;

    private CredentialsParameter m_CredParams;

    private HttpConnectionProperties m_HttpConnectionProps;

    private bool m_SupressJavaScriptMessages = false;

    /// <summary>
    /// Set to true by SetHtmlElementValue or InvokeClick once an element is found; after that,
    /// later document loads skip the form-based login.
    /// </summary>
    private bool FormBasedAuthDone = false;

    /// <summary>
    /// Connection documents created by ie_NewWindow2 for pop-ups; SubWindows returns this same list
    /// instance.
    /// </summary>
    private List<IConnectionDocument> m_subWindows = new List<IConnectionDocument>();

    public bool SupressJavaScriptMessages
    {
      get { return m_SupressJavaScriptMessages; }
      set { m_SupressJavaScriptMessages = value; }
    }

    /// <summary>
    /// Initializes the Internet Explorer control.
    /// </summary>
    /// <param name="parent">
    /// The associating parent control, where the Web Browser should be attached.
    /// </param>
    /// <param name="connectionURL">
    /// The connection URL which holds the information for the login page ETC.
    /// </param>
    public void Initialize(IWin32Window parent, string connectionURL)
    {
      ieBrowser = new ExtendedWebBrowser();
      ieBrowser.Dock = DockStyle.Fill;

      // ServicePointManager is process-wide, so this callback governs every connection made
      // through it, not only this browser.
      System.Net.ServicePointManager.ServerCertificateValidationCallback = ValidateServerCertificate;

      System.Net.ServicePointManager.Expect100Continue = true;

      ieBrowser.ScriptErrorsSuppressed = true;

      ieBrowser.Navigated += IEWebBrowser_Navigated;

      // The IE automation object exists once the control has a handle (not under Mono).
      ieBrowser.HandleCreated += (sender, e) =>
      {
        try
        {
          // If ActiveXInstance throws NotSupportedException, ie stays null and no NewWindow2
          // handler is attached, so pop-ups are not intercepted.
          ie = ieBrowser.ActiveXInstance as SHDocVw.InternetExplorer;
        }
        catch (NotSupportedException)
        {
        }
        if (ie != null)
          ie.NewWindow2 += ie_NewWindow2;
      };
    }

    /// <summary>
    /// Initializes the control for a connection: keeps its parameters for the form-based login and
    /// the pop-ups, and attaches the page-load and close handlers.
    /// </summary>
    public void Initialize(IWin32Window parent, ConnectionParameter connParams, CredentialsParameter credParams, HttpConnectionProperties httpConnProps)
    {
      // Stored before the base Initialize because browser_DocumentCompleted and ie_NewWindow2 read
      // them. The handlers below are attached afterwards because ieBrowser only exists once that
      // call returns.
      m_ConnectionParams = connParams;
      m_CredParams = credParams;
      m_HttpConnectionProps = httpConnProps;
      Initialize(parent, string.Empty);
      ieBrowser.DocumentCompleted += browser_DocumentCompleted;
      ieBrowser.WindowClosed += browser_WindowClosed;
    }

    public HtmlRowData GetActiveElement()
    {
      return GetActiveElement(this.ieBrowser.Document, string.Empty);
    }

    public HtmlRowData GetActiveElement(System.Windows.Forms.HtmlDocument doc, string prefix)
    {
      HtmlRowData field = new HtmlRowData();
      try
      {
        // Uses Id when it is not null, otherwise Name; the frame prefix is put in front so
        // SetHtmlElementValue can find the element again.
        if (doc.ActiveElement.Id != null)
        {
          field.FieldId = prefix + doc.ActiveElement.Id;
        }
        else
        {
          field.FieldId = prefix + doc.ActiveElement.Name;
        }
        // A focused frame or iframe is matched by name against the document's frames, and the
        // search recurses into that frame's document with "Frame:name;" appended. For example,
        // focus in input "user" inside frame "main" gives "Frame:main;user".
        if (doc.ActiveElement.TagName.ToLower().Contains("frame"))
        {
          foreach (System.Windows.Forms.HtmlWindow window in doc.Window.Frames)
          {
            if (doc.ActiveElement.Name.Equals(window.Name))
            {
              return GetActiveElement(window.Document, prefix + "Frame:" + window.Name + ";");
            }
          }
        }
        // Any focused element that is not an input, such as a link, is classed as a button.
        if (doc.ActiveElement.TagName.ToLower().Contains("input"))
        {
          field.FieldType = HtmlRowType.Input;
        }
        else
        {
          field.FieldType = HtmlRowType.Button;
        }
      }
      catch (Exception ex)
      {
      }
      // If any property access throws, the partly filled field is returned as it stands, possibly
      // with no FieldId.
      return field;
    }

    public List<string> GetUsernamePwdFieldsFromDocument()
    {
      List<string> myFields = new List<string>();
      GetUsernamePwdFieldsFromHtmlCollection(ref myFields, ieBrowser.Document.Forms);
      return myFields;
    }

    public string GetSubmitButtonFromDocument()
    {
      try
      {
        // Starts at the top document's forms with no prefix; an exception gives an empty string,
        // the same result as no match.
        return GetSubmitButtonFromDocument(ieBrowser.Document.Forms, string.Empty, ieBrowser.Document);
      }
      catch (Exception ex)
      {
        return string.Empty;
      }
    }

    /// <summary>
    /// Depth-first search. The first match wins, tested in this order: name containing "submit", a
    /// button whose name contains "login", a type attribute containing "submit". Frames are searched only
    /// after the whole collection.
    /// </summary>
    public string GetSubmitButtonFromDocument(System.Windows.Forms.HtmlElementCollection coll, string prefix, System.Windows.Forms.HtmlDocument doc)
    {
      foreach (System.Windows.Forms.HtmlElement he in coll)
      {
        // Both name tests return the Name even when an Id exists; only the type test below prefers
        // the Id.
        if (he.Name.ToLower().Contains("submit"))
        {
          return prefix + he.Name;
        }
        if (he.Name.ToLower().Contains("login") && he.TagName != null && he.TagName.ToLower().Contains("button"))
        {
          return prefix + he.Name;
        }
        if (he.GetAttribute("type") != null && he.GetAttribute("type").ToLower().Contains("submit"))
        {
          if (!string.IsNullOrEmpty(he.Id))
          {
            return prefix + he.Id;
          }
          else if (!string.IsNullOrEmpty(he.Name))
          {
            return prefix + he.Name;
          }
        }
        if (he.Children != null && he.Children.Count > 0)
        {
          // The nested call gets the same doc, so it also ends with a pass over that document's
          // frames before the loop moves on to the next sibling.
          string result = GetSubmitButtonFromDocument(he.Children, prefix, doc);
          if (!string.IsNullOrEmpty(result))
          {
            return result;
          }
        }
      }
      foreach (System.Windows.Forms.HtmlWindow window in doc.Window.Frames)
      {
        string result = GetSubmitButtonFromDocument(window.Document.Forms, prefix + "Frame:" + window.Name + ";", window.Document);
        if (!string.IsNullOrEmpty(result))
        {
          return result;
        }
      }
      // An empty string means nothing matched at this level or below.
      return string.Empty;
    }

    public void GetUsernamePwdFieldsFromHtmlCollection(ref List<string> myFields, System.Windows.Forms.HtmlElementCollection coll)
    {
      GetUsernamePwdFieldsFromHtmlCollection(ref myFields, coll, string.Empty, ieBrowser.Document);
    }

    public void GetUsernamePwdFieldsFromHtmlCollection(ref List<string> myFields, System.Windows.Forms.HtmlElementCollection coll, string prefix, System.Windows.Forms.HtmlDocument doc)
    {
      foreach (System.Windows.Forms.HtmlElement he in coll)
      {
        // An element with an Id is tested by its Id alone; its Name is used only when the Id is
        // null or empty.
        if (!string.IsNullOrEmpty(he.Id))
        {
          foreach (string _id in HtmlRowHelper.MatchingIds)
          {
            if (he.Id.ToLower().Contains(_id) && he.TagName.ToLower().Contains("input"))
            {
              myFields.Add(prefix + he.Id);
              // Stopping at the first matching entry adds an element at most once per visit.
              break;
            }
          }
        }
        else
        {
          foreach (string _id in HtmlRowHelper.MatchingIds)
          {
            if (he.Name.ToLower().Contains(_id) && he.TagName.ToLower().Contains("input"))
            {
              myFields.Add(prefix + he.Name);
              break;
            }
          }
        }
        if (he.Children != null && he.Children.Count > 0)
        {
          // As in the submit search, each nested call ends with its own pass over the frames of
          // doc.
          GetUsernamePwdFieldsFromHtmlCollection(ref myFields, he.Children, prefix, doc);
        }
      }
      foreach (System.Windows.Forms.HtmlWindow window in doc.Window.Frames)
      {
        GetUsernamePwdFieldsFromHtmlCollection(ref myFields, window.Document.Forms, prefix + "Frame:" + window.Name + ";", window.Document);
      }
    }

    public void SetHtmlElementValue(string id, string val)
    {
      SetHtmlElementValue(this.ieBrowser.Document, id, val);
    }

    public void SetHtmlElementValue(System.Windows.Forms.HtmlDocument doc, string id, string val)
    {
      // For the locator "Frame:main;user", the window name is "main" (characters 6 up to the first
      // ';'), and the call recurses with "user". Nested prefixes are removed one level per call.
      // If no frame has that name, the whole locator is looked up as an element id below.
      if (id.ToLower().StartsWith("frame:"))
      {
        string windows = id.Substring(6, id.IndexOf(';') - 6);
        foreach (System.Windows.Forms.HtmlWindow window in doc.Window.Frames)
        {
          if (window.Name.Equals(windows))
          {
            SetHtmlElementValue(window.Document, id.Substring(id.IndexOf(';') + 1), val);
            return;
          }
        }
      }
      System.Windows.Forms.HtmlElement el = doc.GetElementById(id);
      if (el != null)
      {
        // Writes the Value attribute; a successful write marks the form-based login as done, which
        // stops browser_DocumentCompleted from filling fields again.
        el.SetAttribute("Value", val);
        this.FormBasedAuthDone = true;
      }
    }

    /// <summary>
    /// Resolves frame prefixes the same way as SetHtmlElementValue, then clicks the element found
    /// by id and marks the form-based login as done.
    /// </summary>
    private void InvokeClick(System.Windows.Forms.HtmlDocument doc, string id)
    {
      if (id.ToLower().StartsWith("frame:"))
      {
        string windows = id.Substring(6, id.IndexOf(';') - 6);
        foreach (System.Windows.Forms.HtmlWindow window in doc.Window.Frames)
        {
          if (window.Name.Equals(windows))
          {
            InvokeClick(window.Document, id.Substring(id.IndexOf(';') + 1));
            return;
          }
        }
      }
      System.Windows.Forms.HtmlElement el = doc.GetElementById(id);
      if (el != null)
      {
        el.InvokeMember("click");
        this.FormBasedAuthDone = true;
      }
    }

    /// <summary>
    /// After a page request completed by the IE the URL change is reported.
    /// For form-based authentication the configured fields are filled in and optionally submitted.
    /// </summary>
    private void browser_DocumentCompleted(Object sender, WebBrowserDocumentCompletedEventArgs e)
    {
      // Reported for every completed document, which for a framed page can include the documents
      // of its frames.
      if (m_OnUrlChanged != null && e != null)
      {
        m_OnUrlChanged(e.Url.ToString());
      }
      // All inputs are filled before any button is clicked, so the values are in place when the
      // form is submitted. For example, with inputs user and password, button loginBtn and
      // AutoSubmit set, both fields are filled and then loginBtn is clicked; without AutoSubmit
      // only the fields are filled.
      if (m_HttpConnectionProps.AuthType == HttpAuthTypes.FormBased && !FormBasedAuthDone)
      {
        if (m_HttpConnectionProps.Arguments != null)
        {
          foreach (var field in m_HttpConnectionProps.Arguments)
          {
            if (field.FieldType == HtmlRowType.Input)
            {
              // The value written is FieldContent as resolved by ExtAppManager.ParseArgs with this
              // connection's item id and credentials.
              SetHtmlElementValue(ieBrowser.Document, field.FieldId, ExtAppManager.ParseArgs(field.FieldContent, m_ConnectionParams.BaseItem.ItemId, m_CredParams));
            }
          }
          if (m_HttpConnectionProps.AutoSubmit)
          {
            foreach (var field in m_HttpConnectionProps.Arguments)
            {
              if (field.FieldType == HtmlRowType.Button)
              {
                InvokeClick(ieBrowser.Document, field.FieldId);
              }
            }
          }
        }
      }
    }

    /// <summary>
    /// Fires when the IE control will be closed and raises the disconnected event.
    /// </summary>
    private void browser_WindowClosed(Object sender, EventArgs e)
    {
      // Raised when the hosted page closes its window; nothing happens if no handler is assigned.
      if (m_OnDisconnected != null)
      {
        m_OnDisconnected();
      }
    }

    /// <summary>
    /// Replaces an IE pop-up with a new plug-in connection. It builds parameters for an IE-only
    /// HTTP connection flagged NewWindowOnly, connects it through the connection manager, and hands
    /// the new browser's automation object back to IE as the target window.
    /// </summary>
    private void ie_NewWindow2(ref object ppDisp, ref bool Cancel)
    {
      var currConnParams = new ConnectionParameter();
      var base_Item = new BaseItem();
      base_Item.Text = m_ConnectionParams.BaseItem.Text;
      var connProps = new ConnectionProperties();
      connProps.Protocol = CloudAdminAPI.DataObjects.ConnectionProtocols.PlugIn;
      connProps.Destination = "NewIeWindow";

      HttpConnectionProperties httpConnProps = new HttpConnectionProperties();
      httpConnProps.BrowserType = BrowserTypes.InternetExplorer;
      httpConnProps.UseStandardBrowser = false;

      if (currConnParams.SpecialParameters == null)
        currConnParams.SpecialParameters = new Dictionary<string, object>();

      currConnParams.SpecialParameters.Add("NewWindowOnly", true);

      // The parent id is this connection's item id, unless this connection is itself a pop-up
      // whose ParentConnId parses to a non-empty Guid. For example, root R opens pop-up A with
      // ParentConnId R. When A opens B, A's parameters carry R, so B also gets R and not A's id. A
      // parse failure keeps the item id.
      Guid parentId = m_ConnectionParams.BaseItem.ItemId;

      if (m_ConnectionParams.SpecialParameters != null && m_ConnectionParams.SpecialParameters.ContainsKey("NewWindowOnly") &&
        m_ConnectionParams.SpecialParameters.ContainsKey("ParentConnId"))
      {
        try
        {
          Guid tempId = new Guid(m_ConnectionParams.SpecialParameters["ParentConnId"].ToString());
          if (!tempId.Equals(Guid.Empty))
          {
            parentId = tempId;
          }
        }
        catch (Exception ex)
        {

        }
      }

      if (currConnParams.SpecialParameters.ContainsKey("ParentConnId"))
      {
        currConnParams.SpecialParameters["ParentConnId"] = parentId;
      }

      else
      {
        currConnParams.SpecialParameters.Add("ParentConnId", parentId);
      }

      // The child takes a clone of this connection's display properties, and its connection place
      // comes from that clone.
      var connProps1 = (DisplayProperties)m_ConnectionParams.DisplayProperties.Clone();
      currConnParams.BaseItem = base_Item;
      currConnParams.ConnectionProperties = connProps;
      currConnParams.DisplayProperties = connProps1;
      currConnParams.ConnPlace = connProps1.ConnectionPlace;

      if (currConnParams.Properties == null)
        currConnParams.Properties = new List<object>();

      // Properties holds the same objects assigned above, in this order, including the HTTP
      // properties that select the embedded Internet Explorer browser.
      currConnParams.Properties.Add(base_Item);
      currConnParams.Properties.Add(connProps);
      currConnParams.Properties.Add(httpConnProps);
      currConnParams.Properties.Add(connProps1);

      IConnectionDocument doc = null;

      // The manager fills doc; its client control is then connected with the same parameters.
      ConnectionManagerAccessor.ConnectionManager.Connect(currConnParams, out doc);

      HttpClientControl x = ((HttpClientControl)doc.ClientControl);
      x.Connect(currConnParams, null);

      ((CustomIEControl)x.m_CustomBrowser).ie.RegisterAsBrowser = true;

      // Returning the child's Application object as ppDisp makes IE load the pop-up into the
      // child's browser instead of a separate window, and Cancel is left unchanged. This needs the
      // child's ie to be set, which happens in its HandleCreated handler.
      ppDisp = ((CustomIEControl)x.m_CustomBrowser).ie.Application;

      // Kept so callers can reach pop-up documents through SubWindows.
      this.m_subWindows.Add(doc);
    }

    public void NavigateUrl(string url)
    {
      ieBrowser.Navigate(url);
    }

    public string GetCurrentUrl()
    {
      return ieBrowser.Url.ToString();
    }

    public bool CanGoBack
    {
      get { return ieBrowser.CanGoBack; }
    }

    public void GoBack()
    {
      ieBrowser.GoBack();
    }

    public bool CanGoForward
    {
      get { return ieBrowser.CanGoForward; }
    }

    public void GoForward()
    {
      ieBrowser.GoForward();
    }

    public Control BrowserControl
    {
      get { return ieBrowser; }
    }

    public List<IConnectionDocument> SubWindows
    {
      get { return m_subWindows; }
    }

    #region IE Specific functions


    public void AuthenticateUsernamePwd(string username, string password)
    {
      // Each call replaces the authenticator held in browserAuth.
      browserAuth = new WebBrowserAuthenticator(this.ieBrowser, username, password);
    }

    /// <summary>
    /// Executes a JavaScript command on a currently set internet explorer document.
    /// </summary>
    /// <param name="command">
    /// The specified command.
    /// </param>
    /// <returns>
    /// The result of the JavaScript command.
    /// </returns>
    public string IeOnlyEval(string command)
    {
      // Passes the command to JavaScript eval on the current document without catching exceptions;
      // a null script result returns null.
      var result = ieBrowser.Document.InvokeScript("eval", new String[] { command });
      if (result != null)
      {
        return result.ToString();
      }

      return null;
    }

    /// <summary>
    /// Calls the script function named by command with no arguments; it is skipped when no document
    /// is loaded, and any exception is ignored.
    /// </summary>
    public void RunScripts(string command)
    {
      try
      {
        if (this.ieBrowser.Document != null)
        {
          this.ieBrowser.Document.InvokeScript(command);
        }
      }
      catch (Exception ex)
      {

      }
    }

    /// <summary>
    /// Returns 0 when there is no document, when the result is null, when Convert.ToInt32 cannot
    /// convert it, or on any other exception, so a real zero looks the same. For example, a script
    /// returning 42 or "42" gives 42.
    /// </summary>
    public int RunScriptsAndGetInteger(string command)
    {
      try
      {
        if (this.ieBrowser.Document != null)
        {
          var val = this.ieBrowser.Document.InvokeScript(command);
          if (val != null)
          {
            return Convert.ToInt32(val);
          }
        }
      }
      catch (Exception ex)
      {
        return 0;
      }
      return 0;
    }

    /// <summary>
    /// Same pattern as the integer version, with an empty string for no document, a null result or
    /// any exception.
    /// </summary>
    public string RunScriptsAndGetString(string command)
    {
      try
      {
        if (this.ieBrowser.Document != null)
        {
          var val = this.ieBrowser.Document.InvokeScript(command);
          if (val != null)
          {
            return val.ToString();
          }
        }
      }
      catch (Exception ex)
      {
        return string.Empty;
      }
      return string.Empty;
    }


    #endregion

    #region static helper methods and events

    /// <summary>
    /// Accepts a certificate only when no SSL policy error is reported; any chain or name-mismatch
    /// error rejects it.
    /// </summary>
    public static bool ValidateServerCertificate(
      object sender,
      X509Certificate certificate,
      System.Security.Cryptography.X509Certificates.X509Chain chain,
      System.Net.Security.SslPolicyErrors sslPolicyErrors)
    {
      return sslPolicyErrors == System.Net.Security.SslPolicyErrors.None;
    }

    #endregion
    /// <summary>
    /// Re-raises the browser's Navigated event unchanged, keeping the original sender and
    /// arguments.
    /// </summary>
    private void IEWebBrowser_Navigated(object sender, WebBrowserNavigatedEventArgs e)
    {
      Navigated?.Invoke(sender, e);
    }
  }
}
