/*
 * Pulls password entries from a Password Safe server into a credential folder, and fetches one
 * entry's credentials on demand. SyncPasswordSafe checks the settings and resolves the login
 * credential, asking for its password if needed and writing it into props.CredPwd, where
 * GetPasswords reads it. It then merges the list from GetPasswords into the folder inside a data
 * transaction and saves the settings with a fresh LastSync. GetPasswords and
 * GetCredentialsFromPasswordSafe each log in, read containers, decrypt password items and log out.
 * The first reports failure by returning null; the second leaves Result at "?" and fills
 * ErrorMessage.
 */
using CloudAdminCommon.Helper;
using CommonHelper.Helper;
using PlugInPasswordSafe.DataObjects;
using PsrApi;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Forms;
using prileno.vSIT2;

namespace PlugInPasswordSafe.Helper
{
    public class PasswordSafeSync
    {
        /// <summary>
        /// Returns false before any data access if settings are incomplete, the login credential
        /// cannot be read, or a needed password prompt cannot be shown or is cancelled; returns
        /// true only after merge, save and refresh all finish.
        /// </summary>
        public static async Task<Boolean> SyncPasswordSafe(IWin32Window owner, Guid startItemId, DataObjects.PasswordSafeSyncProperties props)
        {
            #region Check props
            // SyncType and DeleteOption are not checked; their defaults are valid.
            if (string.IsNullOrEmpty(props.HostIp) || Guid.Empty.Equals(props.CredentialsId) || string.IsNullOrEmpty(props.Database))
            {
                CloudAdminAPI.Access.MessagesAccessor.Messages.AddMessage(owner, CloudAdminAPI.Access.MessageTypes.Error, Properties.Resources.OneOrMoreFieldsNotSpecified);
                return false;
            }
            #endregion
            #region Check cred
            CloudAdminCommon.DataObjects.CredentialsParameter credPara = CloudAdminCommon.Helper.StandardItemHelper.GetCredentials(props.CredentialsId);
            if (credPara == null)
            {
                CloudAdminAPI.Access.MessagesAccessor.Messages.AddMessage(owner, CloudAdminAPI.Access.MessageTypes.Error, CloudAdminResources.Resources.Sync_SaveFailedTitle, CloudAdminResources.Resources.SyncErrorReadingCreds);
                return false;
            }
            #endregion
            #region Check credpassword
            if (credPara.CredentialsProperties.AlwaysPromptForPassword)
            {
                // Silent runs and callers without an owner window, such as SyncSilent, cannot
                // prompt, so prompt-only credentials make the sync fail with no message.
                if (CloudAdminCommon.Access.ConfigDataAccessor.RunInSilentMode || owner == null)
                {
                    return false;
                }
                CloudAdminCommon.Dialogs.PasswordDialog pwdDialog = new CloudAdminCommon.Dialogs.PasswordDialog(false);
                pwdDialog.CustomTitle = string.Format(CloudAdminResources.Resources.SyncEnterPwdForCred, credPara.BaseItem.Text);
                if (pwdDialog.ShowDialog(owner) != DialogResult.OK)
                {
                    return false;
                }

                // Written into the caller's props object, because GetPasswords takes only props
                // and reads the login password from there.
                props.CredPwd = pwdDialog.Password;
            }
            #endregion
            #region Get synclist
            try
            {
                List<CredSyncParameter> syncList = await GetPasswords(props);

                // GetPasswords has already logged the error, so no message is added here and no
                // transaction is started.
                if (syncList == null)
                {
                    return false;
                }

                SyncOptions syncOpts = new SyncOptions();
                syncOpts.DeleteOption = props.DeleteOption;
                syncOpts.ImportOnly = false;
                // Matches the blanking in GetPasswords: with a nonzero SyncType the merged items
                // hold no secrets and must be resolved externally.
                syncOpts.ResolveCredExternal = props.SyncType != 0;
                CloudAdminAPI.Interfaces.IBaseItem startFolderBaseItem = CloudAdminCommon.Access.DataAccessor.BaseItemGet(startItemId);

                // The transaction wraps only the merge. An exception in this try block goes to the
                // catch, which calls EndTransaction(false).
                CloudAdminCommon.Access.DataAccessor.StartTransaction();
                Dictionary<Guid, string> oldCredPwds = null;
                CredSyncHelper.SyncSubObjects(owner, startFolderBaseItem, syncList, syncOpts, CredSyncColumns.GetSyncColumns(), ref oldCredPwds, "PasswordSafe");
                CloudAdminCommon.Access.DataAccessor.EndTransaction(true);

                // Set before the save so that the stored copy carries the time of this sync.
                props.LastSync = DateTime.UtcNow;

                #region Save properties
                CloudAdminAPI.DataObjects.PropertiesItemData propItem = new CloudAdminAPI.DataObjects.PropertiesItemData();
                propItem.ItemId = startItemId;
                // Stored under the folder's item id and the PasswordSafe property id. SyncSilent
                // and PlugInPasswordSafe.GetCredentials read these settings back.
                propItem.PropertiesId = CloudAdminAPI.BaseIds.NodeRolePropertyIds.Sync_CredFolder_PasswordSafe;

                // Cloned so the caller keeps the prompted password while the stored XML holds an
                // empty CredPwd.
                DataObjects.PasswordSafeSyncProperties storedProps = (DataObjects.PasswordSafeSyncProperties)props.Clone();
                storedProps.CredPwd = string.Empty;

                propItem.XmlData = SerializerFunctions.GetXmlStringForObject(typeof(DataObjects.PasswordSafeSyncProperties), storedProps);

                CloudAdminCommon.Access.DataAccessor.PropertiesSet(propItem);
                #endregion

                // No desktop tree to refresh in silent mode.
                if (!CloudAdminCommon.Access.ConfigDataAccessor.RunInSilentMode)
                {
                    CloudAdminAPI.Access.DesktopAccessor.DesktopInterface.RefreshNodeChilds(startFolderBaseItem);
                }
            }
            catch (Exception)
            {
                CloudAdminCommon.Access.DataAccessor.EndTransaction(false);
                return false;
            }
            #endregion
            return true;
        }

        /// <summary>
        /// Builds one CredSyncParameter per password container, keyed by the container Id as
        /// ExternalIdentifier. Any exception is logged with no owner and turned into a null return,
        /// so the caller needs no try of its own.
        /// </summary>
        private static async Task<List<CredSyncParameter>> GetPasswords(PasswordSafeSyncProperties props)
        {
            List<CredSyncParameter> syncList = new List<CredSyncParameter>();
            try
            {
                CloudAdminCommon.DataObjects.CredentialsParameter credPara = CloudAdminCommon.Helper.StandardItemHelper.GetCredentials(props.CredentialsId);
                if (credPara == null)
                {
                    throw new Exception(CloudAdminResources.Resources.SyncErrorReadingCreds);
                }

                PsrApi.PsrApi psr = new PsrApi.PsrApi(props.HostIp);

                // Uses the prompted password when the credential always prompts, otherwise the
                // clear text of the stored password.
                await psr.AuthenticationManager.Login(props.Database, credPara.CredentialsProperties.Username, credPara.CredentialsProperties.AlwaysPromptForPassword ? props.CredPwd : prileno.vSIT2.vSecureIT2.GetClearTextPassword(credPara.CredentialsProperties.Password));

                var containerManager = psr.ContainerManager;

                // The filter is fetched first because the container list call needs it.
                PsrApi.Data.PsrContainerListFilter containerListFilter = await containerManager.GetContainerListFilter(PsrApi.Data.Enums.PsrContainerType.Password, true);

                IEnumerable<PsrApi.Data.PsrContainer> passwordList = await containerManager.GetContainerList(PsrApi.Data.Enums.PsrContainerType.Password, containerListFilter);

                foreach (var entry in passwordList)
                {
                    CredSyncParameter param = new CredSyncParameter();
                    param.ExternalIdentifier = entry.Id.ToString();
                    param.NodeTypeId = CloudAdminAPI.BaseIds.NodeTypeIds.Credential;

                    // Description, domain and information fields are matched by their English or
                    // German item name, username and password by item type. When several items
                    // match, the last one wins. A field with no matching item stays unset.
                    foreach (var item in entry.Items)
                    {
                        if (item.Name == "Description" || item.Name == "Beschreibung")
                        {
                            param.Name = item.Value;
                        }
                        if (item.Name == "Domain" || item.Name == "Domäne")
                        {
                            param.Domain = item.Value;
                        }
                        if (item.ContainerItemType == PsrApi.Data.Enums.PsrContainerItemType.Username)
                        {
                            param.Username = item.Value;
                        }
                        if (item.Name == "Information" || item.Name == "Informationen")
                        {
                            param.Description = item.Value;
                        }
                        if (item.ContainerItemType == PsrApi.Data.Enums.PsrContainerItemType.Password)
                        {      
                            // Each password item needs its own decrypt call to the server. The
                            // clear text is then wrapped again with SetClearTextPassword before it
                            // is stored.
                            var pwd = await containerManager.DecryptContainerItem(item);
                            param.Password = prileno.vSIT2.vSecureIT2.SetClearTextPassword(pwd);
                        }
                    }

                    // Only name, description and external id survive here.
                    // GetCredentialsFromPasswordSafe later fetches the secrets live by that
                    // external id.
                    if (props.SyncType != 0)
                    {
                        param.Password = prileno.vSIT2.vSecureIT2.SetClearTextPassword(string.Empty);
                        param.Username = string.Empty;
                        param.Domain = string.Empty;
                    }

                    syncList.Add(param);                   
                }

                await psr.AuthenticationManager.Logout();
            }
            catch (Exception ex)
            {
                CloudAdminAPI.Access.MessagesAccessor.Messages.AddMessage(null, CloudAdminAPI.Access.MessageTypes.Exception, "Error reading from PasswordSafe", ex);
                return null;
            }

            return syncList;
        }

        /// <summary>
        /// Looks up one container by id, the ExternalIdentifier written during sync. A malformed id
        /// makes new Guid throw, and like any failure it ends in ErrorMessage with Result still
        /// "?".
        /// </summary>
        public static async Task<CredReturn> GetCredentialsFromPasswordSafe(DataObjects.PasswordSafeSyncProperties props, string id)
        {
            CredReturn ret = new CredReturn();
            ret.Result = "?";
            // Preset so that callers get a non-null CredProps even when the lookup fails.
            ret.CredProps = new CloudAdminCommon.DataObjects.CredentialsProperties();
            try
            {
                CloudAdminCommon.DataObjects.CredentialsParameter credPara = CloudAdminCommon.Helper.StandardItemHelper.GetCredentials(props.CredentialsId);
                if (credPara == null)
                {
                    throw new Exception(CloudAdminResources.Resources.SyncErrorReadingCreds);
                }

                PsrApi.PsrApi psr = new PsrApi.PsrApi(props.HostIp);

                await psr.AuthenticationManager.Login(props.Database, credPara.CredentialsProperties.Username, credPara.CredentialsProperties.AlwaysPromptForPassword ? props.CredPwd : prileno.vSIT2.vSecureIT2.GetClearTextPassword(credPara.CredentialsProperties.Password));

                var containerManager = psr.ContainerManager;

                PsrApi.Data.PsrContainer entry = await containerManager.GetContainer(new Guid(id));

                // Only domain, username and password are read here; name and description stay as
                // synced.
                foreach (var item in entry.Items)
                {
                    if (item.Name == "Domain" || item.Name == "Domäne")
                    {
                        ret.CredProps.Domain = item.Value;
                    }
                    if (item.ContainerItemType == PsrApi.Data.Enums.PsrContainerItemType.Username)
                    {
                        ret.CredProps.Username = item.Value;
                    }
                    if (item.ContainerItemType == PsrApi.Data.Enums.PsrContainerItemType.Password)
                    {
                        var pwd = await containerManager.DecryptContainerItem(item);
                        ret.CredProps.Password = prileno.vSIT2.vSecureIT2.SetClearTextPassword(pwd);
                    }
                }
                await psr.AuthenticationManager.Logout();
                // Set only after logout succeeds, so an exception during logout also leaves "?".
                ret.Result = "!";
            }
            catch (Exception ex)
            {
                ret.ErrorMessage = ex.Message;
            }

            return ret;
        }
    }
}
