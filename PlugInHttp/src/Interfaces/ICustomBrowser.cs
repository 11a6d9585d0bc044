using System;
using System.Collections.Generic;
using System.Windows.Forms;
using PlugInHttp.DataObjects;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Interfaces;

namespace PlugInHttp.Interfaces
{
    /// <summary>
    /// CustomBrowser interface
    /// </summary>
    public interface ICustomBrowser : ICustomBrowserExtension
    {
        /// <summary>
        /// Initialize the control
        /// </summary>
        /// <param name="parent">Parent Form</param>
        /// <param name="connParams">ConnParams</param>
        /// <param name="credParams">CredParams</param>
        /// <param name="httpConnProps">HttpConnProps</param>
        void Initialize(IWin32Window parent, ConnectionParameter connParams, CredentialsParameter credParams, HttpConnectionProperties httpConnProps);

        /// <summary>
        /// Navigate to a given url
        /// </summary>
        /// <param name="url">Url</param>
        void NavigateUrl(string url);

        /// <summary>
        /// Get the current url string
        /// </summary>
        /// <returns>Url</returns>
        string GetCurrentUrl();

        /// <summary>
        /// Tells whether we can go forward
        /// </summary>
        bool CanGoForward { get; }

        /// <summary>
        /// Go forward
        /// </summary>
        void GoForward();

        /// <summary>
        /// Tells whether we can go back
        /// </summary>
        bool CanGoBack { get; }

        /// <summary>
        /// Go back
        /// </summary>
        void GoBack();

        /// <summary>
        /// Returns the Browser control
        /// </summary>
        Control BrowserControl { get; }

        /// <summary>
        /// Returns all childs
        /// </summary>
        List<IConnectionDocument> SubWindows { get; }

        /// <summary>
        /// Handles auth
        /// </summary>
        /// <param name="username">username</param>
        /// <param name="password">password</param>
        void AuthenticateUsernamePwd(string username, string password);

        /// <summary>
        /// Gets raised when the Url has changed
        /// </summary>
        UrlChangedEventHandlerDelegate OnUrlChanged { get; set; }

        /// <summary>
        /// Gets raised when page is loaded
        /// </summary>
        ClientEventHandlerDelegate OnDisconnected { get; set; }

        /// <summary>
        /// Suppress javascript
        /// </summary>
        bool SupressJavaScriptMessages { get; set; }

        /// <summary>
        /// Gets current active element
        /// </summary>
        /// <returns>this</returns>
        HtmlRowData GetActiveElement();

        /// <summary>
        /// Looks for username &amp; pwd records
        /// </summary>
        /// <returns>List</returns>
        List<string> GetUsernamePwdFieldsFromDocument();

        /// <summary>
        /// Gets login button
        /// </summary>
        /// <returns>Button data</returns>
        string GetSubmitButtonFromDocument();

        /// <summary>
        /// Set the html element value
        /// </summary>
        /// <param name="id">this</param>
        /// <param name="val">this</param>
        void SetHtmlElementValue(string id, string val);
    }

    /// <summary>
    /// CustomBrowser helpers
    /// </summary>
    public interface ICustomBrowserExtension
    {
        /// <summary>
        /// Ignore certificate warning
        /// </summary>
        bool IgnoreCertificateWarning { get; set; }

        /// <summary>
        /// Gets raised when navigation is complete
        /// </summary>
        event EventHandler Navigated;

        /// <summary>
        /// Initialize the control
        /// </summary>
        /// <param name="parent">Parent Form</param>
        /// <param name="connectionURL">connectionURL</param>
        void Initialize(IWin32Window parent, string connectionURL);

        /// <summary>
        /// Execute javascript
        /// </summary>
        /// <param name="command">command</param>
        void RunScripts(string command);

        /// <summary>
        /// Execute javascript and get intger value back as result
        /// </summary>
        /// <param name="command">command</param>
        /// <returns>Script result</returns>
        int RunScriptsAndGetInteger(String command);

        /// <summary>
        /// Execute javascript and get string value back as result
        /// </summary>
        /// <param name="command">command</param>
        /// <returns>Script result</returns>
        string RunScriptsAndGetString(String command);
    }
}
