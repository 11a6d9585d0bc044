// Stands in for the Pleasant password server: OAuth2 password-grant tokens and bearer-authenticated JSON REST over the users, folders and credentials a test puts in, on 127.0.0.1.
using System;
using System.Collections.Generic;
using System.Net;
using System.Runtime.Serialization;
using LocalHttpServer;

namespace PleasantServer
{
    public class PleasantPasswordServer : HttpServerBase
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

        private const string RestPath = "/api/v5/rest/";

        private readonly Dictionary<string, string> users = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        private readonly HashSet<string> tokens = new HashSet<string>();
        private readonly Dictionary<Guid, Folder> folders = new Dictionary<Guid, Folder>();
        private readonly Dictionary<Guid, Credential> credentials = new Dictionary<Guid, Credential>();

        /// <param name="port">Port on 127.0.0.1; 0 takes a free one.</param>
        public PleasantPasswordServer(int port = 0) : base(port)
        {
            RootFolderId = Guid.NewGuid();
            folders[RootFolderId] = new Folder { Id = RootFolderId, Name = "Root" };
        }

        /// <summary>The server URL the client is given, with a trailing slash.</summary>
        public string BaseUrl => "http://127.0.0.1:" + Port + "/";

        /// <summary>The root folder that every tree starts from.</summary>
        public Guid RootFolderId { get; }

        /// <summary>Adds a user, or sets the password of an existing one.</summary>
        public void AddUser(string username, string password)
        {
            lock (Sync)
            {
                users[username] = password;
            }
        }

        /// <summary>Adds a folder under the given folder (Guid.Empty: the root) and returns its id.</summary>
        public Guid AddFolder(Guid parentId, string name)
        {
            lock (Sync)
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
            lock (Sync)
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

        protected override object ErrorBody(string code, string message)
        {
            return new OAuthError { Error = code, Description = message };
        }

        protected override Reply Answer(HttpListenerRequest request)
        {
            string path = request.Url.AbsolutePath.TrimEnd('/');
            if (path.Equals("/OAuth2/Token", StringComparison.OrdinalIgnoreCase) && request.HttpMethod == "POST")
            {
                return Json(Token(ReadForm(request)));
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
            // Only reads are answered here, and any other method gives 404. The real REST API also
            // creates, changes and deletes folders and entries.
            if (request.HttpMethod != "GET" || !path.StartsWith(RestPath, StringComparison.OrdinalIgnoreCase))
            {
                throw new HttpError(HttpStatusCode.NotFound, "not_found", "Unknown request " + request.HttpMethod + " " + path);
            }

            string[] parts = path.Substring(RestPath.Length).Split('/');
            string kind = parts[0].ToLowerInvariant();
            if (kind == "folders" && parts.Length == 1)
            {
                return Json(folders[RootFolderId]);
            }
            if (kind == "folders" && parts.Length == 2)
            {
                return Json(Find(folders, parts[1], "Folder"));
            }
            if (kind == "entries" && parts.Length == 2)
            {
                return Json(Find(credentials, parts[1], "Entry"));
            }
            if (kind == "entries" && parts.Length == 3 && parts[2].Equals("password", StringComparison.OrdinalIgnoreCase))
            {
                return Json(Find(credentials, parts[1], "Entry").Password ?? string.Empty);
            }
            throw new HttpError(HttpStatusCode.NotFound, "not_found", "Unknown request " + request.HttpMethod + " " + path);
        }

        private OAuthToken Token(Dictionary<string, string> form)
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
            // The reply says the token lasts an hour, but a token here stays valid until the
            // server object goes away. The real server stops taking a token once it has expired.
            return new OAuthToken { AccessToken = token, TokenType = "bearer", ExpiresIn = 3600 };
        }

        private static T Find<T>(Dictionary<Guid, T> items, string id, string what)
        {
            if (!Guid.TryParse(id, out Guid key) || !items.TryGetValue(key, out T item))
            {
                throw new HttpError(HttpStatusCode.NotFound, "not_found", what + " not found");
            }
            return item;
        }
    }
}
