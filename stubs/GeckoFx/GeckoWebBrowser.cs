// Stand-in for GeckoFx's GeckoWebBrowser (Gecko, Gecko.Events): loads pages over HTTP into a document of their elements, asks the prompt service for logins and raises the browser events on the UI thread; it renders nothing.
using System;
using System.ComponentModel;
using System.Net;
using System.Security.Cryptography.X509Certificates;
using System.Windows.Forms;
using Gecko.Events;
using HtmlDocumentStandIn;

namespace Gecko.Events
{
    public class GeckoDocumentCompletedEventArgs : EventArgs
    {
        public GeckoDocumentCompletedEventArgs(Uri uri)
        {
            Uri = uri;
        }

        public Uri Uri { get; }
    }

    public class GeckoNavigatedEventArgs : EventArgs
    {
        public GeckoNavigatedEventArgs(Uri uri)
        {
            Uri = uri;
        }

        public Uri Uri { get; }
    }

    public class GeckoCreateWindowEventArgs : CancelEventArgs
    {
        public GeckoWebBrowser WebBrowser { get; set; }
    }

    public class GeckoNSSErrorEventArgs : EventArgs
    {
        public GeckoNSSErrorEventArgs(Uri uri, X509Certificate2 certificate, string message)
        {
            Uri = uri;
            Certificate = certificate;
            Message = message;
        }

        public Uri Uri { get; }
        public X509Certificate2 Certificate { get; }
        public string Message { get; }
        public bool Handled { get; set; }
    }
}

namespace Gecko
{
    public class GeckoWebBrowser : Control
    {
        private readonly BrowserSession m_Session;

        public GeckoWebBrowser()
        {
            m_Session = new BrowserSession
            {
                CredentialsRequested = AskPromptService,
                AcceptCertificate = CertOverrideService.GetService().HasOverride
            };
            m_Session.LoadFinished += Session_LoadFinished;
            m_Session.CertificateError += Session_CertificateError;
        }

        /// <summary>
        /// WindowClosed and CreateWindow are declared but never raised in this stub, unlike
        /// GeckoFx, which raises them when a page closes its window or asks for a new one.
        /// </summary>
        public event EventHandler WindowClosed;
        public event EventHandler<GeckoDocumentCompletedEventArgs> DocumentCompleted;
        public event EventHandler<GeckoCreateWindowEventArgs> CreateWindow;
        public event EventHandler<GeckoNSSErrorEventArgs> NSSError;
        public event EventHandler<GeckoNavigatedEventArgs> Navigated;

        /// <summary>
        /// Only stored: it turns on no HTTP observing here, unlike GeckoFx.
        /// </summary>
        public bool UseHttpActivityObserver { get; set; }

        public Uri Url => m_Session.Page.Url;
        public bool CanGoBack => m_Session.CanGoBack;
        public bool CanGoForward => m_Session.CanGoForward;
        public GeckoDocument Document => new GeckoDocument(m_Session.Page);
        public GeckoWindow Window => new GeckoWindow(m_Session.Page);

        public void Navigate(string url)
        {
            m_Session.Navigate(url);
        }

        public void GoBack()
        {
            m_Session.GoBack();
        }

        public void GoForward()
        {
            m_Session.GoForward();
        }

        public void Reload()
        {
            m_Session.Reload();
        }

        private void Session_LoadFinished(object sender, EventArgs e)
        {
            Uri uri = m_Session.Page.Url;
            // Navigated and DocumentCompleted fire back to back, only after the page and the pages
            // of its frames are all read, unlike GeckoFx, which raises Navigated as soon as the
            // new address is committed.
            Navigated?.Invoke(this, new GeckoNavigatedEventArgs(uri));
            DocumentCompleted?.Invoke(this, new GeckoDocumentCompletedEventArgs(uri));
        }

        private void Session_CertificateError(object sender, CertificateErrorEventArgs e)
        {
            var args = new GeckoNSSErrorEventArgs(e.Uri, e.Certificate, e.Message);
            NSSError?.Invoke(this, args);
            e.Handled = args.Handled;
        }

        /// <summary>A server wants a login: the prompt service fills it in, as a Gecko channel would ask it.</summary>
        private static NetworkCredential AskPromptService(Uri uri, bool refusedBefore, string challenge)
        {
            if (!(PromptFactory.PromptServiceCreator?.Invoke() is nsIAuthPrompt2 prompt))
                return null;
            var info = new AuthInformation(AuthInformation.AuthHost | (refusedBefore ? AuthInformation.PreviousFailed : 0));
            if (!prompt.PromptAuth(new RequestChannel(uri), 0, info))
                return null;
            return new NetworkCredential(info.Username, info.Password);
        }
    }
}
