using System;
using System.IO;
using System.Linq;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using KeePassLib;
using KeePassLib.Keys;
using KeePassLib.Security;
using KeePassLib.Serialization;
using Xunit;

namespace CloudAdmin.Tests
{
    /// <summary>Issue 13: credential folders synced from KeePass and the password servers, through each plug-in's own sync.</summary>
    [Collection("DataAccessor")]
    public class PasswordSyncTests : IDisposable
    {
        readonly SyncTestEnvironment m_Env = new SyncTestEnvironment();

        public void Dispose()
        {
            m_Env.Dispose();
        }

        static CredentialsProperties Credential(Guid folder, string name)
        {
            return SyncTestEnvironment.GetProperties<CredentialsProperties>(SyncTestEnvironment.Child(folder, name).ItemId, NodeRolePropertyIds.CredentialProperties);
        }

        static string Password(CredentialsProperties props)
        {
            return prileno.vSIT2.vSecureIT2.GetClearTextPassword(props.Password);
        }

        [Fact]
        public void KeePassGroupsBecomeFoldersAChangedEntryUpdatesAndAWrongMasterKeyIsReported()
        {
            string file = Path.Combine(m_Env.Dir, "vault.kdbx");
            PwDatabase db = new PwDatabase();
            db.New(IOConnectionInfo.FromPath(file), Key("master"));
            PwGroup web = new PwGroup(true, true, "Web", PwIcon.Folder);
            db.RootGroup.AddGroup(web, true);
            PwEntry mail = AddEntry(web, "mail", "DOM\\bob", "p1");
            AddEntry(db.RootGroup, "router", "admin", "r1");
            db.Save(null);

            Guid master = SyncTestEnvironment.AddCredential("master", "master");
            Guid folder = SyncTestEnvironment.AddFolder(NodeTypeIds.FolderCredentials, "KeePass", PlugInKeePass.KeePassPlugIn.PropertiesId_Sync, new PlugInKeePass.DataObjects.KeePassSyncProperties { Filename = file, CredentialsId = master });
            Assert.Equal(1, PlugInAccessor.SyncSilent(folder, "KeePass", null));

            Guid webFolder = SyncTestEnvironment.Child(folder, "Web").ItemId;
            Assert.Equal("DOM", Credential(webFolder, "mail").Domain);
            Assert.Equal("p1", Password(Credential(webFolder, "mail")));
            Assert.Equal("admin", Credential(folder, "router").Username);

            mail.Strings.Set(PwDefs.PasswordField, new ProtectedString(true, "p2"));
            db.Save(null);
            db.Close();
            File.Delete(m_Env.OutputFile);
            Assert.Equal(1, PlugInAccessor.SyncSilent(folder, "KeePass", null));
            Assert.Equal("p2", Password(Credential(webFolder, "mail")));
            Assert.Contains("0 new, 1 changed, 0 deleted", m_Env.Output);

            SyncTestEnvironment.SetProperties(master, NodeRolePropertyIds.CredentialProperties, new CredentialsProperties { Username = "master", Password = prileno.vSIT2.vSecureIT2.SetClearTextPassword("wrong") });
            Assert.Equal(-100, PlugInAccessor.SyncSilent(folder, "KeePass", null));
            Assert.Contains("master key", m_Env.Output);
            Assert.NotNull(SyncTestEnvironment.Child(webFolder, "mail"));
        }

        static CompositeKey Key(string password)
        {
            CompositeKey key = new CompositeKey();
            key.AddUserKey(new KcpPassword(password));
            return key;
        }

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
            using (PasswordSafeServer.PsrServer server = new PasswordSafeServer.PsrServer())
            {
                server.AddUser("Vault", "sync", "s3");
                Guid record = server.AddContainer("Vault",
                    new PasswordSafeServer.ContainerField("Description", "db server", PasswordSafeServer.FieldType.Text),
                    new PasswordSafeServer.ContainerField("user", "sa", PasswordSafeServer.FieldType.Username),
                    new PasswordSafeServer.ContainerField("pwd", "pw1", PasswordSafeServer.FieldType.Password));
                Guid login = SyncTestEnvironment.AddCredential("sync", "s3");
                Guid folder = SyncTestEnvironment.AddFolder(NodeTypeIds.FolderCredentials, "Safe", NodeRolePropertyIds.Sync_CredFolder_PasswordSafe,
                    new PlugInPasswordSafe.DataObjects.PasswordSafeSyncProperties { HostIp = server.Address, CredentialsId = login, Database = "Vault", SyncType = 1 });

                Assert.Equal(1, PlugInAccessor.SyncSilent(folder, "PasswordSafe", null));
                IBaseItem item = SyncTestEnvironment.Child(folder, "db server");
                Assert.Equal(record.ToString(), item.ExternalId);
                Assert.Equal(string.Empty, Password(Credential(folder, "db server")));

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
            using (PleasantServer.PleasantPasswordServer server = new PleasantServer.PleasantPasswordServer())
            {
                server.AddUser("sync", "s3");
                Guid team = server.AddFolder(Guid.Empty, "Team");
                server.AddCredential(team, "switch", "CORP\\net", "sw1");
                Guid login = SyncTestEnvironment.AddCredential("sync", "s3");
                Guid folder = SyncTestEnvironment.AddFolder(NodeTypeIds.FolderCredentials, "Pleasant", PlugInPleasant.PleasantPlugIn.PropertiesId_Sync,
                    new PlugInPleasant.DataObjects.PleasantSyncProperties { Url = server.BaseUrl, CredentialsId = login });

                Assert.Equal(1, PlugInAccessor.SyncSilent(folder, "Pleasant", null));
                Guid teamFolder = SyncTestEnvironment.Child(folder, "Team").ItemId;
                Assert.Equal("sw1", Password(Credential(teamFolder, "switch")));
                Assert.Equal("net", Credential(teamFolder, "switch").Username);

                SyncTestEnvironment.SetProperties(login, NodeRolePropertyIds.CredentialProperties, new CredentialsProperties { Username = "sync", Password = prileno.vSIT2.vSecureIT2.SetClearTextPassword("wrong") });
                Assert.Equal(-100, PlugInAccessor.SyncSilent(folder, "Pleasant", null));
                Assert.Contains("login at the server failed", m_Env.Output);
                Assert.NotNull(SyncTestEnvironment.Child(teamFolder, "switch"));
            }
        }

        [Fact]
        public void TeamPasswordEntriesBecomeCredentialsAndAFailedLoginDeletesNothing()
        {
            using (TeamPasswordServer.TeamPasswordManagerServer server = new TeamPasswordServer.TeamPasswordManagerServer())
            {
                server.AddUser("sync", "s3");
                int project = server.AddProject("Infra");
                server.AddPassword(project, "firewall", "root", "fw1");
                PlugInTeamPassword.DataObjects.TeamPasswordSyncProperties props = new PlugInTeamPassword.DataObjects.TeamPasswordSyncProperties { Url = server.BaseUrl, Username = "sync", Password = prileno.vSIT2.vSecureIT2.SetClearTextPassword("s3") };
                Guid folder = SyncTestEnvironment.AddFolder(NodeTypeIds.FolderCredentials, "TPM", PlugInTeamPassword.TeamPasswordPlugIn.PropertiesId_Sync, props);

                Assert.Equal(1, PlugInAccessor.SyncSilent(folder, "TeamPassword", null));
                Guid infra = SyncTestEnvironment.Child(folder, "Infra").ItemId;
                Assert.Equal("fw1", Password(Credential(infra, "firewall")));

                props.Password = prileno.vSIT2.vSecureIT2.SetClearTextPassword("wrong");
                Assert.False(PlugInTeamPassword.Helper.TeamPasswordSync.SyncTeamPassword(null, folder, props));
                Assert.Contains("401", m_Env.Output);
                Assert.NotNull(SyncTestEnvironment.Child(infra, "firewall"));
            }
        }

        [Fact]
        public void KeyHubVaultsBecomeCredentialFoldersAndAFailedLoginDeletesNothing()
        {
            using (KeyHubServer.KeyHubVaultServer server = new KeyHubServer.KeyHubVaultServer())
            {
                server.SetClient("client", "secret");
                string me = server.AddAccount("jdoe");
                server.AddRecord(me, "mail", "jdoe", "m1");
                string ops = server.AddGroup("Ops", me);
                server.AddGroupRecord(ops, "backup", "CORP\\svc", "b1");
                TeldedexConfigDataAccessor.TeldedexSettings = new PlugInTeldedex.DataObjects.TeldedexSettings { HostIp = server.BaseUrl, ClientId = "client", ClientSecret = "secret" };
                PlugInTeldedex.DataObjects.TeldedexSyncProperties props = new PlugInTeldedex.DataObjects.TeldedexSyncProperties { FlatSync = false };
                Guid folder = SyncTestEnvironment.AddFolder(NodeTypeIds.FolderCredentials, "KeyHub", NodeRolePropertyIds.Sync_CredFolder_Teldedex, props);

                Assert.True(new PlugInTeldedex.Helper.TeldedexSync(null).SyncTeldedex(folder, props));
                Assert.Equal("m1", Password(Credential(SyncTestEnvironment.Child(folder, "Personal").ItemId, "mail")));
                Guid opsFolder = SyncTestEnvironment.Child(folder, "Ops").ItemId;
                Assert.Equal("svc", Credential(opsFolder, "backup").Username);

                TeldedexConfigDataAccessor.TeldedexSettings = new PlugInTeldedex.DataObjects.TeldedexSettings { HostIp = server.BaseUrl, ClientId = "client", ClientSecret = "wrong" };
                Assert.False(new PlugInTeldedex.Helper.TeldedexSync(null).SyncTeldedex(folder, props));
                Assert.Contains("invalid_client", m_Env.Output);
                Assert.NotNull(SyncTestEnvironment.Child(opsFolder, "backup"));
            }
        }
    }
}
