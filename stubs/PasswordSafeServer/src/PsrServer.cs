// Stands in for the Password Safe server: keeps the databases, users and password containers a test puts in and answers the PsrApi client over HTTP+JSON on 127.0.0.1.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Runtime.Serialization;
using System.Security.Cryptography;
using System.Text;
using LocalHttpServer;

namespace PasswordSafeServer
{
    /// <summary>
    /// Kind of a container field; sent as its number, in the client's PsrContainerItemType order.
    /// </summary>
    public enum FieldType
    {
        Text,
        Username,
        Password
    }

    [DataContract]
    public class ContainerField
    {
        public ContainerField(string name, string value, FieldType type)
        {
            Name = name;
            Value = value;
            Type = type;
        }

        [DataMember]
        public string Name { get; set; }

        [DataMember]
        public string Value { get; set; }

        [DataMember(Name = "ContainerItemType")]
        public FieldType Type { get; set; }
    }

    public class PsrServer : HttpServerBase
    {
        [DataContract]
        private class Container
        {
            [DataMember]
            public Guid Id { get; set; }

            [DataMember]
            public List<ContainerField> Items { get; set; }
        }

        [DataContract]
        private class LoginRequest
        {
            [DataMember]
            public string Database { get; set; }

            [DataMember]
            public string UserName { get; set; }

            [DataMember]
            public string Password { get; set; }
        }

        /// <summary>Result: 0 failure, 1 success (the client's PsrAuthenticationResult order).</summary>
        [DataContract]
        private class LoginResponse
        {
            [DataMember]
            public int Result { get; set; }

            [DataMember]
            public string SessionId { get; set; }

            [DataMember]
            public string Message { get; set; }
        }

        [DataContract]
        private class ErrorMessage
        {
            [DataMember]
            public string Text { get; set; }
        }

        private class Session
        {
            public string Database;
            public byte[] Key;
        }

        private const string SessionHeader = "X-Psr-Session";

        private readonly Dictionary<string, Dictionary<string, string>> users = new Dictionary<string, Dictionary<string, string>>();
        private readonly Dictionary<string, List<Container>> containers = new Dictionary<string, List<Container>>();
        private readonly Dictionary<string, Session> sessions = new Dictionary<string, Session>();

        /// <param name="port">Port on 127.0.0.1; 0 takes a free one.</param>
        public PsrServer(int port = 0) : base(port)
        {
        }

        /// <summary>The "host:port" the client is given.</summary>
        public string Address => "127.0.0.1:" + Port;

        public void AddUser(string database, string user, string password)
        {
            lock (Sync)
            {
                if (!users.ContainsKey(database))
                {
                    users[database] = new Dictionary<string, string>();
                }
                users[database][user] = password;
            }
        }

        /// <summary>Adds a password container to the database and returns its id.</summary>
        public Guid AddContainer(string database, params ContainerField[] fields)
        {
            Container container = new Container { Id = Guid.NewGuid(), Items = fields.ToList() };
            lock (Sync)
            {
                if (!containers.ContainsKey(database))
                {
                    containers[database] = new List<Container>();
                }
                containers[database].Add(container);
            }
            return container.Id;
        }

        protected override string JsonType => "application/json";

        protected override object ErrorBody(string code, string message)
        {
            return new ErrorMessage { Text = message };
        }

        protected override Reply Answer(HttpListenerRequest request)
        {
            string path = request.Url.AbsolutePath.TrimEnd('/');
            if (path == "/api/login" && request.HttpMethod == "POST")
            {
                return Json(Login(FromJson<LoginRequest>(request)));
            }

            string sessionId = request.Headers[SessionHeader];
            if (sessionId == null || !sessions.TryGetValue(sessionId, out Session session))
            {
                throw new HttpError(HttpStatusCode.Unauthorized, "Not logged in");
            }
            List<Container> stored = containers.TryGetValue(session.Database, out List<Container> list) ? list : new List<Container>();

            if (path == "/api/logout" && request.HttpMethod == "POST")
            {
                sessions.Remove(sessionId);
                return new Reply { ContentType = JsonType, Body = "{}" };
            }
            if (path == "/api/containers" && request.HttpMethod == "GET")
            {
                // Only password containers are kept.
                bool passwords = request.QueryString["type"] == "Password";
                return Json(passwords ? stored.Select(c => Encrypt(c, session.Key)).ToList() : new List<Container>());
            }
            if (path.StartsWith("/api/containers/") && request.HttpMethod == "GET")
            {
                Guid.TryParse(path.Substring("/api/containers/".Length), out Guid id);
                Container container = stored.FirstOrDefault(c => c.Id == id);
                if (container == null)
                {
                    throw new HttpError(HttpStatusCode.NotFound, "Container not found");
                }
                return Json(Encrypt(container, session.Key));
            }
            if (path == "/api/decrypt" && request.HttpMethod == "POST")
            {
                ContainerField item = FromJson<ContainerField>(request);
                byte[] data;
                try
                {
                    data = Convert.FromBase64String(item.Value ?? string.Empty);
                }
                catch (FormatException)
                {
                    throw new HttpError(HttpStatusCode.BadRequest, "Value is not encrypted for this session");
                }
                item.Value = Encoding.UTF8.GetString(Xor(data, session.Key));
                return Json(item);
            }
            throw new HttpError(HttpStatusCode.NotFound, "Unknown request " + request.HttpMethod + " " + path);
        }

        private LoginResponse Login(LoginRequest login)
        {
            if (login.Database == null || login.UserName == null
                || !users.TryGetValue(login.Database, out Dictionary<string, string> dbUsers)
                || !dbUsers.TryGetValue(login.UserName, out string password) || password != login.Password)
            {
                return new LoginResponse { Result = 0, Message = "Wrong database, user or password" };
            }
            Session session = new Session { Database = login.Database, Key = new byte[32] };
            using (RandomNumberGenerator random = RandomNumberGenerator.Create())
            {
                random.GetBytes(session.Key);
            }
            string sessionId = Guid.NewGuid().ToString("N");
            sessions[sessionId] = session;
            return new LoginResponse { Result = 1, SessionId = sessionId };
        }

        /// <summary>A copy whose password values are XORed with the session key and base64 encoded.</summary>
        private static Container Encrypt(Container container, byte[] key)
        {
            return new Container
            {
                Id = container.Id,
                Items = container.Items.Select(f => new ContainerField(f.Name,
                    f.Type == FieldType.Password ? Convert.ToBase64String(Xor(Encoding.UTF8.GetBytes(f.Value ?? string.Empty), key)) : f.Value,
                    f.Type)).ToList()
            };
        }

        private static byte[] Xor(byte[] data, byte[] key)
        {
            byte[] result = new byte[data.Length];
            for (int i = 0; i < data.Length; i++)
            {
                result[i] = (byte)(data[i] ^ key[i % key.Length]);
            }
            return result;
        }
    }
}
