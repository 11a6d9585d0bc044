// Stands in for the Team Password Manager web API: HTTP basic authentication and JSON REST over the users, projects and passwords a test puts in, on 127.0.0.1.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Runtime.Serialization;
using System.Text;
using LocalHttpServer;

namespace TeamPasswordServer
{
    public class TeamPasswordManagerServer : HttpServerBase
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

        /// <summary>Path of the web application; the API lies under it at api/v4/.</summary>
        private const string AppPath = "/teampasswordmanager/index.php";
        private const string ApiPath = AppPath + "/api/v4/";

        private readonly Dictionary<string, string> users = new Dictionary<string, string>();
        private readonly List<Project> projects = new List<Project>();
        private readonly List<Password> passwords = new List<Password>();

        /// <param name="port">Port on 127.0.0.1; 0 takes a free one.</param>
        public TeamPasswordManagerServer(int port = 0) : base(port)
        {
        }

        /// <summary>The application URL the client is given (no trailing slash).</summary>
        public string BaseUrl => "http://127.0.0.1:" + Port + AppPath;

        /// <summary>Adds a user, or sets the password of an existing one.</summary>
        public void AddUser(string username, string password)
        {
            lock (Sync)
            {
                users[username] = password;
            }
        }

        /// <summary>Adds a project (parentId 0: top level) and returns its id.</summary>
        public int AddProject(string name, int parentId = 0)
        {
            lock (Sync)
            {
                Project project = new Project { Id = projects.Count + 1, Name = name, ParentId = parentId };
                projects.Add(project);
                return project.Id;
            }
        }

        /// <summary>Adds a password to the project and returns its id.</summary>
        public int AddPassword(int projectId, string name, string username, string password, string accessInfo = null, string notes = null)
        {
            lock (Sync)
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

        protected override object ErrorBody(string code, string message)
        {
            return new ErrorResponse { Message = message };
        }

        /// <summary>A refused login asks for HTTP basic credentials.</summary>
        protected override Reply Error(Exception ex)
        {
            Reply reply = base.Error(ex);
            if (reply.Status == HttpStatusCode.Unauthorized)
            {
                reply.Headers["WWW-Authenticate"] = "Basic realm=\"Team Password Manager\"";
            }
            return reply;
        }

        protected override Reply Answer(HttpListenerRequest request)
        {
            string header = request.Headers["Authorization"] ?? string.Empty;
            string[] login = null;
            // Only HTTP basic credentials are read in this stub. The real web API also accepts
            // HMAC-signed requests, which this stub refuses with 401.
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
            // Only GET requests to api/v4 paths ending in .json are answered in this stub. The
            // real web API also takes POST, PUT and DELETE to create, change and delete projects
            // and passwords, and this stub answers those with 404.
            if (request.HttpMethod != "GET" || !path.StartsWith(ApiPath) || !path.EndsWith(".json"))
            {
                throw new HttpError(HttpStatusCode.NotFound, "Unknown request " + request.HttpMethod + " " + path);
            }
            string[] parts = path.Substring(ApiPath.Length, path.Length - ApiPath.Length - ".json".Length).Split('/');
            if (parts.Length == 1 && parts[0] == "projects")
            {
                return Json(projects);
            }
            if (parts.Length == 1 && parts[0] == "passwords")
            {
                return Json(passwords.Select(p => p.ToItem()).ToList());
            }
            if (parts.Length == 3 && parts[0] == "projects" && parts[2] == "passwords")
            {
                Project project = projects.FirstOrDefault(p => p.Id.ToString() == parts[1]);
                if (project == null)
                {
                    throw new HttpError(HttpStatusCode.NotFound, "Project not found");
                }
                return Json(passwords.Where(p => p.Project.Id == project.Id).Select(p => p.ToItem()).ToList());
            }
            if (parts.Length == 2 && parts[0] == "passwords")
            {
                Password entry = passwords.FirstOrDefault(p => p.Id.ToString() == parts[1]);
                if (entry == null)
                {
                    throw new HttpError(HttpStatusCode.NotFound, "Password not found");
                }
                return Json(entry);
            }
            throw new HttpError(HttpStatusCode.NotFound, "Unknown request " + request.HttpMethod + " " + path);
        }
    }
}
