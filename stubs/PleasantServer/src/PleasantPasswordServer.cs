// Stands in for the Pleasant password server: OAuth2 password-grant tokens and bearer-authenticated JSON REST over the users, folders and credentials a test puts in, on 127.0.0.1.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Json;
using System.Text;
using System.Threading;

namespace PleasantServer
{
    public class PleasantPasswordServer : IDisposable
    {
        [DataContract]
        private class Folder
        {
            [DataMember(Order = 1)]
            public Guid Id { get; set; }

            [DataMember(Order = 2)]
            public string Name { get; set; }

            [DataMember(Order = 3)]
            public Guid? ParentId { get; set; }

            [DataMember(Order = 4)]
            public List<Folder> Children { get; set; } = new List<Folder>();

            [DataMember(Order = 5)]
            public List<Credential> Credentials { get; set; } = new List<Credential>();
        }

        /// <summary>The password is not sent with the entry; it is fetched per entry.</summary>
        [DataContract]
        private class Credential
        {
            [DataMember(Order = 1)]
            public Guid Id { get; set; }

            [DataMember(Order = 2)]
            public Guid GroupId { get; set; }

            [DataMember(Order = 3)]
            public string Name { get; set; }

            [DataMember(Order = 4)]
            public string Username { get; set; }

            [DataMember(Order = 5)]
            public string Url { get; set; }

            [DataMember(Order = 6)]
            public string Notes { get; set; }

            public string Password { get; set; }
        }

        [DataContract]
        private class TokenResponse
        {
            [DataMember(Name = "access_token", Order = 1)]
            public string AccessToken { get; set; }

            [DataMember(Name = "token_type", Order = 2)]
            public string TokenType { get; set; }

            [DataMember(Name = "expires_in", Order = 3)]
            public int ExpiresIn { get; set; }
        }

        [DataContract]
        private class ErrorResponse
        {
            [DataMember(Name = "error", Order = 1)]
            public string Error { get; set; }

            [DataMember(Name = "error_description", Order = 2)]
            public string Description { get; set; }
        }

        private class HttpError : Exception
        {
            public readonly HttpStatusCode Status;
            public readonly string Code;

            public HttpError(HttpStatusCode status, string code, string message) : base(message)
            {
                Status = status;
                Code = code;
            }
        }

        private const string RestPath = "/api/v5/rest/";

        private readonly object sync = new object();
        private readonly Dictionary<string, string> users = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        private readonly HashSet<string> tokens = new HashSet<string>();
        private readonly Dictionary<Guid, Folder> folders = new Dictionary<Guid, Folder>();
        private readonly Dictionary<Guid, Credential> credentials = new Dictionary<Guid, Credential>();
        private readonly HttpListener listener = new HttpListener();

        /// <param name="port">Port on 127.0.0.1; 0 takes a free one.</param>
        public PleasantPasswordServer(int port = 0)
        {
            if (port == 0)
            {
                TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
                probe.Start();
                port = ((IPEndPoint)probe.LocalEndpoint).Port;
                probe.Stop();
            }
            Port = port;
            RootFolderId = Guid.NewGuid();
            folders[RootFolderId] = new Folder { Id = RootFolderId, Name = "Root" };
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            new Thread(Listen) { IsBackground = true }.Start();
        }

        public int Port { get; }

        /// <summary>The server URL the client is given, with a trailing slash.</summary>
        public string BaseUrl => "http://127.0.0.1:" + Port + "/";

        /// <summary>The root folder that every tree starts from.</summary>
        public Guid RootFolderId { get; }

        /// <summary>Adds a user, or sets the password of an existing one.</summary>
        public void AddUser(string username, string password)
        {
            lock (sync)
            {
                users[username] = password;
            }
        }

        /// <summary>Adds a folder under the given folder (Guid.Empty: the root) and returns its id.</summary>
        public Guid AddFolder(Guid parentId, string name)
        {
            lock (sync)
            {
                Folder parent = folders[parentId == Guid.Empty ? RootFolderId : parentId];
                Folder folder = new Folder { Id = Guid.NewGuid(), Name = name, ParentId = parent.Id };
                parent.Children.Add(folder);
                folders[folder.Id] = folder;
                return folder.Id;
            }
        }

        /// <summary>Adds a credential to the given folder (Guid.Empty: the root) and returns its id.</summary>
        public Guid AddCredential(Guid folderId, string name, string username, string password, string url = null, string notes = null)
        {
            lock (sync)
            {
                Folder folder = folders[folderId == Guid.Empty ? RootFolderId : folderId];
                Credential credential = new Credential
                {
                    Id = Guid.NewGuid(),
                    GroupId = folder.Id,
                    Name = name,
                    Username = username,
                    Password = password,
                    Url = url,
                    Notes = notes
                };
                folder.Credentials.Add(credential);
                credentials[credential.Id] = credential;
                return credential.Id;
            }
        }

        public void Dispose()
        {
            listener.Close();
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
            HttpStatusCode status = HttpStatusCode.OK;
            string json;
            try
            {
                lock (sync)
                {
                    json = Answer(context.Request);
                }
            }
            catch (Exception ex)
            {
                HttpError error = ex as HttpError;
                status = error != null ? error.Status : HttpStatusCode.InternalServerError;
                json = ToJson(new ErrorResponse { Error = error != null ? error.Code : "server_error", Description = ex.Message });
            }
            byte[] bytes = Encoding.UTF8.GetBytes(json);
            context.Response.StatusCode = (int)status;
            context.Response.ContentType = "application/json; charset=utf-8";
            context.Response.ContentLength64 = bytes.Length;
            context.Response.OutputStream.Write(bytes, 0, bytes.Length);
            context.Response.Close();
        }

        private string Answer(HttpListenerRequest request)
        {
            string path = request.Url.AbsolutePath.TrimEnd('/');
            if (path.Equals("/OAuth2/Token", StringComparison.OrdinalIgnoreCase) && request.HttpMethod == "POST")
            {
                return ToJson(Token(ReadForm(request)));
            }

            // "Bearer <token>"; the bare token is taken as well.
            string token = (request.Headers["Authorization"] ?? string.Empty).Trim();
            if (token.StartsWith("Bearer ", StringComparison.OrdinalIgnoreCase))
            {
                token = token.Substring("Bearer ".Length).Trim();
            }
            if (!tokens.Contains(token))
            {
                throw new HttpError(HttpStatusCode.Unauthorized, "invalid_token", "Missing or unknown access token");
            }
            if (request.HttpMethod != "GET" || !path.StartsWith(RestPath, StringComparison.OrdinalIgnoreCase))
            {
                throw new HttpError(HttpStatusCode.NotFound, "not_found", "Unknown request " + request.HttpMethod + " " + path);
            }

            string[] parts = path.Substring(RestPath.Length).Split('/');
            string kind = parts[0].ToLowerInvariant();
            if (kind == "folders" && parts.Length == 1)
            {
                return ToJson(folders[RootFolderId]);
            }
            if (kind == "folders" && parts.Length == 2)
            {
                return ToJson(Find(folders, parts[1], "Folder"));
            }
            if (kind == "entries" && parts.Length == 2)
            {
                return ToJson(Find(credentials, parts[1], "Entry"));
            }
            if (kind == "entries" && parts.Length == 3 && parts[2].Equals("password", StringComparison.OrdinalIgnoreCase))
            {
                return ToJson(Find(credentials, parts[1], "Entry").Password ?? string.Empty);
            }
            throw new HttpError(HttpStatusCode.NotFound, "not_found", "Unknown request " + request.HttpMethod + " " + path);
        }

        private TokenResponse Token(Dictionary<string, string> form)
        {
            form.TryGetValue("grant_type", out string grantType);
            if (grantType != "password")
            {
                throw new HttpError(HttpStatusCode.BadRequest, "unsupported_grant_type", "Only the password grant is supported");
            }
            form.TryGetValue("username", out string username);
            form.TryGetValue("password", out string password);
            if (username == null || !users.TryGetValue(username, out string stored) || stored != password)
            {
                throw new HttpError(HttpStatusCode.BadRequest, "invalid_grant", "The user name or password is incorrect");
            }
            string token = Guid.NewGuid().ToString("N");
            tokens.Add(token);
            return new TokenResponse { AccessToken = token, TokenType = "bearer", ExpiresIn = 3600 };
        }

        private static T Find<T>(Dictionary<Guid, T> items, string id, string what)
        {
            if (!Guid.TryParse(id, out Guid key) || !items.TryGetValue(key, out T item))
            {
                throw new HttpError(HttpStatusCode.NotFound, "not_found", what + " not found");
            }
            return item;
        }

        private static Dictionary<string, string> ReadForm(HttpListenerRequest request)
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

        private static string ToJson(object value)
        {
            using (MemoryStream stream = new MemoryStream())
            {
                new DataContractJsonSerializer(value.GetType()).WriteObject(stream, value);
                return Encoding.UTF8.GetString(stream.ToArray());
            }
        }
    }
}
