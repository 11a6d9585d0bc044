// Stands in for the Teldedex KeyHub server: OAuth2 authorization-code sign-in without a browser page and bearer-authenticated XML REST over the accounts, groups and vault records a test puts in, on 127.0.0.1.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Xml.Serialization;
using LocalHttpServer;

namespace KeyHubServer
{
    /// <summary>
    /// Test code fills in clients, accounts, groups and vault records through the public methods,
    /// under the Sync lock. Answer then routes each request: the authorize path hands out a one-use
    /// code for whichever account is signed in, and the token path trades that code for a bearer
    /// token. Every other path needs that token and is answered as XML from the in-memory lists,
    /// with vault paths going through VaultRequest. An account must be added or signed in before
    /// authorize is called, or the redirect carries access_denied.
    /// </summary>
    public class KeyHubVaultServer : HttpServerBase
    {
        private const string Kh = "http://keyhub.teldedex.nl/v0.1";
        private const string Co = "http://cobra.teldedex.nl/v0.1";

        public class Link
        {
            [XmlAttribute("id")]
            public string Id { get; set; }

            [XmlAttribute("rel")]
            public string Rel { get; set; }

            [XmlAttribute("href")]
            public string Href { get; set; }
        }

        [XmlRoot("account", Namespace = Kh)]
        public class AccountXml
        {
            [XmlElement("link", Namespace = Co)]
            public Link Link { get; set; }

            [XmlElement("uuid", Namespace = Kh)]
            public string Uuid { get; set; }

            [XmlElement("username", Namespace = Kh)]
            public string Username { get; set; }

            [XmlElement("displayName", Namespace = Kh)]
            public string DisplayName { get; set; }
        }

        public class RecordXml
        {
            [XmlElement("link", Namespace = Co)]
            public Link Link { get; set; }

            [XmlAttribute("uuid", Namespace = Kh)]
            public string Uuid { get; set; }

            [XmlAttribute("name", Namespace = Kh)]
            public string Name { get; set; }

            [XmlAttribute("username", Namespace = Kh)]
            public string Username { get; set; }
        }

        [XmlRoot("vault", Namespace = Kh)]
        public class VaultXml
        {
            [XmlElement("link", Namespace = Co)]
            public Link Link { get; set; }

            [XmlElement("accessAvailable", Namespace = Kh)]
            public string AccessAvailable { get; set; }

            [XmlElement("name", Namespace = Kh)]
            public string Name { get; set; }

            [XmlElement("records", Namespace = Kh)]
            public List<RecordXml> Records { get; set; }
        }

        public class SecretValue
        {
            [XmlElement("password", Namespace = Kh)]
            public string Password { get; set; }
        }

        public class AdditionalObjectXml
        {
            [XmlElement("name", Namespace = Co)]
            public string Name { get; set; }

            [XmlElement("value", Namespace = Co)]
            public SecretValue Value { get; set; }
        }

        [XmlRoot("vaultRecord", Namespace = Kh)]
        public class VaultRecordXml
        {
            [XmlElement("link", Namespace = Co)]
            public Link Link { get; set; }

            /// <summary>One element per additional object, without a wrapper; only with ?additional=secret.</summary>
            [XmlElement("additionalObjects", Namespace = Co)]
            public List<AdditionalObjectXml> AdditionalObjects { get; set; }

            [XmlAttribute("uuid", Namespace = Kh)]
            public string Uuid { get; set; }

            [XmlAttribute("name", Namespace = Kh)]
            public string Name { get; set; }

            [XmlAttribute("username", Namespace = Kh)]
            public string Username { get; set; }
        }

        public class GroupXml
        {
            [XmlElement("link", Namespace = Co)]
            public Link Link { get; set; }

            [XmlElement("uuid", Namespace = Kh)]
            public string Uuid { get; set; }

            [XmlElement("name", Namespace = Kh)]
            public string Name { get; set; }
        }

        [XmlRoot("itemsAndSegments", Namespace = Kh)]
        public class GroupListXml
        {
            [XmlElement("group", Namespace = Kh)]
            public List<GroupXml> Groups { get; set; }
        }

        [XmlRoot("tokenPassword", Namespace = Kh)]
        public class TokenPasswordXml
        {
            [XmlElement("password", Namespace = Kh)]
            public string Password { get; set; }
        }

        private class Account
        {
            public string Id;
            public string Uuid = Guid.NewGuid().ToString();
            public string Username;
            public string DisplayName;
            public string TokenPassword;
            public List<Record> Vault = new List<Record>();
        }

        private class Group
        {
            public string Id;
            public string Uuid = Guid.NewGuid().ToString();
            public string Name;
            public HashSet<string> Members;
            public List<Record> Vault = new List<Record>();
        }

        private class Record
        {
            public string Id;
            public string Uuid = Guid.NewGuid().ToString();
            public string Name;
            public string Username;
            public string Password;
        }

        private class Grant
        {
            public string AccountId;
            public string ClientId;
            public string RedirectUri;
        }

        private const string RestPath = "/keyhub/rest/v1/";

        private readonly Dictionary<string, string> clients = new Dictionary<string, string>();
        private readonly List<Account> accounts = new List<Account>();
        private readonly List<Group> groups = new List<Group>();
        private readonly Dictionary<string, Grant> codes = new Dictionary<string, Grant>();
        private readonly Dictionary<string, string> tokens = new Dictionary<string, string>();
        private string signedInAccountId;
        private int lastId;

        /// <param name="port">Port on 127.0.0.1; 0 takes a free one.</param>
        public KeyHubVaultServer(int port = 0) : base(port)
        {
        }

        /// <summary>The host URL the client is given (no trailing slash).</summary>
        public string BaseUrl => "http://127.0.0.1:" + Port;

        /// <summary>Registers an OAuth2 client, or sets the secret of an existing one.</summary>
        public void SetClient(string clientId, string clientSecret)
        {
            lock (Sync)
            {
                clients[clientId] = clientSecret;
            }
        }

        /// <summary>Adds an account and returns its id. The first account added is the one signed in.</summary>
        public string AddAccount(string username, string displayName = null)
        {
            lock (Sync)
            {
                Account account = new Account { Id = NextId(), Username = username, DisplayName = displayName ?? username };
                accounts.Add(account);
                if (signedInAccountId == null)
                {
                    signedInAccountId = account.Id;
                }
                return account.Id;
            }
        }

        /// <summary>Sets the account whose sign-in the authorize request grants (the user at the browser).</summary>
        public void SignIn(string accountId)
        {
            lock (Sync)
            {
                signedInAccountId = FindAccount(accountId).Id;
            }
        }

        /// <summary>Sets the account's rotating (token) password.</summary>
        public void SetTokenPassword(string accountId, string password)
        {
            lock (Sync)
            {
                FindAccount(accountId).TokenPassword = password;
            }
        }

        /// <summary>Adds a group with the given member accounts and returns its id.</summary>
        public string AddGroup(string name, params string[] memberAccountIds)
        {
            lock (Sync)
            {
                Group group = new Group { Id = NextId(), Name = name, Members = new HashSet<string>(memberAccountIds) };
                groups.Add(group);
                return group.Id;
            }
        }

        /// <summary>Adds a record to the account's personal vault and returns its id.</summary>
        public string AddRecord(string accountId, string name, string username, string password)
        {
            lock (Sync)
            {
                return AddRecord(FindAccount(accountId).Vault, name, username, password);
            }
        }

        /// <summary>Adds a record to the group's vault and returns its id.</summary>
        public string AddGroupRecord(string groupId, string name, string username, string password)
        {
            lock (Sync)
            {
                return AddRecord(groups.First(g => g.Id == groupId).Vault, name, username, password);
            }
        }

        private string NextId()
        {
            return (++lastId).ToString();
        }

        private string AddRecord(List<Record> vault, string name, string username, string password)
        {
            Record record = new Record { Id = NextId(), Name = name, Username = username, Password = password };
            vault.Add(record);
            return record.Id;
        }

        private Account FindAccount(string accountId)
        {
            return accounts.First(a => a.Id == accountId);
        }

        protected override object ErrorBody(string code, string message)
        {
            return new OAuthError { Error = code, Description = message };
        }

        protected override Reply Answer(HttpListenerRequest request)
        {
            string path = request.Url.AbsolutePath.TrimEnd('/');
            if (path == "/login/oauth2/authorize" && request.HttpMethod == "GET")
            {
                return Authorize(request);
            }
            if (path == "/login/oauth2/token" && request.HttpMethod == "POST")
            {
                return Json(Token(request));
            }

            string header = request.Headers["Authorization"] ?? string.Empty;
            string token = header.StartsWith("Bearer ", StringComparison.OrdinalIgnoreCase) ? header.Substring("Bearer ".Length).Trim() : null;
            if (token == null || !tokens.TryGetValue(token, out string accountId))
            {
                throw new HttpError(HttpStatusCode.Unauthorized, "invalid_token", "Missing or unknown access token");
            }
            Account me = FindAccount(accountId);
            if (!path.StartsWith(RestPath))
            {
                throw NotFound(request);
            }
            string[] parts = path.Substring(RestPath.Length).Split('/');
            bool secret = request.QueryString["additional"] == "secret";

            if (parts.Length == 3 && parts[0] == "account" && parts[1] == "provisioning" && parts[2] == "tokenpwd"
                && (request.HttpMethod == "GET" || request.HttpMethod == "POST"))
            {
                if (me.TokenPassword == null)
                {
                    throw new HttpError(HttpStatusCode.NotFound, "not_found", "The account has no token password");
                }
                return Xml(new TokenPasswordXml { Password = me.TokenPassword });
            }
            if (request.HttpMethod != "GET")
            {
                throw NotFound(request);
            }
            if (parts.Length == 2 && parts[0] == "account" && parts[1] == "me")
            {
                return Xml(new AccountXml { Link = MakeLink("account", me.Id), Uuid = me.Uuid, Username = me.Username, DisplayName = me.DisplayName });
            }
            if (parts.Length >= 3 && parts[0] == "account" && parts[2] == "vault")
            {
                if (parts[1] != me.Id)
                {
                    throw new HttpError(HttpStatusCode.Forbidden, "forbidden", "Only the signed-in account's vault can be read");
                }
                return VaultRequest(parts, "account/" + me.Id + "/vault", me.DisplayName, me.Vault, secret, request);
            }
            if (parts.Length == 1 && parts[0] == "group")
            {
                string member = request.QueryString["containsAccount"] ?? me.Id;
                return Xml(new GroupListXml
                {
                    Groups = groups.Where(g => g.Members.Contains(member))
                        .Select(g => new GroupXml { Link = MakeLink("group", g.Id), Uuid = g.Uuid, Name = g.Name }).ToList()
                });
            }
            if (parts.Length >= 3 && parts[0] == "group" && parts[2] == "vault")
            {
                Group group = groups.FirstOrDefault(g => g.Id == parts[1]);
                if (group == null)
                {
                    throw new HttpError(HttpStatusCode.NotFound, "not_found", "Group not found");
                }
                if (!group.Members.Contains(me.Id))
                {
                    throw new HttpError(HttpStatusCode.Forbidden, "forbidden", "The account is not a member of the group");
                }
                return VaultRequest(parts, "group/" + group.Id + "/vault", group.Name, group.Vault, secret, request);
            }
            throw NotFound(request);
        }

        /// <summary>
        /// parts: [account|group, id, vault] the whole vault; [.., vault, record, rid] one record;
        /// [.., vault, rid] a vault holding that one record.
        /// </summary>
        private Reply VaultRequest(string[] parts, string vaultPath, string name, List<Record> vault, bool secret, HttpListenerRequest request)
        {
            if (parts.Length == 3)
            {
                return Xml(MakeVault(vaultPath, name, vault));
            }
            string recordId = parts.Length == 5 && parts[3] == "record" ? parts[4] : parts.Length == 4 ? parts[3] : null;
            if (recordId == null)
            {
                throw NotFound(request);
            }
            Record record = vault.FirstOrDefault(r => r.Id == recordId);
            if (record == null)
            {
                throw new HttpError(HttpStatusCode.NotFound, "not_found", "Record not found");
            }
            if (parts.Length == 4)
            {
                return Xml(MakeVault(vaultPath, name, new List<Record> { record }));
            }
            return Xml(new VaultRecordXml
            {
                Link = MakeLink(vaultPath + "/record", record.Id),
                Uuid = record.Uuid,
                Name = record.Name,
                Username = record.Username,
                AdditionalObjects = secret
                    ? new List<AdditionalObjectXml> { new AdditionalObjectXml { Name = "secret", Value = new SecretValue { Password = record.Password } } }
                    : null
            });
        }

        private VaultXml MakeVault(string vaultPath, string name, List<Record> records)
        {
            return new VaultXml
            {
                Link = new Link { Id = vaultPath, Rel = "self", Href = BaseUrl + RestPath + vaultPath },
                AccessAvailable = "true",
                Name = name,
                Records = records.Select(r => new RecordXml { Link = MakeLink(vaultPath + "/record", r.Id), Uuid = r.Uuid, Name = r.Name, Username = r.Username }).ToList()
            };
        }

        private Link MakeLink(string kind, string id)
        {
            return new Link { Id = id, Rel = "self", Href = BaseUrl + RestPath + kind + "/" + id };
        }

        private Reply Authorize(HttpListenerRequest request)
        {
            string clientId = request.QueryString["client_id"];
            string redirectUri = request.QueryString["redirect_uri"];
            if (clientId == null || !clients.ContainsKey(clientId))
            {
                throw new HttpError(HttpStatusCode.BadRequest, "invalid_client", "Unknown client_id");
            }
            if (string.IsNullOrEmpty(redirectUri))
            {
                throw new HttpError(HttpStatusCode.BadRequest, "invalid_request", "redirect_uri is missing");
            }
            string query;
            if (request.QueryString["response_type"] != "code")
            {
                query = "error=unsupported_response_type";
            }
            else if (signedInAccountId == null)
            {
                query = "error=access_denied";
            }
            else
            {
                string code = Guid.NewGuid().ToString("N");
                // The code stays valid until a token request uses it and has no time limit,
                // whereas OAuth2 authorization codes are meant to expire shortly after they are
                // issued.
                codes[code] = new Grant { AccountId = signedInAccountId, ClientId = clientId, RedirectUri = redirectUri };
                query = "code=" + code;
            }
            string state = request.QueryString["state"];
            if (state != null)
            {
                query += "&state=" + Uri.EscapeDataString(state);
            }
            return new Reply { Status = HttpStatusCode.Redirect, ContentType = "text/plain", Location = redirectUri + (redirectUri.Contains("?") ? "&" : "?") + query };
        }

        private OAuthToken Token(HttpListenerRequest request)
        {
            Dictionary<string, string> form = ReadForm(request);
            form.TryGetValue("client_id", out string clientId);
            form.TryGetValue("client_secret", out string clientSecret);
            // The client may authenticate with HTTP basic instead of the form fields.
            string header = request.Headers["Authorization"] ?? string.Empty;
            if (header.StartsWith("Basic ", StringComparison.OrdinalIgnoreCase))
            {
                string[] pair = Encoding.UTF8.GetString(Convert.FromBase64String(header.Substring("Basic ".Length).Trim())).Split(new[] { ':' }, 2);
                clientId = WebUtility.UrlDecode(pair[0]);
                clientSecret = pair.Length > 1 ? WebUtility.UrlDecode(pair[1]) : null;
            }
            if (clientId == null || !clients.TryGetValue(clientId, out string stored) || stored != clientSecret)
            {
                throw new HttpError(HttpStatusCode.Unauthorized, "invalid_client", "Wrong client id or secret");
            }
            form.TryGetValue("grant_type", out string grantType);
            if (grantType != "authorization_code")
            {
                throw new HttpError(HttpStatusCode.BadRequest, "unsupported_grant_type", "Only the authorization_code grant is supported");
            }
            form.TryGetValue("code", out string code);
            form.TryGetValue("redirect_uri", out string redirectUri);
            if (code == null || !codes.TryGetValue(code, out Grant grant) || grant.ClientId != clientId || grant.RedirectUri != redirectUri)
            {
                throw new HttpError(HttpStatusCode.BadRequest, "invalid_grant", "Unknown or used code, or another redirect_uri");
            }
            codes.Remove(code);
            string token = Guid.NewGuid().ToString("N");
            tokens[token] = grant.AccountId;
            // The token never expires here, because nothing removes it from tokens during the
            // server's lifetime, whatever expires_in says.
            return new OAuthToken { AccessToken = token, TokenType = "bearer", ExpiresIn = 3600 };
        }

        private static HttpError NotFound(HttpListenerRequest request)
        {
            return new HttpError(HttpStatusCode.NotFound, "not_found", "Unknown request " + request.HttpMethod + " " + request.Url.AbsolutePath);
        }

        private static Reply Xml(object value)
        {
            XmlSerializerNamespaces namespaces = new XmlSerializerNamespaces();
            namespaces.Add("kh", Kh);
            namespaces.Add("co", Co);
            using (StringWriter writer = new Utf8StringWriter())
            {
                new XmlSerializer(value.GetType()).Serialize(writer, value, namespaces);
                return new Reply { ContentType = "application/xml; charset=utf-8", Body = writer.ToString() };
            }
        }

        private class Utf8StringWriter : StringWriter
        {
            public override Encoding Encoding => Encoding.UTF8;
        }
    }
}
