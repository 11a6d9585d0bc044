// Stand-in for the CefSharp request-handler types: the interfaces, callbacks and enums the plug-in's request handlers are declared with; the browser asks its handler for credentials (GetAuthCredentials).
namespace CefSharp
{
    public interface IWebBrowser
    {
    }

    public interface IBrowser
    {
    }

    public interface IRequest
    {
    }

    public interface IResponse
    {
    }

    public interface ISslInfo
    {
    }

    public interface IResourceRequestHandler
    {
    }

    public interface ISelectClientCertificateCallback
    {
    }

    public interface IAuthCallback
    {
        void Continue(string username, string password);
    }

    public interface IRequestCallback
    {
        void Continue(bool allow);
    }

    public class Cookie
    {
    }

    public enum CefErrorCode
    {
    }

    public enum WindowOpenDisposition
    {
    }

    public enum CefTerminationStatus
    {
    }

    public interface IRequestHandler
    {
        bool OnBeforeBrowse(IWebBrowser browserControl, IBrowser browser, IFrame frame, IRequest request, bool isRedirect, bool test);
        bool OnOpenUrlFromTab(IWebBrowser browserControl, IBrowser browser, IFrame frame, string targetUrl, WindowOpenDisposition targetDisposition, bool userGesture);
        bool OnCertificateError(IWebBrowser browserControl, IBrowser browser, CefErrorCode errorCode, string requestUrl, ISslInfo sslInfo, IRequestCallback callback);
        void OnPluginCrashed(IWebBrowser browserControl, IBrowser browser, string pluginPath);
        void OnRenderProcessTerminated(IWebBrowser browserControl, IBrowser browser, CefTerminationStatus status);
        bool OnQuotaRequest(IWebBrowser browserControl, IBrowser browser, string originUrl, long newSize, IRequestCallback callback);
        void OnRenderViewReady(IWebBrowser browserControl, IBrowser browser);
        bool GetAuthCredentials(IWebBrowser chromiumWebBrowser, IBrowser browser, string originUrl, bool isProxy, string host, int port, string realm, string scheme, IAuthCallback callback);
    }

    namespace Handler
    {
        /// <summary>
        /// Unlike CefSharp's class of this name, this one does not implement IRequestHandler and
        /// declares only OnCertificateError. A subclass that should serve as a browser's
        /// RequestHandler must therefore name the interface itself.
        /// </summary>
        public class RequestHandler
        {
            protected virtual bool OnCertificateError(IWebBrowser chromiumWebBrowser, IBrowser browser, CefErrorCode errorCode, string requestUrl, ISslInfo sslInfo, IRequestCallback callback)
            {
                callback.Continue(false);
                return true;
            }
        }
    }
}
