/*
 * Login must succeed first, because it sets the base URL and the bearer header that GetFolderTree
 * and GetPassword rely on. SyncPleasant then turns the folder tree into a CredSyncParameter tree,
 * which the host helper applies below the start folder in one transaction. If that succeeds, the
 * settings are saved with a new LastSync and the prompted password blanked. Every HTTP call blocks
 * on its async method. Use one instance per sync, and Dispose releases the client.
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
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Helper;
using CommonHelper.Helper;
using PlugInPleasant.DataObjects;
using prileno.vSIT2;

namespace PlugInPleasant.Helper
{
    /// <summary>
    /// Client of a Pleasant password server (OAuth2 password grant, then the REST folder tree and
    /// one password request per entry) and the sync of a credential folder from it: server
    /// folders become credential folders (none with FlatSync), entries credentials.
    /// </summary>
    public class PleasantSync : IDisposable
    {
        /// <summary>
        /// Shared by all requests. Login sets its default Authorization header, so one instance
        /// holds one login.
        /// </summary>
        private readonly HttpClient m_Client = new HttpClient();
        /// <summary>
        /// Set by Login and always ending in '/', so relative paths append directly.
        /// </summary>
        private string m_BaseUrl;

        public bool SyncPleasant(IWin32Window owner, Guid startItemId, PleasantSyncProperties props)
        {
            IBaseItem startNode = DataAccessor.BaseItemGet(startItemId);
            List<CredSyncParameter> syncList = new List<CredSyncParameter>();
            // Errors from login, HTTP or JSON are reported here and end the sync before anything
            // in the folder changes.
            try
            {
                if (!Login(owner, props))
                    return false;
                PleasantFolder root = GetFolderTree();
                // The root folder itself never becomes a child folder. Its entries and sub folders
                // go straight below the start item.
                AddFolder(root, props, true, syncList);
            }
            catch (Exception ex)
            {
                MessagesAccessor.Messages.AddMessage(owner, MessageTypes.Error, Properties.Resources.SyncErrorReadingFromPleasant, ex);
                return false;
            }

            // A SyncType other than 0 asks the helper to resolve credentials externally. AddFolder
            // then leaves username, domain and password empty.
            SyncOptions options = new SyncOptions { DeleteOption = props.DeleteOption, ResolveCredExternal = props.SyncType != 0 };
            if (!CredSyncHelper.SyncSubObjectsInTransaction(owner, startNode, syncList, options, "Pleasant", Properties.Resources.SyncErrorReadingFromPleasant))
                return false;

            // LastSync is also stamped on the caller's object. The stored clone blanks CredPwd, so
            // a prompted password is not kept in the saved settings.
            props.LastSync = DateTime.UtcNow;
            PleasantSyncProperties stored = (PleasantSyncProperties)props.Clone();
            stored.CredPwd = string.Empty;
            DataAccessor.PropertiesSet(new PropertiesItemData { ItemId = startItemId, PropertiesId = PleasantPlugIn.PropertiesId_Sync, XmlData = SerializerFunctions.GetXmlStringForObject(typeof(PleasantSyncProperties), stored) });
            // The desktop tree is refreshed only outside silent mode.
            if (!ConfigDataAccessor.RunInSilentMode)
                DesktopAccessor.DesktopInterface.RefreshNodeChilds(startNode);
            return true;
        }

        /// <summary>Logs in with the folder's credentials item (asking for the password when it says so); false, reported, when that fails.</summary>
        public bool Login(IWin32Window owner, PleasantSyncProperties props)
        {
            CredentialsParameter cred = StandardItemHelper.GetCredentials(props.CredentialsId);
            // A missing URL or credentials item ends the login here with a reported error.
            if (string.IsNullOrEmpty(props.Url) || cred == null)
            {
                MessagesAccessor.Messages.AddMessage(owner, MessageTypes.Error, CloudAdminResources.Resources.Sync_SaveFailedTitle, CloudAdminResources.Resources.SyncErrorReadingCreds);
                return false;
            }
            if (cred.CredentialsProperties.AlwaysPromptForPassword)
            {
                // A password prompt is impossible in silent mode or without an owner window, so
                // this returns false without a message. Cancelling the dialog also returns false
                // without a message.
                if (ConfigDataAccessor.RunInSilentMode || owner == null)
                    return false;
                CloudAdminCommon.Dialogs.PasswordDialog dialog = new CloudAdminCommon.Dialogs.PasswordDialog(false);
                dialog.CustomTitle = string.Format(CloudAdminResources.Resources.SyncEnterPwdForCred, cred.BaseItem.Text);
                if (dialog.ShowDialog(owner) != DialogResult.OK)
                    return false;
                props.CredPwd = dialog.Password;
            }

            // For example, a Url of 'srv' becomes 'srv/', and the token request goes to
            // 'srv/OAuth2/Token'. A Url already ending in '/' is kept as it is.
            m_BaseUrl = props.Url.EndsWith("/") ? props.Url : props.Url + "/";
            // A prompted password is used as entered. Otherwise the stored password is turned into
            // clear text through vSecureIT2.
            string password = cred.CredentialsProperties.AlwaysPromptForPassword ? props.CredPwd : vSecureIT2.GetClearTextPassword(cred.CredentialsProperties.Password);
            FormUrlEncodedContent form = new FormUrlEncodedContent(new Dictionary<string, string>
            {
                { "grant_type", "password" },
                { "username", cred.CredentialsProperties.Username },
                { "password", password }
            });
            // A refused login is reported with LoginFailed. Exceptions from the request itself go
            // to the caller.
            HttpResponseMessage response = m_Client.PostAsync(m_BaseUrl + "OAuth2/Token", form).GetAwaiter().GetResult();
            if (!response.IsSuccessStatusCode)
            {
                MessagesAccessor.Messages.AddMessage(owner, MessageTypes.Error, Properties.Resources.SyncErrorReadingFromPleasant, Properties.Resources.LoginFailed);
                return false;
            }
            PleasantToken token = FromJson<PleasantToken>(response.Content.ReadAsStringAsync().GetAwaiter().GetResult());
            // Every later Get sends this bearer token. A second Login on the same instance
            // replaces it.
            m_Client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Bearer", token.AccessToken);
            return true;
        }

        /// <summary>The whole folder tree, entries without passwords.</summary>
        public PleasantFolder GetFolderTree()
        {
            return FromJson<PleasantFolder>(Get("api/v5/rest/folders"));
        }

        private string GetPassword(Guid entryId)
        {
            // The response body is a JSON string, hence FromJson<string>. The Guid appears in the
            // path in its default hyphenated form.
            return FromJson<string>(Get("api/v5/rest/entries/" + entryId + "/password"));
        }

        private void AddFolder(PleasantFolder folder, PleasantSyncProperties props, bool isRoot, List<CredSyncParameter> target)
        {
            // With no chosen folders, every folder counts as Checked. With a choice, a folder
            // missing from it is Unchecked: for example, {B: Checked} makes its sibling C
            // Unchecked, so C is skipped.
            CheckState state = CheckState.Checked;
            if (props.SyncFolderIds != null && props.SyncFolderIds.Count > 0 && !props.SyncFolderIds.TryGetValue(folder.Id, out state))
                state = CheckState.Unchecked;
            // The root is walked even when it is not chosen, because chosen folders sit below it.
            if (state == CheckState.Unchecked && !isRoot)
                return;

            List<CredSyncParameter> childs = target;
            // Unless FlatSync is set, each non-root folder becomes a credential folder keyed by
            // its server id, and its content goes into its own Childs. With FlatSync, everything
            // lands in one list below the start item.
            if (!isRoot && !props.FlatSync)
            {
                CredSyncParameter param = new CredSyncParameter { NodeTypeId = NodeTypeIds.FolderCredentials, ExternalIdentifier = folder.Id.ToString(), Name = folder.Name, Childs = new List<CredSyncParameter>() };
                target.Add(param);
                childs = param.Childs;
            }

            // Indeterminate folders add only the path. Their entries are left out, but their sub
            // folders are still walked.
            if (state == CheckState.Checked && folder.Credentials != null)
            {
                foreach (PleasantCredential entry in folder.Credentials)
                {
                    // A reference sync makes no password request per entry. Otherwise the server
                    // username is split into user and domain by the host helper, and each entry
                    // costs one extra GET.
                    bool reference = props.SyncType != 0;
                    childs.Add(new CredSyncParameter
                    {
                        NodeTypeId = NodeTypeIds.Credential,
                        ExternalIdentifier = entry.Id.ToString(),
                        Name = entry.Name,
                        Description = entry.Notes,
                        Username = reference ? string.Empty : CredSyncHelper.GetUsernameFromFieldUsername(entry.Username),
                        Domain = reference ? string.Empty : CredSyncHelper.GetDomainFromFieldUsername(entry.Username),
                        Password = vSecureIT2.SetClearTextPassword(reference ? string.Empty : GetPassword(entry.Id))
                    });
                }
            }

            // Children receive childs, which is this folder's own list, or the shared list for the
            // root or with FlatSync.
            if (folder.Children != null)
            {
                foreach (PleasantFolder child in folder.Children)
                    AddFolder(child, props, false, childs);
            }
        }

        private string Get(string path)
        {
            // The body is read before the status check so the exception can include it. For
            // example, a 401 on the folder request gives 'api/v5/rest/folders: 401 ' followed by
            // the body.
            HttpResponseMessage response = m_Client.GetAsync(m_BaseUrl + path).GetAwaiter().GetResult();
            string body = response.Content.ReadAsStringAsync().GetAwaiter().GetResult();
            if (!response.IsSuccessStatusCode)
                throw new HttpRequestException(path + ": " + (int)response.StatusCode + " " + body);
            return body;
        }

        private static T FromJson<T>(string json)
        {
            // The text is encoded as UTF-8 bytes for DataContractJsonSerializer.
            using (MemoryStream stream = new MemoryStream(Encoding.UTF8.GetBytes(json)))
                return (T)new DataContractJsonSerializer(typeof(T)).ReadObject(stream);
        }

        public void Dispose()
        {
            // Releases the HttpClient. Later requests on this instance throw
            // ObjectDisposedException.
            m_Client.Dispose();
        }
    }
}
