// Stand-in for CefSharp.WinForms (ChromiumWebBrowser): loads pages over HTTP into a document of their elements, runs the page scripts the plug-in builds on it, asks its request handler for logins and raises the browser events on the UI thread; it renders nothing.
using System;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using System.Windows.Forms;
using HtmlDocumentStandIn;

namespace CefSharp
{
    public class LoadingStateChangedEventArgs : EventArgs
    {
        public LoadingStateChangedEventArgs(bool canGoBack, bool canGoForward, bool isLoading)
        {
            CanGoBack = canGoBack;
            CanGoForward = canGoForward;
            IsLoading = isLoading;
            CanReload = !isLoading;
        }

        public bool CanGoBack { get; }
        public bool CanGoForward { get; }
        public bool CanReload { get; }
        public bool IsLoading { get; }
    }

    public class TitleChangedEventArgs : EventArgs
    {
        public TitleChangedEventArgs(string title)
        {
            Title = title;
        }

        public string Title { get; }
    }

    public class AddressChangedEventArgs : EventArgs
    {
        public AddressChangedEventArgs(string address)
        {
            Address = address;
        }

        public string Address { get; }
    }

    public class ConsoleMessageEventArgs : EventArgs
    {
        public int Line { get; }
        public string Source { get; }
        public string Message { get; }
    }

    public class StatusMessageEventArgs : EventArgs
    {
    }

    public class JavascriptResponse
    {
        public bool Success { get; set; }
        public object Result { get; set; }
        public string Message { get; set; }
    }

    public interface IFrame
    {
        bool IsMain { get; }
        string Name { get; }
        IFrame Parent { get; }
        string Url { get; }
        void LoadUrl(string url);
        Task<JavascriptResponse> EvaluateScriptAsync(string script);
    }

    /// <summary>A page of the browser: the top page or the page of a frame.</summary>
    internal class PageFrame : IFrame
    {
        private readonly HtmlPage m_Page;

        public PageFrame(HtmlPage page)
        {
            m_Page = page;
        }

        public bool IsMain => m_Page.FrameElement == null;
        public string Name => IsMain ? string.Empty : m_Page.FrameElement.Name;
        public IFrame Parent => IsMain ? null : new PageFrame(m_Page.FrameElement.Page);
        public string Url => m_Page.Url.AbsoluteUri;

        public void LoadUrl(string url)
        {
            m_Page.Session.Navigate(url, m_Page.FrameElement);
        }

        public Task<JavascriptResponse> EvaluateScriptAsync(string script)
        {
            return Task.FromResult(PageScripts.Evaluate(m_Page, script));
        }
    }

    namespace WinForms
    {
        public class ChromiumWebBrowser : Control, IWebBrowser
        {
            private readonly BrowserSession m_Session;
            private string m_Address;
            private string m_Title;

            /// <summary>
            /// requestContext is ignored here, unlike CefSharp, where it selects the request
            /// context the browser uses.
            /// </summary>
            public ChromiumWebBrowser(string address, object requestContext = null)
            {
                // Certificate errors are settled only by the Cef settings and never reach the
                // request handler's OnCertificateError, as they would in CefSharp when errors are
                // not ignored.
                m_Session = new BrowserSession { AcceptCertificate = (uri, certificate) => Cef.IgnoresCertificateErrors, CredentialsRequested = AskRequestHandler };
                m_Session.LoadStarted += (sender, e) =>
                    LoadingStateChanged?.Invoke(this, new LoadingStateChangedEventArgs(CanGoBack, CanGoForward, true));
                m_Session.LoadFinished += Session_LoadFinished;
                m_Session.Post(() => IsBrowserInitializedChanged?.Invoke(this, EventArgs.Empty));
                m_Session.Navigate(address);
            }

            public event EventHandler IsBrowserInitializedChanged;
            public event EventHandler<LoadingStateChangedEventArgs> LoadingStateChanged;
            public event EventHandler<TitleChangedEventArgs> TitleChanged;
            public event EventHandler<AddressChangedEventArgs> AddressChanged;

            public IRequestHandler RequestHandler { get; set; }

            public bool CanGoBack => m_Session.CanGoBack;
            public bool CanGoForward => m_Session.CanGoForward;

            public void Back()
            {
                m_Session.GoBack();
            }

            public void Forward()
            {
                m_Session.GoForward();
            }

            public void Reload()
            {
                m_Session.Reload();
            }

            public IFrame GetMainFrame()
            {
                return new PageFrame(m_Session.Page);
            }

            /// <summary>The page that holds the focused element, following focused frames down.</summary>
            public IFrame GetFocusedFrame()
            {
                HtmlPage page = m_Session.Page;
                HtmlNode active = page.ActiveElement;
                while (active.IsFrame && active.ContentPage != null)
                {
                    page = active.ContentPage;
                    active = page.ActiveElement;
                }
                return new PageFrame(page);
            }

            /// <summary>
            /// Runs the script at once on the calling thread and returns an already finished task,
            /// whereas CefSharp sends the script to the render process and completes the task
            /// later.
            /// </summary>
            public Task<JavascriptResponse> EvaluateScriptAsync(string script)
            {
                return GetMainFrame().EvaluateScriptAsync(script);
            }

            public void ExecuteScriptAsync(string script)
            {
                GetMainFrame().EvaluateScriptAsync(script);
            }

            /// <summary>
            /// A server wants a login: the request handler gives it through the callback, as Chromium
            /// asks it; with no handler, or when the handler declines, the server's answer shows.
            /// </summary>
            private NetworkCredential AskRequestHandler(Uri uri, bool refusedBefore, string challenge)
            {
                if (RequestHandler == null || string.IsNullOrEmpty(challenge))
                    return null;
                string scheme = challenge.Trim().Split(' ')[0].ToLowerInvariant();
                string realm = Regex.Match(challenge, "realm=\"([^\"]*)\"", RegexOptions.IgnoreCase).Groups[1].Value;
                var callback = new AuthCallback();
                // The browser argument is always null and isProxy always false here. The callback
                // is read as soon as the handler returns, so a handler that returns true and calls
                // Continue later, which CefSharp allows, yields no credential.
                if (!RequestHandler.GetAuthCredentials(this, null, uri.GetLeftPart(UriPartial.Authority) + "/", false, uri.Host, uri.Port, realm, scheme, callback))
                    return null;
                return callback.Credential;
            }

            private class AuthCallback : IAuthCallback
            {
                public NetworkCredential Credential;

                public void Continue(string username, string password)
                {
                    Credential = new NetworkCredential(username, password);
                }
            }

            private void Session_LoadFinished(object sender, EventArgs e)
            {
                HtmlPage page = m_Session.Page;
                string address = page.Url.AbsoluteUri;
                if (address != m_Address)
                {
                    m_Address = address;
                    AddressChanged?.Invoke(this, new AddressChangedEventArgs(address));
                }
                string title = page.Title.Length > 0 ? page.Title : address;
                if (title != m_Title)
                {
                    m_Title = title;
                    TitleChanged?.Invoke(this, new TitleChangedEventArgs(title));
                }
                LoadingStateChanged?.Invoke(this, new LoadingStateChangedEventArgs(CanGoBack, CanGoForward, false));
            }
        }
    }
}
