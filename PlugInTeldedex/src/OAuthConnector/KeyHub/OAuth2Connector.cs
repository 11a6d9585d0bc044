using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Http;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Json;
using System.Text;

namespace OAuthConnector.KeyHub
{
    /// <summary>
    /// OAuth2 authorization-code sign-in with a loopback redirect: a listener on AppCallbackUrl
    /// takes the code. The authorize request is sent first without a browser; a server that
    /// answers with the redirect (an already signed-in user) completes through the listener at
    /// once, any other answer opens the authorize page in the browser and waits for the redirect.
    /// The code is then exchanged for the access token.
    /// </summary>
    public class OAuth2Connector
    {
        public string ClientId { get; set; }
        public string ClientSecret { get; set; }
        public string AppCallbackUrl { get; set; }
        public string AuthorizationEndpoint { get; set; }
        public string TokenEndpoint { get; set; }
        public string AccessToken { get; private set; }
        /// <summary>How long to wait for the browser's redirect.</summary>
        public TimeSpan BrowserTimeout { get; set; } = TimeSpan.FromMinutes(3);

        /// <summary>False when no code came back (browser closed, time out); a refusal by the server throws with its answer.</summary>
        public bool Authenticate()
        {
            AccessToken = null;
            string code;
            using (HttpClient client = new HttpClient(new HttpClientHandler { AllowAutoRedirect = false }))
            using (HttpListener listener = new HttpListener())
            {
                listener.Prefixes.Add(AppCallbackUrl.TrimEnd('/') + "/");
                listener.Start();
                IAsyncResult callback = listener.BeginGetContext(null, null);

                HttpResponseMessage response = client.GetAsync(AuthorizationEndpoint).GetAwaiter().GetResult();
                Uri location = response.Headers.Location;
                System.Threading.Tasks.Task redirect = null;
                if (location != null && location.AbsoluteUri.StartsWith(AppCallbackUrl, StringComparison.OrdinalIgnoreCase))
                    redirect = client.GetAsync(location);
                else if (response.StatusCode == HttpStatusCode.OK)
                    Process.Start(AuthorizationEndpoint);
                else
                    throw new HttpRequestException(AuthorizationEndpoint + ": " + (int)response.StatusCode + " " + response.Content.ReadAsStringAsync().GetAwaiter().GetResult());

                if (!callback.AsyncWaitHandle.WaitOne(BrowserTimeout))
                    return false;
                HttpListenerContext context = listener.EndGetContext(callback);
                code = context.Request.QueryString["code"];
                byte[] page = Encoding.UTF8.GetBytes("<html><body>Signed in. You can close this window.</body></html>");
                context.Response.ContentType = "text/html";
                context.Response.OutputStream.Write(page, 0, page.Length);
                context.Response.Close();
                if (redirect != null)
                    redirect.Wait();
            }
            if (string.IsNullOrEmpty(code))
                return false;

            using (HttpClient client = new HttpClient())
            {
                FormUrlEncodedContent form = new FormUrlEncodedContent(new Dictionary<string, string>
                {
                    { "grant_type", "authorization_code" },
                    { "code", code },
                    { "client_id", ClientId },
                    { "client_secret", ClientSecret },
                    { "redirect_uri", AppCallbackUrl }
                });
                HttpResponseMessage response = client.PostAsync(TokenEndpoint, form).GetAwaiter().GetResult();
                string body = response.Content.ReadAsStringAsync().GetAwaiter().GetResult();
                if (!response.IsSuccessStatusCode)
                    throw new HttpRequestException(TokenEndpoint + ": " + (int)response.StatusCode + " " + body);
                using (MemoryStream stream = new MemoryStream(Encoding.UTF8.GetBytes(body)))
                    AccessToken = ((TokenResponse)new DataContractJsonSerializer(typeof(TokenResponse)).ReadObject(stream)).AccessToken;
            }
            return !string.IsNullOrEmpty(AccessToken);
        }

        [DataContract]
        private class TokenResponse
        {
            [DataMember(Name = "access_token")] public string AccessToken { get; set; }
        }
    }
}
