/*
 * Reads a KeePass file with a composite key and turns its groups and entries into a tree of
 * CredSyncParameter nodes, which CredSyncHelper applies under the start node in one transaction.
 * SyncKeePass builds the key and opens the database, and AddGroup walks it recursively into a
 * list. Only after a successful sync are LastSync and the settings stored, using a copy without
 * the prompted password.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using CloudAdminAPI.Access;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Helper;
using CommonHelper.Helper;
using KeePassLib;
using KeePassLib.Keys;
using KeePassLib.Serialization;
using PlugInKeePass.DataObjects;
using prileno.vSIT2;

namespace PlugInKeePass.Helper
{
    /// <summary>
    /// Syncs a credential folder from a KeePass file: its groups become credential folders (all
    /// entries land in the start folder with FlatSync), its entries credentials; the recycle bin
    /// is left out. Matched by the KeePass UUIDs.
    /// </summary>
    public static class KeePassSync
    {
        /// <summary>
        /// Returns true only when the sync succeeds and the settings are stored. A missing file,
        /// unreadable credentials, a wrong key, a read error or a failed transaction each add an
        /// error message and return false, while a declined or impossible password prompt returns
        /// false with no message.
        /// </summary>
        public static bool SyncKeePass(IWin32Window owner, Guid startItemId, KeePassSyncProperties props)
        {
            IBaseItem startNode = DataAccessor.BaseItemGet(startItemId);
            MessagesAccessor.Messages.AddMessage(owner, MessageTypes.Info, string.Empty, string.Format(Properties.Resources.SyncKeePassStart, startNode.Text), false);
            if (!File.Exists(props.Filename))
            {
                MessagesAccessor.Messages.AddMessage(owner, MessageTypes.Error, Properties.Resources.FileNotFound);
                return false;
            }

            // The master password is added before the try block, and the key file and Windows
            // account inside it, so exceptions from those two parts are reported as read errors.
            CompositeKey key = new CompositeKey();
            if (props.SetMasterPassword)
            {
                CredentialsParameter cred = StandardItemHelper.GetCredentials(props.CredentialsId);
                if (cred == null)
                {
                    MessagesAccessor.Messages.AddMessage(owner, MessageTypes.Error, CloudAdminResources.Resources.Sync_SaveFailedTitle, CloudAdminResources.Resources.SyncErrorReadingCreds);
                    return false;
                }
                if (cred.CredentialsProperties.AlwaysPromptForPassword)
                {
                    // In silent mode, or with no owner window, no prompt can be shown, so the sync
                    // stops.
                    if (ConfigDataAccessor.RunInSilentMode || owner == null)
                        return false;
                    CloudAdminCommon.Dialogs.PasswordDialog dialog = new CloudAdminCommon.Dialogs.PasswordDialog(false);
                    dialog.CustomTitle = string.Format(CloudAdminResources.Resources.SyncEnterPwdForCred, cred.BaseItem.Text);
                    if (dialog.ShowDialog(owner) != DialogResult.OK)
                        return false;
                    // The prompted password stays on the caller's props object. The copy that is
                    // stored clears it below.
                    props.CredPwd = dialog.Password;
                }
                // The key uses the prompted password when prompting is required, and otherwise the
                // decrypted stored password.
                key.AddUserKey(new KcpPassword(cred.CredentialsProperties.AlwaysPromptForPassword ? props.CredPwd : vSecureIT2.GetClearTextPassword(cred.CredentialsProperties.Password)));
            }

            PwDatabase database = new PwDatabase();
            List<CredSyncParameter> syncList = new List<CredSyncParameter>();
            try
            {
                if (props.UseKeyFile)
                    key.AddUserKey(new KcpKeyFile(props.KeyFile));
                if (props.UseWindowsAccount)
                    key.AddUserKey(new KcpUserAccount());
                database.Open(IOConnectionInfo.FromPath(props.Filename), key, null);
                // The walk starts at the root group, so root entries go straight into the start
                // node's list.
                AddGroup(database, database.RootGroup, props, syncList);
            }
            catch (InvalidCompositeKeyException)
            {
                MessagesAccessor.Messages.AddMessage(owner, MessageTypes.Error, Properties.Resources.ErrorReadingKeePass, Properties.Resources.WrongMasterKey);
                return false;
            }
            catch (Exception ex)
            {
                MessagesAccessor.Messages.AddMessage(owner, MessageTypes.Error, Properties.Resources.ErrorReadingKeePass, ex);
                return false;
            }
            finally
            {
                // Closing in finally runs on success and on both failure returns, so the file is
                // released before the sync step or the error return.
                database.Close();
            }

            // A nonzero SyncType makes AddGroup leave out user name, domain and password, and
            // ResolveCredExternal is set in the same case.
            SyncOptions options = new SyncOptions { DeleteOption = props.DeleteOption, ResolveCredExternal = props.SyncType != 0 };
            if (!CredSyncHelper.SyncSubObjectsInTransaction(owner, startNode, syncList, options, "KeePass", Properties.Resources.ErrorReadingKeePass))
                return false;

            // LastSync is set only after the transaction succeeds, so a failed sync leaves the
            // stored time unchanged.
            props.LastSync = DateTime.UtcNow;
            // MemberwiseClone copies every field, so clearing CredPwd on the clone leaves props
            // untouched.
            KeePassSyncProperties stored = (KeePassSyncProperties)props.Clone();
            stored.CredPwd = string.Empty;
            DataAccessor.PropertiesSet(new PropertiesItemData { ItemId = startItemId, PropertiesId = KeePassPlugIn.PropertiesId_Sync, XmlData = SerializerFunctions.GetXmlStringForObject(typeof(KeePassSyncProperties), stored) });
            // The tree is refreshed only when a UI is running.
            if (!ConfigDataAccessor.RunInSilentMode)
                DesktopAccessor.DesktopInterface.RefreshNodeChilds(startNode);
            return true;
        }

        /// <summary>
        /// target is the child list of the current level, which is either the start list or a
        /// folder's Childs list.
        /// </summary>
        private static void AddGroup(PwDatabase database, PwGroup group, KeePassSyncProperties props, List<CredSyncParameter> target)
        {
            foreach (PwEntry entry in group.Entries)
            {
                string username = entry.Strings.ReadSafe(PwDefs.UserNameField);
                // The same flag controls the external-resolve option in SyncKeePass, so in that
                // mode an entry carries only its id, title and notes.
                bool reference = props.SyncType != 0;
                target.Add(new CredSyncParameter
                {
                    NodeTypeId = NodeTypeIds.Credential,
                    ExternalIdentifier = entry.Uuid.ToHexString(),
                    Name = entry.Strings.ReadSafe(PwDefs.TitleField),
                    Description = entry.Strings.ReadSafe(PwDefs.NotesField),
                    Username = reference ? string.Empty : CredSyncHelper.GetUsernameFromFieldUsername(username),
                    Domain = reference ? string.Empty : CredSyncHelper.GetDomainFromFieldUsername(username),
                    Password = vSecureIT2.SetClearTextPassword(reference ? string.Empty : entry.Strings.ReadSafe(PwDefs.PasswordField))
                });
            }

            foreach (PwGroup child in group.Groups)
            {
                // The recycle bin is skipped, along with its whole subtree, only when the database
                // has the bin enabled.
                if (database.RecycleBinEnabled && child.Uuid.Equals(database.RecycleBinUuid))
                    continue;
                // With FlatSync, the entries of the child group are appended to the same target
                // and no folder node is made, so every entry ends up at the start level.
                if (props.FlatSync)
                {
                    AddGroup(database, child, props, target);
                    continue;
                }
                // The group UUID in hex is the folder's external id, so a later sync matches the
                // same folder even if the group was renamed.
                CredSyncParameter folder = new CredSyncParameter { NodeTypeId = NodeTypeIds.FolderCredentials, ExternalIdentifier = child.Uuid.ToHexString(), Name = child.Name, Description = child.Notes, Childs = new List<CredSyncParameter>() };
                target.Add(folder);
                AddGroup(database, child, props, folder.Childs);
            }
        }
    }
}
