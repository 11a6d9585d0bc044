// Stands in for the Team Password Manager web API: HTTP basic authentication and JSON REST over the users, projects and passwords a test puts in, on 127.0.0.1.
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

namespace TeamPasswordServer
{
    public class TeamPasswordManagerServer : IDisposable
    {
        [DataContract]
        private class Project
        {
            [DataMember(Name = "id", Order = 1)]
            public int Id { get; set; }

            [DataMember(Name = "name", Order = 2)]
            public string Name { get; set; }

            /// <summary>0 for a top-level project.</summary>
            [DataMember(Name = "parent_id", Order = 3)]
            public int ParentId { get; set; }
        }

        [DataContract]
        private class ProjectRef
        {
            [DataMember(Name = "id", Order = 1)]
            public int Id { get; set; }

            [DataMember(Name = "name", Order = 2)]
            public string Name { get; set; }
        }

        /// <summary>A password as it is listed: without the password and the notes.</summary>
        [DataContract]
        private class PasswordItem
        {
            [DataMember(Name = "id", Order = 1)]
            public int Id { get; set; }

            [DataMember(Name = "name", Order = 2)]
            public string Name { get; set; }

            [DataMember(Name = "project", Order = 3)]
            public ProjectRef Project { get; set; }

            [DataMember(Name = "username", Order = 4)]
            public string Username { get; set; }

            [DataMember(Name = "access_info", Order = 5)]
            public string AccessInfo { get; set; }
        }

        [DataContract]
        private class Password : PasswordItem
        {
            [DataMember(Name = "password", Order = 6)]
            public string Secret { get; set; }

            [DataMember(Name = "notes", Order = 7)]
            public string Notes { get; set; }

            public PasswordItem ToItem()
            {
                return new PasswordItem { Id = Id, Name = Name, Project = Project, Username = Username, AccessInfo = AccessInfo };
            }
        }

        [DataContract]
        private class ErrorResponse
        {
            [DataMember(Name = "error", Order = 1)]
            public bool Error { get; set; } = true;

            [DataMember(Name = "message", Order = 2)]
            public string Message { get; set; }
        }

        private class HttpError : Exception
        {
            public readonly HttpStatusCode Status;

            public HttpError(HttpStatusCode status, string message) : base(message)
            {
                Status = status;
            }
        }

        /// <summary>Path of the web application; the API lies under it at api/v4/.</summary>
        private const string AppPath = "/teampasswordmanager/index.php";
        private const string ApiPath = AppPath + "/api/v4/";

        private readonly object sync = new object();
        private readonly Dictionary<string, string> users = new Dictionary<string, string>();
        private readonly List<Project> projects = new List<Project>();
        private readonly List<Password> passwords = new List<Password>();
        private readonly HttpListener listener = new HttpListener();

        /// <param name="port">Port on 127.0.0.1; 0 takes a free one.</param>
        public TeamPasswordManagerServer(int port = 0)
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

        /// <summary>The application URL the client is given (no trailing slash).</summary>
        public string BaseUrl => "http://127.0.0.1:" + Port + AppPath;

        /// <summary>Adds a user, or sets the password of an existing one.</summary>
        public void AddUser(string username, string password)
        {
            lock (sync)
            {
                users[username] = password;
            }
        }

        /// <summary>Adds a project (parentId 0: top level) and returns its id.</summary>
        public int AddProject(string name, int parentId = 0)
        {
            lock (sync)
            {
                Project project = new Project { Id = projects.Count + 1, Name = name, ParentId = parentId };
                projects.Add(project);
                return project.Id;
            }
        }

        /// <summary>Adds a password to the project and returns its id.</summary>
        public int AddPassword(int projectId, string name, string username, string password, string accessInfo = null, string notes = null)
        {
            lock (sync)
            {
                Project project = projects.First(p => p.Id == projectId);
                Password entry = new Password
                {
                    Id = passwords.Count + 1,
                    Name = name,
                    Project = new ProjectRef { Id = project.Id, Name = project.Name },
                    Username = username,
                    Secret = password,
                    AccessInfo = accessInfo,
                    Notes = notes
                };
                passwords.Add(entry);
                return entry.Id;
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
                status = ex is HttpError error ? error.Status : HttpStatusCode.InternalServerError;
                json = ToJson(new ErrorResponse { Message = ex.Message });
            }
            if (status == HttpStatusCode.Unauthorized)
            {
                context.Response.AddHeader("WWW-Authenticate", "Basic realm=\"Team Password Manager\"");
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
            string header = request.Headers["Authorization"] ?? string.Empty;
            string[] login = null;
            if (header.StartsWith("Basic ", StringComparison.OrdinalIgnoreCase))
            {
                try
                {
                    login = Encoding.UTF8.GetString(Convert.FromBase64String(header.Substring("Basic ".Length).Trim())).Split(new[] { ':' }, 2);
                }
                catch (FormatException)
                {
                }
            }
            if (login == null || login.Length != 2 || !users.TryGetValue(login[0], out string password) || password != login[1])
            {
                throw new HttpError(HttpStatusCode.Unauthorized, "Wrong user name or password");
            }

            string path = request.Url.AbsolutePath;
            if (request.HttpMethod != "GET" || !path.StartsWith(ApiPath) || !path.EndsWith(".json"))
            {
                throw new HttpError(HttpStatusCode.NotFound, "Unknown request " + request.HttpMethod + " " + path);
            }
            string[] parts = path.Substring(ApiPath.Length, path.Length - ApiPath.Length - ".json".Length).Split('/');
            if (parts.Length == 1 && parts[0] == "projects")
            {
                return ToJson(projects);
            }
            if (parts.Length == 1 && parts[0] == "passwords")
            {
                return ToJson(passwords.Select(p => p.ToItem()).ToList());
            }
            if (parts.Length == 3 && parts[0] == "projects" && parts[2] == "passwords")
            {
                Project project = projects.FirstOrDefault(p => p.Id.ToString() == parts[1]);
                if (project == null)
                {
                    throw new HttpError(HttpStatusCode.NotFound, "Project not found");
                }
                return ToJson(passwords.Where(p => p.Project.Id == project.Id).Select(p => p.ToItem()).ToList());
            }
            if (parts.Length == 2 && parts[0] == "passwords")
            {
                Password entry = passwords.FirstOrDefault(p => p.Id.ToString() == parts[1]);
                if (entry == null)
                {
                    throw new HttpError(HttpStatusCode.NotFound, "Password not found");
                }
                return ToJson(entry);
            }
            throw new HttpError(HttpStatusCode.NotFound, "Unknown request " + request.HttpMethod + " " + path);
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
