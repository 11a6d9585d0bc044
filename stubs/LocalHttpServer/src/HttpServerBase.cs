// Shared plumbing of the local stand-in servers in stubs/: an HttpListener on 127.0.0.1 that answers one request at a time with the reply the server builds, and the JSON and form helpers they use.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Json;
using System.Text;
using System.Threading;

namespace LocalHttpServer
{
    public abstract class HttpServerBase : IDisposable
    {
        /// <summary>What is written back for a request.</summary>
        protected class Reply
        {
            public HttpStatusCode Status = HttpStatusCode.OK;
            public string ContentType = "text/plain";
            public string Body = string.Empty;
            public string Location;
            public readonly NameValueCollection Headers = new NameValueCollection();
        }

        /// <summary>Thrown while answering: the reply gets this status, and the code where the server's error body has one.</summary>
        protected class HttpError : Exception
        {
            public readonly HttpStatusCode Status;
            public readonly string Code;

            public HttpError(HttpStatusCode status, string message) : this(status, null, message)
            {
            }

            public HttpError(HttpStatusCode status, string code, string message) : base(message)
            {
                Status = status;
                Code = code;
            }
        }

        /// <summary>The token answer of an OAuth2 token endpoint.</summary>
        [DataContract]
        protected class OAuthToken
        {
            [DataMember(Name = "access_token", Order = 1)]
            public string AccessToken { get; set; }

            [DataMember(Name = "token_type", Order = 2)]
            public string TokenType { get; set; }

            [DataMember(Name = "expires_in", Order = 3)]
            public int ExpiresIn { get; set; }
        }

        /// <summary>The error body of an OAuth2 server.</summary>
        [DataContract]
        protected class OAuthError
        {
            [DataMember(Name = "error", Order = 1)]
            public string Error { get; set; }

            [DataMember(Name = "error_description", Order = 2)]
            public string Description { get; set; }
        }

        /// <summary>Held while a request is answered; the servers' own methods take it too.</summary>
        protected readonly object Sync = new object();
        private readonly HttpListener listener = new HttpListener();

        /// <param name="port">Port on 127.0.0.1; 0 takes a free one.</param>
        protected HttpServerBase(int port)
        {
            if (port == 0)
            {
                TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
                probe.Start();
                port = ((IPEndPoint)probe.LocalEndpoint).Port;
                probe.Stop();
            }
            Port = port;
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            new Thread(Listen) { IsBackground = true }.Start();
        }

        public int Port { get; }

        /// <summary>Content type of the JSON replies.</summary>
        protected virtual string JsonType => "application/json; charset=utf-8";

        public void Dispose()
        {
            listener.Close();
        }

        /// <summary>Answers a request; called under Sync. An exception becomes the reply of Error.</summary>
        protected abstract Reply Answer(HttpListenerRequest request);

        /// <summary>The JSON body of a failed request; code is the HttpError's code, or "server_error".</summary>
        protected abstract object ErrorBody(string code, string message);

        /// <summary>The reply to a failed request: the HttpError's status (else 500) with the server's error body.</summary>
        protected virtual Reply Error(Exception ex)
        {
            HttpError error = ex as HttpError;
            Reply reply = Json(ErrorBody(error?.Code ?? "server_error", ex.Message));
            reply.Status = error != null ? error.Status : HttpStatusCode.InternalServerError;
            return reply;
        }

        protected Reply Json(object value)
        {
            return new Reply { ContentType = JsonType, Body = ToJson(value) };
        }

        protected static string ToJson(object value)
        {
            using (MemoryStream stream = new MemoryStream())
            {
                new DataContractJsonSerializer(value.GetType()).WriteObject(stream, value);
                return Encoding.UTF8.GetString(stream.ToArray());
            }
        }

        protected static T FromJson<T>(HttpListenerRequest request)
        {
            return (T)new DataContractJsonSerializer(typeof(T)).ReadObject(request.InputStream);
        }

        /// <summary>The fields of a form-urlencoded body; the first of a repeated name counts.</summary>
        protected static Dictionary<string, string> ReadForm(HttpListenerRequest request)
        {
            string body;
            using (StreamReader reader = new StreamReader(request.InputStream, Encoding.UTF8))
            {
                body = reader.ReadToEnd();
            }
            return body.Split(new[] { '&' }, StringSplitOptions.RemoveEmptyEntries)
                .Select(pair => pair.Split(new[] { '=' }, 2))
                .GroupBy(pair => WebUtility.UrlDecode(pair[0]))
                .ToDictionary(g => g.Key, g => WebUtility.UrlDecode(g.First().Length > 1 ? g.First()[1] : string.Empty));
        }

        private void Listen()
        {
            while (true)
            {
                HttpListenerContext context;
                try
                {
                    context = listener.GetContext();
                }
                catch (Exception)
                {
                    return; // closed
                }
                Handle(context);
            }
        }

        private void Handle(HttpListenerContext context)
        {
            Reply reply;
            try
            {
                lock (Sync)
                {
                    reply = Answer(context.Request);
                }
            }
            catch (Exception ex)
            {
                reply = Error(ex);
            }
            if (reply.Location != null)
            {
                context.Response.RedirectLocation = reply.Location;
            }
            foreach (string name in reply.Headers)
            {
                context.Response.AddHeader(name, reply.Headers[name]);
            }
            byte[] bytes = Encoding.UTF8.GetBytes(reply.Body);
            context.Response.StatusCode = (int)reply.Status;
            context.Response.ContentType = reply.ContentType;
            context.Response.ContentLength64 = bytes.Length;
            context.Response.OutputStream.Write(bytes, 0, bytes.Length);
            context.Response.Close();
        }
    }
}
