/*
 * Wraps a single HttpClient for one server: each manager hands a request object to Send, which
 * serializes it with ToJson, sends it to a path under the "/api/" base address and returns the
 * body text for the manager to parse with FromJson. SessionId is state shared by every manager
 * built on the same connection. AuthenticationManager sets it after a successful login and clears
 * it after logout, and Send attaches it as a header whenever it is not null. Error status codes
 * surface as an HttpRequestException built from the server's Message text and the numeric status.
 */
using System;
using System.IO;
using System.Net.Http;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Json;
using System.Text;
using System.Threading.Tasks;

namespace PsrApi.Internals
{
    /// <summary>
    /// HTTP+JSON link to the server, shared by the managers of one PsrApi; it carries the session
    /// id from login to logout.
    /// </summary>
    internal class PsrConnection
    {
        internal const string SessionHeader = "X-Psr-Session";

        private readonly HttpClient client;

        internal string SessionId;

        /// <param name="host">"host", "host:port" or an http URL.</param>
        internal PsrConnection(string host)
        {
            string address = host.Contains("://") ? host : "http://" + host;
            client = new HttpClient { BaseAddress = new Uri(address.TrimEnd('/') + "/api/") };
        }

        /// <summary>
        /// Sends the request and returns the answer's JSON; an error answer throws with the
        /// server's message.
        /// </summary>
        internal async Task<string> Send(HttpMethod method, string path, object body)
        {
            HttpRequestMessage request = new HttpRequestMessage(method, path);
            if (body != null)
            {
                request.Content = new StringContent(ToJson(body), Encoding.UTF8, "application/json");
            }
            // Requests sent before Login, including the login request itself, go out without the
            // header.
            if (SessionId != null)
            {
                request.Headers.Add(SessionHeader, SessionId);
            }
            using (HttpResponseMessage response = await client.SendAsync(request).ConfigureAwait(false))
            {
                string json = await response.Content.ReadAsStringAsync().ConfigureAwait(false);
                if (!response.IsSuccessStatusCode)
                {
                    // An empty error body falls back to the reason phrase. Otherwise the body is
                    // read as a JSON object with a Text member, so {"Text":"Denied"} with status
                    // 403 gives "Denied (403)". A body that is not valid JSON makes FromJson throw
                    // a serialization error instead.
                    string message = json.Length > 0 ? FromJson<Message>(json).Text : response.ReasonPhrase;
                    throw new HttpRequestException(string.Format("{0} ({1})", message, (int)response.StatusCode));
                }
                return json;
            }
        }

        internal static string ToJson(object value)
        {
            using (MemoryStream stream = new MemoryStream())
            {
                // Uses the runtime type rather than object, so the serializer sees the actual data
                // contract. The value must not be null, and Send ensures this by skipping a null
                // body.
                new DataContractJsonSerializer(value.GetType()).WriteObject(stream, value);
                return Encoding.UTF8.GetString(stream.ToArray());
            }
        }

        internal static T FromJson<T>(string json)
        {
            using (MemoryStream stream = new MemoryStream(Encoding.UTF8.GetBytes(json)))
            {
                return (T)new DataContractJsonSerializer(typeof(T)).ReadObject(stream);
            }
        }
    }

    [DataContract]
    internal class Message
    {
        [DataMember]
        public string Text { get; set; }
    }
}
