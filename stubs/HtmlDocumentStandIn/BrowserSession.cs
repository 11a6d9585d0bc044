// Shared part of the plain browser stand-ins (stubs/CefSharp, stubs/GeckoFx): loads pages over HTTP (cookies, redirects, basic authentication, form posts, frames), keeps the history and reports loads on the UI thread.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Security;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Threading;
using System.Threading.Tasks;

namespace HtmlDocumentStandIn
{
    public class CertificateErrorEventArgs : EventArgs
    {
        public CertificateErrorEventArgs(Uri uri, X509Certificate2 certificate, string message)
        {
            Uri = uri;
            Certificate = certificate;
            Message = message;
        }

        public Uri Uri { get; }
        public X509Certificate2 Certificate { get; }
        public string Message { get; }
        /// <summary>Set when the handler took care of the error (for example by loading the page again).</summary>
        public bool Handled { get; set; }
    }

    public class BrowserSession
    {
        /// <summary>
        /// Frames load only to this depth. The top page is read at 0 and its frames at 1, so in
        /// three levels of nested frames, the frames of the third-level page get an empty
        /// about:blank page. Frames with no src or a javascript: src get the same empty page. A
        /// frame navigated on its own starts at 1. A browser would load or run all of these.
        /// </summary>
        private const int MaxFrameDepth = 3;

        private class Request
        {
            public Uri Url;
            public string Method = "GET";
            public byte[] Body;
        }

        private class Entry
        {
            public Request Request;
            public HtmlPage Page;
        }

        private readonly SynchronizationContext m_Ui;
        private readonly CookieContainer m_Cookies = new CookieContainer();
        private readonly Dictionary<string, NetworkCredential> m_AuthCache = new Dictionary<string, NetworkCredential>();
        private readonly List<Entry> m_History = new List<Entry>();
        private int m_Index = -1;
        private int m_LoadId;

        /// <summary>Create it on the UI thread: the load events are raised on the thread that created it.</summary>
        public BrowserSession()
        {
            m_Ui = SynchronizationContext.Current;
            Page = new HtmlPage(new Uri("about:blank"), this);
        }

        /// <summary>The current top page.</summary>
        public HtmlPage Page { get; private set; }
        public bool IsLoading { get; private set; }
        public bool CanGoBack => m_Index > 0;
        public bool CanGoForward => m_Index >= 0 && m_Index < m_History.Count - 1;

        /// <summary>
        /// Asked when a server wants a login (HTTP 401): the address, whether the credentials
        /// given before were refused and the server's challenge (WWW-Authenticate). Null gives up
        /// and shows the server's answer.
        /// </summary>
        public Func<Uri, bool, string, NetworkCredential> CredentialsRequested { get; set; }

        /// <summary>Asked when a server certificate does not validate; true accepts it.</summary>
        public Func<Uri, X509Certificate2, bool> AcceptCertificate { get; set; }

        public event EventHandler LoadStarted;
        public event EventHandler LoadFinished;
        public event EventHandler<CertificateErrorEventArgs> CertificateError;

        /// <summary>Runs the action on the UI thread, after what is already queued there.</summary>
        public void Post(Action action)
        {
            if (m_Ui != null)
                m_Ui.Post(_ => action(), null);
            else
                action();
        }

        /// <summary>Loads the address into the top page, or into the given frame.</summary>
        public void Navigate(string address, HtmlNode frame = null)
        {
            Start(new Request { Url = ToUri(address) }, frame, frame == null);
        }

        public void Reload()
        {
            // Sends the current entry's request again as it was, including a POST body, without
            // asking, where a browser asks before resending a form.
            if (m_Index >= 0)
                Start(m_History[m_Index].Request, null, false);
        }

        public void GoBack()
        {
            if (CanGoBack)
                ShowEntry(m_Index - 1);
        }

        public void GoForward()
        {
            if (CanGoForward)
                ShowEntry(m_Index + 1);
        }

        /// <summary>Sends the form with its fields by its method to its action, as the given button does.</summary>
        public void Submit(HtmlNode form, HtmlNode submitter)
        {
            HtmlPage page = form.Page;
            string method = (form.GetAttribute("method") ?? "get").Trim().ToLowerInvariant();
            string action = form.GetAttribute("action");
            Uri target = string.IsNullOrWhiteSpace(action) ? page.Url : new Uri(page.Url, action.Trim());
            string data = string.Join("&", FormData(form, submitter).Select(p => WebUtility.UrlEncode(p.Key) + "=" + WebUtility.UrlEncode(p.Value)));

            var request = new Request();
            if (method == "post")
            {
                request.Url = target;
                request.Method = "POST";
                // The body is always URL-encoded UTF-8. The form's enctype and accept-charset are
                // not read, so a multipart/form-data form is not sent as a browser would send it.
                request.Body = Encoding.UTF8.GetBytes(data);
            }
            else
            {
                request.Url = new UriBuilder(target) { Query = data, Fragment = string.Empty }.Uri;
            }
            Start(request, page.FrameElement, page.FrameElement == null);
        }

        private static List<KeyValuePair<string, string>> FormData(HtmlNode form, HtmlNode submitter)
        {
            var data = new List<KeyValuePair<string, string>>();
            foreach (HtmlNode field in form.Page.All.Where(n => n.Form == form && n.Name.Length > 0 && !n.HasAttribute("disabled")))
            {
                string type = field.Type;
                switch (field.TagName)
                {
                    case "INPUT":
                        // An image button adds name.x and name.y as 0 and 0, where a browser sends
                        // the click position within the image. File inputs are left out below,
                        // where a browser sends the file name in a URL-encoded form.
                        if (type == "image")
                        {
                            if (field == submitter)
                            {
                                data.Add(new KeyValuePair<string, string>(field.Name + ".x", "0"));
                                data.Add(new KeyValuePair<string, string>(field.Name + ".y", "0"));
                            }
                        }
                        else if (type == "submit" || type == "button" || type == "reset")
                        {
                            if (field == submitter)
                                data.Add(new KeyValuePair<string, string>(field.Name, field.Value));
                        }
                        else if ((type == "checkbox" || type == "radio") && !field.Checked)
                        {
                        }
                        else if (type != "file")
                            data.Add(new KeyValuePair<string, string>(field.Name, field.Value));
                        break;
                    case "BUTTON":
                        if (field == submitter)
                            data.Add(new KeyValuePair<string, string>(field.Name, field.Value));
                        break;
                    case "SELECT":
                        foreach (HtmlNode option in field.Descendants().Where(o => o.TagName == "OPTION" && o.Checked).DefaultIfEmpty(field.SelectedOption()).Where(o => o != null))
                            data.Add(new KeyValuePair<string, string>(field.Name, option.Value));
                        break;
                    case "TEXTAREA":
                        data.Add(new KeyValuePair<string, string>(field.Name, field.Value));
                        break;
                }
            }
            return data;
        }

        private static Uri ToUri(string address)
        {
            address = (address ?? string.Empty).Trim();
            if (address.Length == 0)
                return new Uri("about:blank");
            if (Uri.TryCreate(address, UriKind.Absolute, out Uri uri)
                && (uri.Scheme == Uri.UriSchemeHttp || uri.Scheme == Uri.UriSchemeHttps || uri.Scheme == Uri.UriSchemeFile || uri.Scheme == "about"))
                return uri;
            return new Uri("http://" + address);
        }

        private void ShowEntry(int index)
        {
            int id = ++m_LoadId;
            Post(() =>
            {
                if (id != m_LoadId)
                    return;
                m_Index = index;
                Page = m_History[index].Page;
                LoadStarted?.Invoke(this, EventArgs.Empty);
                LoadFinished?.Invoke(this, EventArgs.Empty);
            });
        }

        private void Start(Request request, HtmlNode frame, bool newEntry)
        {
            int id = ++m_LoadId;
            IsLoading = true;
            Post(() =>
            {
                if (id == m_LoadId)
                    LoadStarted?.Invoke(this, EventArgs.Empty);
            });

            Action load = () =>
            {
                X509Certificate2 badCertificate = null;
                HtmlPage page = Load(request, frame == null ? 0 : 1, ref badCertificate);
                Post(() => Finish(id, request, page, frame, newEntry, badCertificate));
            };
            if (m_Ui != null)
                Task.Run(load);
            else
                load();
        }

        private void Finish(int id, Request request, HtmlPage page, HtmlNode frame, bool newEntry, X509Certificate2 badCertificate)
        {
            if (id != m_LoadId)
                return;
            if (badCertificate != null)
            {
                var args = new CertificateErrorEventArgs(request.Url, badCertificate,
                    "The certificate of " + request.Url.Host + " is not trusted (certificate error).");
                CertificateError?.Invoke(this, args);
                if (args.Handled || id != m_LoadId)
                    return;
                page = ErrorPage(request.Url, args.Message);
            }
            IsLoading = false;

            // A load into a frame replaces only that frame's page and adds no history entry,
            // unlike a browser, whose Back also undoes frame navigations.
            if (frame != null)
            {
                frame.ContentPage = page;
                page.FrameElement = frame;
            }
            else if (newEntry)
            {
                m_History.RemoveRange(m_Index + 1, m_History.Count - m_Index - 1);
                m_History.Add(new Entry { Request = request, Page = page });
                m_Index = m_History.Count - 1;
                Page = page;
            }
            else
            {
                m_History[m_Index].Page = page;
                Page = page;
            }
            LoadFinished?.Invoke(this, EventArgs.Empty);
        }

        private HtmlPage ErrorPage(Uri url, string message)
        {
            var page = new HtmlPage(url, this) { Title = message };
            HtmlScanner.Parse("<html><body></body></html>", page);
            return page;
        }

        /// <summary>Runs off the UI thread: fetches the page and the pages of its frames.</summary>
        private HtmlPage Load(Request request, int depth, ref X509Certificate2 badCertificate)
        {
            if (request.Url.Scheme == "about")
                return ErrorPage(request.Url, string.Empty);

            NetworkCredential credential;
            lock (m_AuthCache)
                m_AuthCache.TryGetValue(request.Url.GetLeftPart(UriPartial.Authority), out credential);

            for (int attempt = 0; ; attempt++)
            {
                X509Certificate2 refused = null;
                WebResponse response;
                try
                {
                    WebRequest web = WebRequest.Create(request.Url);
                    if (web is HttpWebRequest http)
                    {
                        http.CookieContainer = m_Cookies;
                        http.AllowAutoRedirect = true;
                        http.UserAgent = "Mozilla/5.0 (compatible; browser stand-in)";
                        http.Accept = "text/html,*/*";
                        http.ServerCertificateValidationCallback = (sender, certificate, chain, errors) =>
                        {
                            if (errors == SslPolicyErrors.None)
                                return true;
                            var cert = new X509Certificate2(certificate);
                            if (AcceptCertificate != null && AcceptCertificate(request.Url, cert))
                                return true;
                            refused = cert;
                            return false;
                        };
                        if (credential != null)
                        {
                            http.Credentials = credential;
                            http.PreAuthenticate = true;
                        }
                    }
                    web.Method = request.Method;
                    if (request.Body != null)
                    {
                        web.ContentType = "application/x-www-form-urlencoded";
                        web.ContentLength = request.Body.Length;
                        using (Stream stream = web.GetRequestStream())
                            stream.Write(request.Body, 0, request.Body.Length);
                    }
                    response = web.GetResponse();
                }
                catch (WebException ex) when (ex.Response != null)
                {
                    response = ex.Response;
                }
                catch (Exception ex)
                {
                    if (refused != null)
                    {
                        badCertificate = refused;
                        return null;
                    }
                    return ErrorPage(request.Url, ex.Message);
                }

                using (response)
                {
                    // At most three logins are asked per load. On the fourth 401, after the third
                    // login is refused, the server's answer is read as the page, where a browser
                    // keeps asking until the user cancels.
                    if (response is HttpWebResponse httpResponse && httpResponse.StatusCode == HttpStatusCode.Unauthorized
                        && CredentialsRequested != null && attempt < 3)
                    {
                        bool refusedBefore = credential != null;
                        string challenge = httpResponse.Headers["WWW-Authenticate"];
                        NetworkCredential asked = null;
                        if (m_Ui != null)
                            m_Ui.Send(_ => asked = CredentialsRequested(request.Url, refusedBefore, challenge), null);
                        else
                            asked = CredentialsRequested(request.Url, refusedBefore, challenge);
                        if (asked != null)
                        {
                            credential = asked;
                            continue;
                        }
                    }
                    else if (credential != null)
                    {
                        lock (m_AuthCache)
                            m_AuthCache[request.Url.GetLeftPart(UriPartial.Authority)] = credential;
                    }
                    return Read(response, depth);
                }
            }
        }

        private HtmlPage Read(WebResponse response, int depth)
        {
            var page = new HtmlPage(response.ResponseUri, this);
            byte[] bytes;
            using (Stream stream = response.GetResponseStream())
            using (var buffer = new MemoryStream())
            {
                stream.CopyTo(buffer);
                bytes = buffer.ToArray();
            }
            string contentType = response.ContentType ?? string.Empty;
            // A response whose content type neither starts with text/ nor mentions html or xml
            // gives an empty page, where a browser would display or download it. A response with
            // no content type is parsed as HTML.
            if (contentType.Length > 0 && !contentType.StartsWith("text/", StringComparison.OrdinalIgnoreCase)
                && contentType.IndexOf("html", StringComparison.OrdinalIgnoreCase) < 0 && contentType.IndexOf("xml", StringComparison.OrdinalIgnoreCase) < 0)
                return page;

            Encoding encoding = Encoding.UTF8;
            // Only the charset of the Content-Type header is used, with UTF-8 when it is absent or
            // unknown. A <meta charset> in the page does not change the decoding, as it would in a
            // browser.
            int charset = contentType.IndexOf("charset=", StringComparison.OrdinalIgnoreCase);
            if (charset >= 0)
            {
                try
                {
                    encoding = Encoding.GetEncoding(contentType.Substring(charset + 8).Split(';')[0].Trim().Trim('"'));
                }
                catch (ArgumentException)
                {
                }
            }
            HtmlScanner.Parse(encoding.GetString(bytes), page);

            foreach (HtmlNode frame in page.Frames)
            {
                string src = frame.GetAttribute("src");
                HtmlPage content = null;
                if (!string.IsNullOrWhiteSpace(src) && depth < MaxFrameDepth && Uri.TryCreate(page.Url, src.Trim(), out Uri frameUrl)
                    && frameUrl.Scheme != "javascript")
                {
                    X509Certificate2 ignored = null;
                    content = Load(new Request { Url = frameUrl }, depth + 1, ref ignored);
                }
                frame.ContentPage = content ?? ErrorPage(new Uri("about:blank"), string.Empty);
                frame.ContentPage.FrameElement = frame;
            }
            return page;
        }
    }
}
