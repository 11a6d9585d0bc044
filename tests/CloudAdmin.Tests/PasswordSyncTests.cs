/*
 * Tests the sync of credential folders from a KeePass file and from several password servers. Each
 * test creates a credential folder through Start and stores the sync properties on it, then runs a
 * first sync through the folder's page with SyncFromPage. It then checks the stored credentials
 * and the tree and, where offered, runs ProgramUi.SyncSilent as the command line. A command-line
 * run reports its counts in the output, and a failed login returns -100 while leaving earlier
 * results in place. Each server object sits in a using block, so it is disposed when its test
 * ends.
 */
using System;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CloudAdminUI.Dialogs;
using KeePassLib;
using KeePassLib.Keys;
using KeePassLib.Security;
using KeePassLib.Serialization;
using Xunit;

namespace CloudAdmin.Tests
{
    /// <summary>
    /// Credential folders synced from KeePass and the password servers, started on the folder's
    /// page in the running program (the page's sync button stops at the licence check; the test runs the
    /// step behind it with the page's values) and from the command line where the plug-in offers it.
    /// </summary>
    [Collection("DataAccessor")]
    public class PasswordSyncTests
    {
        /// <summary>
        /// Finds the child of that name under the folder and reads its stored credential
        /// properties.
        /// </summary>
        static CredentialsProperties Credential(Guid folder, string name)
        {
            return SyncTestEnvironment.GetProperties<CredentialsProperties>(SyncTestEnvironment.Child(folder, name).ItemId, NodeRolePropertyIds.CredentialProperties);
        }

        /// <summary>
        /// Returns the clear text of a stored password, so tests can compare it with plain strings.
        /// </summary>
        static string Password(CredentialsProperties props)
        {
            return prileno.vSIT2.vSecureIT2.GetClearTextPassword(props.Password);
        }

        /// <summary>
        /// Looks the node up by item id rather than by text, so equal names elsewhere in the tree
        /// do not matter.
        /// </summary>
        static bool InTree(MainFormHarness h, Guid folder, string name)
        {
            Guid id = SyncTestEnvironment.Child(folder, name).ItemId;
            return h.Run(() => ProgramUi.Find(h.Form.NavigationTree.Nodes, id) != null);
        }

        /// <summary>
        /// The folder is created in the setup delegate so it exists before the form starts. The id
        /// goes through a local because an out parameter cannot be captured in a lambda.
        /// </summary>
        static MainFormHarness Start(string name, out Guid folder)
        {
            Guid id = Guid.Empty;
            MainFormHarness h = new MainFormHarness(() => id = ProgramUi.AddFolder(NodeTypeIds.FolderCredentials, name, Guid.Empty));
            folder = id;
            return h;
        }

        /// <summary>Opens the folder's properties, shows the page and presses its sync button (refused at the
        /// licence check); then <paramref name="sync"/>, the step behind the check, runs with the page. Its result.</summary>
        static bool SyncFromPage<TPage>(MainFormHarness h, Guid folder, Guid propertiesId, Func<TPage, bool> sync) where TPage : System.Windows.Forms.Control
        {
            // Open, show the page, press its sync button, run the step with the page, then close
            // the dialog without saving.
            CustomPropertiesDialog dialog = ProgramUi.OpenProperties(h, folder);
            TPage page = ProgramUi.ShowPage<TPage>(h, dialog, propertiesId);
            ProgramUi.PressSync(h, page);
            bool synced = h.Run(() => sync(page));
            ProgramUi.Close(h, dialog, false);
            return synced;
        }

        [Fact]
        public void KeePassGroupsBecomeFoldersAChangedEntryUpdatesAndAWrongMasterKeyIsReported()
        {
            using (MainFormHarness h = Start("KeePass", out Guid folder))
            {
                // The vault is written into the harness's own directory.
                string file = Path.Combine(h.Dir, "vault.kdbx");
                PwDatabase db = new PwDatabase();
                // The file's master key is the password of the credential added next, which
                // SetMasterPassword and CredentialsId point the sync at.
                db.New(IOConnectionInfo.FromPath(file), Key("master"));
                PwGroup web = new PwGroup(true, true, "Web", PwIcon.Folder);
                db.RootGroup.AddGroup(web, true);
                // The user "DOM\\bob" is split on sync, and the domain DOM is asserted below.
                PwEntry mail = AddEntry(web, "mail", "DOM\\bob", "p1");
                AddEntry(db.RootGroup, "router", "admin", "r1");
                db.Save(null);
                Guid master = SyncTestEnvironment.AddCredential("master", "master");
                SyncTestEnvironment.SetProperties(folder, PlugInKeePass.KeePassPlugIn.PropertiesId_Sync, new PlugInKeePass.DataObjects.KeePassSyncProperties { Filename = file, SetMasterPassword = true, CredentialsId = master });

                Assert.True(SyncFromPage<PlugInKeePass.Controls.FolderSyncKeePass>(h, folder, PlugInKeePass.KeePassPlugIn.PropertiesId_Sync,
                    page => PlugInKeePass.Helper.KeePassSync.SyncKeePass(page, page.BaseItem.ItemId, (PlugInKeePass.DataObjects.KeePassSyncProperties)page.Properties)));
                // KeePass groups become subfolders, and root-level entries such as router stay
                // directly in the folder.
                Guid webFolder = SyncTestEnvironment.Child(folder, "Web").ItemId;
                Assert.Equal("DOM", Credential(webFolder, "mail").Domain);
                Assert.Equal("p1", Password(Credential(webFolder, "mail")));
                Assert.Equal("admin", Credential(folder, "router").Username);
                Assert.True(InTree(h, webFolder, "mail"));

                // the command line
                mail.Strings.Set(PwDefs.PasswordField, new ProtectedString(true, "p2"));
                db.Save(null);
                db.Close();
                // Success returns 1, and the output counts one changed entry.
                Assert.Equal(1, ProgramUi.SyncSilent(h, folder, "KeePass", null, out string output));
                Assert.Equal("p2", Password(Credential(webFolder, "mail")));
                Assert.Contains("0 new, 1 changed, 0 deleted", output);

                // The master credential gets a wrong password. The sync then returns -100, names
                // the master key in its output, and leaves the existing credential in place.
                SyncTestEnvironment.SetProperties(master, NodeRolePropertyIds.CredentialProperties, new CredentialsProperties { Username = "master", Password = prileno.vSIT2.vSecureIT2.SetClearTextPassword("wrong") });
                Assert.Equal(-100, ProgramUi.SyncSilent(h, folder, "KeePass", null, out output));
                Assert.Contains("master key", output);
                Assert.NotNull(SyncTestEnvironment.Child(webFolder, "mail"));
            }
        }

        /// <summary>
        /// A composite key made only of a password, with no key file or user account part.
        /// </summary>
        static CompositeKey Key(string password)
        {
            CompositeKey key = new CompositeKey();
            key.AddUserKey(new KcpPassword(password));
            return key;
        }

        /// <summary>
        /// Title and user name are stored unprotected, while the password is a protected string.
        /// </summary>
        static PwEntry AddEntry(PwGroup group, string title, string user, string password)
        {
            PwEntry entry = new PwEntry(true, true);
            entry.Strings.Set(PwDefs.TitleField, new ProtectedString(false, title));
            entry.Strings.Set(PwDefs.UserNameField, new ProtectedString(false, user));
            entry.Strings.Set(PwDefs.PasswordField, new ProtectedString(true, password));
            group.AddEntry(entry, true);
            return entry;
        }

        [Fact]
        public void PasswordSafeRecordsBecomeCredentialsAndAConnectionResolvesAReferenceFromTheServer()
        {
            using (MainFormHarness h = Start("Safe", out Guid folder))
            using (PasswordSafeServer.PsrServer server = new PasswordSafeServer.PsrServer())
            {
                // The server user's name and password are those of the login credential added
                // below.
                server.AddUser("Vault", "sync", "s3");
                // The returned record id must come back as the synced credential's ExternalId.
                Guid record = server.AddContainer("Vault",
                    new PasswordSafeServer.ContainerField("Description", "db server", PasswordSafeServer.FieldType.Text),
                    new PasswordSafeServer.ContainerField("user", "sa", PasswordSafeServer.FieldType.Username),
                    new PasswordSafeServer.ContainerField("pwd", "pw1", PasswordSafeServer.FieldType.Password));
                Guid login = SyncTestEnvironment.AddCredential("sync", "s3");
                SyncTestEnvironment.SetProperties(folder, NodeRolePropertyIds.Sync_CredFolder_PasswordSafe,
                    new PlugInPasswordSafe.DataObjects.PasswordSafeSyncProperties { HostIp = server.Address, CredentialsId = login, Database = "Vault", SyncType = 1 });

                // the button's handler awaits the sync on the UI thread
                Task<bool> synced = null;
                Assert.True(SyncFromPage<PlugInPasswordSafe.Controls.FolderSyncPasswordSafe>(h, folder, NodeRolePropertyIds.Sync_CredFolder_PasswordSafe, page =>
                {
                    synced = PlugInPasswordSafe.Helper.PasswordSafeSync.SyncPasswordSafe(page, page.BaseItem.ItemId, (PlugInPasswordSafe.DataObjects.PasswordSafeSyncProperties)page.Properties);
                    return true;
                }));
                Assert.True(h.WaitUntil(() => synced.IsCompleted) && synced.Result);
                IBaseItem item = SyncTestEnvironment.Child(folder, "db server");
                Assert.Equal(record.ToString(), item.ExternalId);
                // The synced credential keeps an empty password locally; the connection below gets
                // the values from the server through the reference.
                Assert.Equal(string.Empty, Password(Credential(folder, "db server")));
                Assert.True(InTree(h, folder, "db server"));

                // the command line
                server.AddContainer("Vault", new PasswordSafeServer.ContainerField("Description", "web server", PasswordSafeServer.FieldType.Text));
                Assert.Equal(1, ProgramUi.SyncSilent(h, folder, "PasswordSafe", null, out string output));
                Assert.Contains("1 new, 0 changed, 0 deleted", output);

                // a connection with the reference as its credentials fetches it from the server
                Guid connection = SyncTestEnvironment.AddItem("db", DataAccessor.GetRootItem(NodeTypeIds.FolderConnections).ItemId, NodeTypeIds.Connection);
                SyncTestEnvironment.SetProperties(connection, NodeRolePropertyIds.CredAssignment, new AssignedCredentialsProperties { CredentialsId = item.ItemId });
                CredentialsParameter reference = CloudAdminCommon.Helper.StandardItemHelper.GetConnection(connection).CredentialsParameter;
                Assert.Equal("sa", reference.CredentialsProperties.Username);
                Assert.Equal("pw1", Password(reference.CredentialsProperties));
            }
        }

        [Fact]
        public void PleasantEntriesBecomeCredentialsAndAFailedLoginDeletesNothing()
        {
            using (MainFormHarness h = Start("Pleasant", out Guid folder))
            using (PleasantServer.PleasantPasswordServer server = new PleasantServer.PleasantPasswordServer())
            {
                server.AddUser("sync", "s3");
                Guid team = server.AddFolder(Guid.Empty, "Team");
                // The user "CORP\\net" is synced as user name net.
                server.AddCredential(team, "switch", "CORP\\net", "sw1");
                Guid login = SyncTestEnvironment.AddCredential("sync", "s3");
                SyncTestEnvironment.SetProperties(folder, PlugInPleasant.PleasantPlugIn.PropertiesId_Sync, new PlugInPleasant.DataObjects.PleasantSyncProperties { Url = server.BaseUrl, CredentialsId = login });

                Assert.True(SyncFromPage<PlugInPleasant.Controls.FolderSyncPleasant>(h, folder, PlugInPleasant.PleasantPlugIn.PropertiesId_Sync, page =>
                {
                    // The PleasantSync instance is disposed right after the sync returns.
                    using (PlugInPleasant.Helper.PleasantSync sync = new PlugInPleasant.Helper.PleasantSync())
                        return sync.SyncPleasant(page, page.BaseItem.ItemId, (PlugInPleasant.DataObjects.PleasantSyncProperties)page.Properties);
                }));
                Guid teamFolder = SyncTestEnvironment.Child(folder, "Team").ItemId;
                Assert.Equal("sw1", Password(Credential(teamFolder, "switch")));
                Assert.Equal("net", Credential(teamFolder, "switch").Username);
                Assert.True(InTree(h, teamFolder, "switch"));

                // the command line
                SyncTestEnvironment.SetProperties(login, NodeRolePropertyIds.CredentialProperties, new CredentialsProperties { Username = "sync", Password = prileno.vSIT2.vSecureIT2.SetClearTextPassword("wrong") });
                Assert.Equal(-100, ProgramUi.SyncSilent(h, folder, "Pleasant", null, out string output));
                Assert.Contains("login at the server failed", output);
                Assert.NotNull(SyncTestEnvironment.Child(teamFolder, "switch"));
            }
        }

        [Fact]
        public void TeamPasswordEntriesBecomeCredentialsAndAFailedLoginDeletesNothing()
        {
            using (MainFormHarness h = Start("TPM", out Guid folder))
            using (TeamPasswordServer.TeamPasswordManagerServer server = new TeamPasswordServer.TeamPasswordManagerServer())
            {
                server.AddUser("sync", "s3");
                int project = server.AddProject("Infra");
                server.AddPassword(project, "firewall", "root", "fw1");
                // These properties carry the user name and password themselves instead of a
                // credential id. The same object is later changed and stored again with a wrong
                // password.
                PlugInTeamPassword.DataObjects.TeamPasswordSyncProperties props = new PlugInTeamPassword.DataObjects.TeamPasswordSyncProperties { Url = server.BaseUrl, Username = "sync", Password = prileno.vSIT2.vSecureIT2.SetClearTextPassword("s3") };
                SyncTestEnvironment.SetProperties(folder, PlugInTeamPassword.TeamPasswordPlugIn.PropertiesId_Sync, props);

                Assert.True(SyncFromPage<PlugInTeamPassword.Controls.FolderSyncTeamPassword>(h, folder, PlugInTeamPassword.TeamPasswordPlugIn.PropertiesId_Sync,
                    page => PlugInTeamPassword.Helper.TeamPasswordSync.SyncTeamPassword(page, page.BaseItem.ItemId, (PlugInTeamPassword.DataObjects.TeamPasswordSyncProperties)page.Properties)));
                Guid infra = SyncTestEnvironment.Child(folder, "Infra").ItemId;
                Assert.Equal("fw1", Password(Credential(infra, "firewall")));
                Assert.True(InTree(h, infra, "firewall"));

                // the command line
                props.Password = prileno.vSIT2.vSecureIT2.SetClearTextPassword("wrong");
                SyncTestEnvironment.SetProperties(folder, PlugInTeamPassword.TeamPasswordPlugIn.PropertiesId_Sync, props);
                Assert.Equal(-100, ProgramUi.SyncSilent(h, folder, "TeamPassword", null, out string output));
                // The failed login surfaces as HTTP status 401 in the output.
                Assert.Contains("401", output);
                Assert.NotNull(SyncTestEnvironment.Child(infra, "firewall"));
            }
        }

        [Fact]
        public void SavingTheFoldersPropertiesKeepsTheLastSyncOfEachSyncPage()
        {
            using (MainFormHarness h = Start("Synced", out Guid folder))
            {
                // A fixed time, so each page's saved LastSync can be compared exactly.
                DateTime synced = new DateTime(2024, 5, 1, 8, 30, 0);
                Guid login = SyncTestEnvironment.AddCredential("sync", "s3");
                // One entry per sync page, keyed by its properties id, each with LastSync set.
                var stored = new System.Collections.Generic.Dictionary<Guid, object>
                {
                    { PlugInKeePass.KeePassPlugIn.PropertiesId_Sync, new PlugInKeePass.DataObjects.KeePassSyncProperties { Filename = "vault.kdbx", LastSync = synced } },
                    { NodeRolePropertyIds.Sync_CredFolder_PasswordSafe, new PlugInPasswordSafe.DataObjects.PasswordSafeSyncProperties { HostIp = "safe:11016", CredentialsId = login, LastSync = synced } },
                    { PlugInPleasant.PleasantPlugIn.PropertiesId_Sync, new PlugInPleasant.DataObjects.PleasantSyncProperties { Url = "https://pleasant/", CredentialsId = login, LastSync = synced } },
                    { PlugInTeamPassword.TeamPasswordPlugIn.PropertiesId_Sync, new PlugInTeamPassword.DataObjects.TeamPasswordSyncProperties { Url = "https://tpm/", LastSync = synced } },
                    { NodeRolePropertyIds.Sync_CredFolder_Teldedex, new PlugInTeldedex.DataObjects.TeldedexSyncProperties { LastSync = synced } },
                };
                foreach (var props in stored)
                    SyncTestEnvironment.SetProperties(folder, props.Key, props.Value);

                // each page is shown, its values go back to the dialog, OK saves them
                CustomPropertiesDialog dialog = ProgramUi.OpenProperties(h, folder);
                // Only showing each page matters here, so the page type is given as plain Control.
                foreach (Guid id in stored.Keys)
                    ProgramUi.ShowPage<System.Windows.Forms.Control>(h, dialog, id);
                // True closes the dialog with saving.
                ProgramUi.Close(h, dialog, true);
                foreach (var props in stored)
                {
                    // The stored XML is read back into the page's type, and LastSync is fetched as
                    // a public field by reflection.
                    object saved = CommonHelper.Helper.SerializerFunctions.GetObjectFromXmlString(props.Value.GetType(), DataAccessor.PropertiesGet(folder, NodeTypeIds.FolderCredentials, props.Key));
                    Assert.Equal(synced, (DateTime)props.Value.GetType().GetField("LastSync").GetValue(saved));
                }
            }
        }

        [Fact]
        public void KeyHubVaultsBecomeCredentialFoldersAndAFailedLoginIsReportedAndDeletesNothing()
        {
            using (MainFormHarness h = Start("KeyHub", out Guid folder))
            using (KeyHubServer.KeyHubVaultServer server = new KeyHubServer.KeyHubVaultServer())
            {
                // The client id and secret are set on the server and later in the global
                // TeldedexSettings, not in the folder's properties.
                server.SetClient("client", "secret");
                string me = server.AddAccount("jdoe");
                server.AddRecord(me, "mail", "jdoe", "m1");
                string ops = server.AddGroup("Ops", me);
                server.AddGroupRecord(ops, "backup", "CORP\\svc", "b1");
                TeldedexConfigDataAccessor.TeldedexSettings = new PlugInTeldedex.DataObjects.TeldedexSettings { HostIp = server.BaseUrl, ClientId = "client", ClientSecret = "secret" };
                // With FlatSync false, each vault becomes its own subfolder: the account's own
                // records land in Personal and the group's in Ops.
                SyncTestEnvironment.SetProperties(folder, NodeRolePropertyIds.Sync_CredFolder_Teldedex, new PlugInTeldedex.DataObjects.TeldedexSyncProperties { FlatSync = false });
                // One sync step, reused for the successful run and the failing run.
                Func<PlugInTeldedex.Controls.FolderSyncTeldedexControl, bool> sync =
                    page => new PlugInTeldedex.Helper.TeldedexSync(page).SyncTeldedex(page.BaseItem.ItemId, (PlugInTeldedex.DataObjects.TeldedexSyncProperties)page.Properties);

                Assert.True(SyncFromPage(h, folder, NodeRolePropertyIds.Sync_CredFolder_Teldedex, sync));
                Assert.Equal("m1", Password(Credential(SyncTestEnvironment.Child(folder, "Personal").ItemId, "mail")));
                Guid opsFolder = SyncTestEnvironment.Child(folder, "Ops").ItemId;
                Assert.Equal("svc", Credential(opsFolder, "backup").Username);
                Assert.True(InTree(h, opsFolder, "backup"));

                // A wrong client secret makes the page sync return false. It shows a message under
                // the program's full name, answered beforehand, and records an error mentioning
                // invalid_client.
                TeldedexConfigDataAccessor.TeldedexSettings = new PlugInTeldedex.DataObjects.TeldedexSettings { HostIp = server.BaseUrl, ClientId = "client", ClientSecret = "wrong" };
                h.Answer(ProgramName.Fullname, "OK");
                Assert.False(SyncFromPage(h, folder, NodeRolePropertyIds.Sync_CredFolder_Teldedex, sync));
                Assert.True(h.Answered);
                Assert.Contains(h.Messages, cp => cp.MessageType == CloudAdminAPI.Access.MessageTypes.Error && cp.ToString().Contains("invalid_client"));
                // The failed run leaves the credentials synced earlier in place.
                Assert.NotNull(SyncTestEnvironment.Child(opsFolder, "backup"));
            }
        }
    }
}
