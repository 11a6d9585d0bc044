/*
 * Reads projects and password entries from a Team Password Manager and passes them to
 * CredSyncHelper as a tree of CredSyncParameter items below the start folder. SyncTeamPassword
 * logs in with basic auth and loads all projects. AddProjects turns them into nested folder lists
 * keyed by project id. Every password is then fetched and filed under its project's list or the
 * root list. Only when all reading succeeds does it run the transactional sync, save LastSync and
 * refresh the node; any read failure aborts with one error message.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Runtime.Serialization.Json;
using System.Text;
using System.Windows.Forms;
using CloudAdminAPI.Access;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CloudAdminCommon.Helper;
using CommonHelper.Helper;
using PlugInTeamPassword.DataObjects;
using prileno.vSIT2;

namespace PlugInTeamPassword.Helper
{
    /// <summary>
    /// Syncs a credential folder from a Team Password Manager (REST API v4, basic auth): projects
    /// become credential folders (none with FlatSync), passwords credentials.
    /// </summary>
    public static class TeamPasswordSync
    {
        /// <summary>
        /// Returns false when reading or the transactional sync fails; LastSync is then neither
        /// changed nor saved.
        /// </summary>
        public static bool SyncTeamPassword(IWin32Window owner, Guid startItemId, TeamPasswordSyncProperties props)
        {
            IBaseItem startNode = DataAccessor.BaseItemGet(startItemId);
            List<CredSyncParameter> syncList = new List<CredSyncParameter>();
            using (HttpClient client = new HttpClient())
            {
                try
                {
                    // The stored password is only turned into clear text here, for the
                    // user:password pair that is sent as UTF-8 Base64 in the basic auth header.
                    string login = props.Username + ":" + vSecureIT2.GetClearTextPassword(props.Password);
                    client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Basic", Convert.ToBase64String(Encoding.UTF8.GetBytes(login)));
                    string api = props.Url.TrimEnd('/') + "/api/v4/";
                    List<TeamPasswordProject> projects = Get<List<TeamPasswordProject>>(client, api + "projects.json");
                    // Key 0 is the top level and maps to the root list, so AddProjects finds
                    // folders[0] for projects with ParentId 0.
                    Dictionary<int, List<CredSyncParameter>> folders = new Dictionary<int, List<CredSyncParameter>> { { 0, syncList } };
                    AddProjects(projects, 0, props.FlatSync, folders);
                    // Any SyncType other than 0 leaves username, domain and password empty and
                    // sets ResolveCredExternal below.
                    bool reference = props.SyncType != 0;
                    foreach (TeamPasswordEntry listed in Get<List<TeamPasswordEntry>>(client, api + "passwords.json"))
                    {
                        // Fetching each entry again costs one request per password on top of the
                        // two list requests.
                        TeamPasswordEntry entry = Get<TeamPasswordEntry>(client, api + "passwords/" + listed.Id + ".json");
                        List<CredSyncParameter> target;
                        // Example: an entry in project 7 goes into project 7's Childs when folders
                        // holds key 7. With FlatSync, with no project, or when 7 is absent because
                        // its parent chain never reaches 0, it goes to the root list.
                        if (props.FlatSync || entry.Project == null || !folders.TryGetValue(entry.Project.Id, out target))
                            target = syncList;
                        target.Add(new CredSyncParameter
                        {
                            NodeTypeId = NodeTypeIds.Credential,
                            ExternalIdentifier = entry.Id.ToString(),
                            Name = entry.Name,
                            Description = entry.Notes,
                            Username = reference ? string.Empty : CredSyncHelper.GetUsernameFromFieldUsername(entry.Username),
                            Domain = reference ? string.Empty : CredSyncHelper.GetDomainFromFieldUsername(entry.Username),
                            Password = vSecureIT2.SetClearTextPassword(reference ? string.Empty : entry.Password)
                        });
                    }
                }
                catch (Exception ex)
                {
                    MessagesAccessor.Messages.AddMessage(owner, MessageTypes.Error, Properties.Resources.SyncErrorReadingFromTeamPassword, ex);
                    return false;
                }
            }

            SyncOptions options = new SyncOptions { DeleteOption = props.DeleteOption, ResolveCredExternal = props.SyncType != 0 };
            if (!CredSyncHelper.SyncSubObjectsInTransaction(owner, startNode, syncList, options, "TeamPassword", Properties.Resources.SyncErrorReadingFromTeamPassword))
                return false;

            props.LastSync = DateTime.UtcNow;
            // Serializes the caller's own props object, so the caller also sees the new LastSync.
            DataAccessor.PropertiesSet(new PropertiesItemData { ItemId = startItemId, PropertiesId = TeamPasswordPlugIn.PropertiesId_Sync, XmlData = SerializerFunctions.GetXmlStringForObject(typeof(TeamPasswordSyncProperties), props) });
            if (!ConfigDataAccessor.RunInSilentMode)
                DesktopAccessor.DesktopInterface.RefreshNodeChilds(startNode);
            return true;
        }

        /// <summary>Adds the projects below parentId as folders, recursively, and notes each one's list of children.</summary>
        private static void AddProjects(List<TeamPasswordProject> projects, int parentId, bool flat, Dictionary<int, List<CredSyncParameter>> folders)
        {
            if (flat)
                return;
            foreach (TeamPasswordProject project in projects.FindAll(cp => cp.ParentId == parentId))
            {
                CredSyncParameter folder = new CredSyncParameter { NodeTypeId = NodeTypeIds.FolderCredentials, ExternalIdentifier = project.Id.ToString(), Name = project.Name, Childs = new List<CredSyncParameter>() };
                // folders[parentId] always exists here: the root is seeded, and each project's
                // list is stored before the recursion into its children.
                folders[parentId].Add(folder);
                folders[project.Id] = folder.Childs;
                AddProjects(projects, project.Id, flat, folders);
            }
        }

        private static T Get<T>(HttpClient client, string url)
        {
            // The call blocks. The body is read before the status check so that the exception can
            // carry the server's answer, e.g. ".../projects.json: 401" followed by the body.
            HttpResponseMessage response = client.GetAsync(url).GetAwaiter().GetResult();
            string body = response.Content.ReadAsStringAsync().GetAwaiter().GetResult();
            if (!response.IsSuccessStatusCode)
                throw new HttpRequestException(url + ": " + (int)response.StatusCode + " " + body);
            using (MemoryStream stream = new MemoryStream(Encoding.UTF8.GetBytes(body)))
                return (T)new DataContractJsonSerializer(typeof(T)).ReadObject(stream);
        }
    }
}
