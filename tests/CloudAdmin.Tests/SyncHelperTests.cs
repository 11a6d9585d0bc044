using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using CloudAdminAPI.Access;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Helper;
using CommonHelper.Helper;
using PlugInSync.DataObjects;
using Xunit;

namespace CloudAdmin.Tests
{
    /// <summary>A data file with the silent-mode output the sync jobs write their result to, for the sync tests.</summary>
    public class SyncTestEnvironment : IDisposable
    {
        public readonly string Dir = Path.Combine(Path.GetTempPath(), "SyncTests-" + Guid.NewGuid());
        public readonly string OutputFile;

        public SyncTestEnvironment()
        {
            Directory.CreateDirectory(Dir);
            OutputFile = Path.Combine(Dir, "sync.log");
            DataAccessor.Offline = false;
            DataAccessor.EnvironmentFile = Path.Combine(Dir, "data.xml");
            Assert.True(DataAccessor.Initialize());
            MessagesAccessor.Messages = new MessageHandler();
            ConfigDataAccessor.RunInSilentMode = true;
            ConfigDataAccessor.SilentModeOutputFile = OutputFile;
            PlugInAccessor.Initialize(AppDomain.CurrentDomain.BaseDirectory);
        }

        public void Dispose()
        {
            ConfigDataAccessor.RunInSilentMode = false;
            ConfigDataAccessor.SilentModeOutputFile = null;
            Directory.Delete(Dir, true);
        }

        public string Output => File.Exists(OutputFile) ? File.ReadAllText(OutputFile) : string.Empty;

        public static Guid AddItem(string text, Guid parentId, Guid nodeTypeId)
        {
            BaseItem item = new BaseItem { ItemId = Guid.NewGuid(), ParentItemId = parentId, NodeTypeId = nodeTypeId, Text = text };
            DataAccessor.BaseItemSet(item);
            return item.ItemId;
        }

        public static Guid AddFolder(Guid rootTypeId, string name, Guid propertiesId, object props)
        {
            Guid folder = AddItem(name, DataAccessor.GetRootItem(rootTypeId).ItemId, rootTypeId);
            SetProperties(folder, propertiesId, props);
            return folder;
        }

        public static Guid AddCredential(string username, string password)
        {
            Guid id = AddItem(username, DataAccessor.GetRootItem(NodeTypeIds.FolderCredentials).ItemId, NodeTypeIds.Credential);
            SetProperties(id, NodeRolePropertyIds.CredentialProperties, new CredentialsProperties { Username = username, Password = prileno.vSIT2.vSecureIT2.SetClearTextPassword(password) });
            return id;
        }

        public static void SetProperties(Guid itemId, Guid propertiesId, object props)
        {
            DataAccessor.PropertiesSet(new PropertiesItemData { ItemId = itemId, PropertiesId = propertiesId, XmlData = SerializerFunctions.GetXmlStringForObject(props.GetType(), props) });
        }

        public static T GetProperties<T>(Guid itemId, Guid propertiesId)
        {
            return (T)SerializerFunctions.GetObjectFromXmlString(typeof(T), DataAccessor.PropertiesGet(itemId, DataAccessor.BaseItemGet(itemId).NodeTypeId, propertiesId));
        }

        public static IBaseItem Child(Guid parentId, string text)
        {
            return DataAccessor.BaseItemGetChilds(parentId).Find(cp => cp.Text == text);
        }
    }

    /// <summary>Issue 12: folders synced from a CSV file and from Active Directory, through the plug-in's silent sync.</summary>
    [Collection("DataAccessor")]
    public class SyncHelperTests : IDisposable
    {
        readonly SyncTestEnvironment m_Env = new SyncTestEnvironment();

        public void Dispose()
        {
            m_Env.Dispose();
        }

        [Theory]
        [InlineData("Delete")]
        [InlineData("ShowDeleteIcon")]
        [InlineData("NoDelete")]
        public void CsvSyncAddsChangesAndTreatsMissingRowsAsTheDeleteOptionSays(string deleteOption)
        {
            string csv = Path.Combine(m_Env.Dir, "servers.csv");
            Guid folder = SyncTestEnvironment.AddFolder(NodeTypeIds.FolderConnections, "CSV", NodeRolePropertyIds.Sync_Folder_Csv, new CsvProperties { SourceFile = csv });
            Dictionary<string, string> commands = new Dictionary<string, string> { { "DeleteOption", deleteOption } };

            File.WriteAllLines(csv, new[] { "ConnectionName;ConnectionDestination;FolderName;ConnectionPort", "srv1;srv1.corp;;3389", "srv2;10.0.0.2;Site\\Rack;22", "srv3;srv3.corp;;" });
            Assert.Equal(1, PlugInAccessor.SyncSilent(folder, "Csv", commands));
            Guid rack = SyncTestEnvironment.Child(SyncTestEnvironment.Child(folder, "Site").ItemId, "Rack").ItemId;
            Assert.Equal(22, SyncTestEnvironment.GetProperties<ConnectionProperties>(SyncTestEnvironment.Child(rack, "srv2").ItemId, NodeRolePropertyIds.ConnectionProperties).Port);

            File.WriteAllLines(csv, new[] { "ConnectionName;ConnectionDestination;FolderName;ConnectionPort", "srv1;srv1.new;;3389", "srv2;10.0.0.2;Site\\Rack;22", "srv4;srv4.corp;;" });
            File.Delete(m_Env.OutputFile);
            Assert.Equal(1, PlugInAccessor.SyncSilent(folder, "Csv", commands));

            Assert.Equal("srv1.new", SyncTestEnvironment.GetProperties<ConnectionProperties>(SyncTestEnvironment.Child(folder, "srv1").ItemId, NodeRolePropertyIds.ConnectionProperties).Destination);
            Assert.NotNull(SyncTestEnvironment.Child(folder, "srv4"));
            IBaseItem srv3 = SyncTestEnvironment.Child(folder, "srv3");
            Assert.Equal(deleteOption == "Delete", srv3 == null);
            Assert.Equal(deleteOption == "ShowDeleteIcon", srv3 != null && srv3.ImageId == ImageIds.Deleted);
            Assert.Contains(deleteOption == "NoDelete" ? "1 new, 1 changed, 0 deleted" : "1 new, 1 changed, 1 ", m_Env.Output);
            Assert.NotEqual(DateTime.MinValue, SyncTestEnvironment.GetProperties<CsvProperties>(folder, NodeRolePropertyIds.Sync_Folder_Csv).LastSync);
        }

        [Fact]
        public void CsvImportOnlyAddsNewRowsAndKeepsTheStoredSettings()
        {
            string csv = Path.Combine(m_Env.Dir, "import.csv");
            File.WriteAllLines(csv, new[] { "ConnectionName;ConnectionDestination", "srv1;srv1.corp", "bad;line;extra" });
            Guid folder = SyncTestEnvironment.AddItem("Import", DataAccessor.GetRootItem(NodeTypeIds.FolderConnections).ItemId, NodeTypeIds.FolderConnections);
            Guid manual = SyncTestEnvironment.AddItem("manual", folder, NodeTypeIds.Connection);
            CsvProperties props = new CsvProperties { SourceFile = csv, ImportOnly = true, MessageImport = true, DeleteOption = SyncOptions.SyncDeleteOptions.RemoveClients };

            Assert.True(PlugInSync.Helper.SyncHelper.SyncCsv(null, folder, props, null, true, null));

            Assert.Equal(new[] { "manual", "srv1" }, DataAccessor.BaseItemGetChilds(folder).Select(cp => cp.Text).OrderBy(cp => cp));
            Assert.Null(DataAccessor.PropertiesGet(folder, NodeTypeIds.FolderConnections, NodeRolePropertyIds.Sync_Folder_Csv));
            Assert.Contains("Import into 'Import': 1 new", m_Env.Output);
            Assert.False(PlugInSync.Helper.SyncHelper.SyncCsv(null, folder, new CsvProperties { SourceFile = Path.Combine(m_Env.Dir, "none.csv") }, null, true, null));
        }

        [Fact]
        public void ActiveDirectorySyncMakesConnectionsOfTheComputersUnderTheOuAndChangesNothingTheSecondTime()
        {
            using (Slapd slapd = new Slapd(m_Env.Dir))
            {
                slapd.Add(
                    Entry("ou=Servers,dc=corp,dc=local", "objectClass: organizationalUnit", "objectClass: adObject", "ou: Servers", "objectGUID:: AQI="),
                    Entry("cn=SRV1,ou=Servers,dc=corp,dc=local", "objectClass: computer", "cn: SRV1", "objectCategory: computer", "objectSid:: AQUV", "dNSHostName: srv1.corp.local", "operatingSystem: Windows Server 2019", "userAccountControl: 4096"),
                    Entry("cn=OFF1,ou=Servers,dc=corp,dc=local", "objectClass: computer", "cn: OFF1", "objectCategory: computer", "objectSid:: AQUW", "dNSHostName: off1.corp.local", "operatingSystem: Windows Server 2019", "userAccountControl: 4098"),
                    Entry("ou=Web,ou=Servers,dc=corp,dc=local", "objectClass: organizationalUnit", "objectClass: adObject", "ou: Web", "objectGUID:: AQM="),
                    Entry("cn=WEB1,ou=Web,ou=Servers,dc=corp,dc=local", "objectClass: computer", "cn: WEB1", "objectCategory: computer", "objectSid:: AQUX", "dNSHostName: web1.corp.local", "operatingSystem: Windows Server 2022", "userAccountControl: 4096"),
                    Entry("ou=Old,ou=Servers,dc=corp,dc=local", "objectClass: organizationalUnit", "objectClass: adObject", "ou: Old", "objectGUID:: AQQ="),
                    Entry("cn=OLD1,ou=Old,ou=Servers,dc=corp,dc=local", "objectClass: computer", "cn: OLD1", "objectCategory: computer", "objectSid:: AQUY", "dNSHostName: old1.corp.local", "operatingSystem: Windows 10", "userAccountControl: 4096"));
                CloudAdminCommon.Config.GetDirProvider.Server = "127.0.0.1:" + slapd.Port;
                ActiveDirectoryProperties props = new ActiveDirectoryProperties { OU = "OU=Servers,DC=corp,DC=local", ExcludeOU = "OU=Old,OU=Servers,DC=corp,DC=local", Protocol = ConnectionProtocols.RDP };
                Guid folder = SyncTestEnvironment.AddFolder(NodeTypeIds.FolderConnections, "AD", NodeRolePropertyIds.Sync_Folder_ActiveDirectory, props);

                Assert.Equal(1, PlugInAccessor.SyncSilent(folder, "ActiveDirectory", null));
                Assert.Equal(1, PlugInAccessor.SyncSilent(folder, "ActiveDirectory", null));

                Assert.Equal(new[] { "SRV1", "Web" }, DataAccessor.BaseItemGetChilds(folder).Select(cp => cp.Text).OrderBy(cp => cp));
                IBaseItem web1 = SyncTestEnvironment.Child(SyncTestEnvironment.Child(folder, "Web").ItemId, "WEB1");
                Assert.Equal("web1.corp.local", SyncTestEnvironment.GetProperties<ConnectionProperties>(web1.ItemId, NodeRolePropertyIds.ConnectionProperties).Destination);
                Assert.Contains("Sync of 'AD': 0 new, 0 changed, 0 deleted", m_Env.Output);
            }
        }

        static string Entry(string dn, params string[] lines)
        {
            return "dn: " + dn + "\n" + string.Join("\n", lines) + "\n";
        }

        /// <summary>Debian's slapd on a free local port, with the Active Directory attributes the sync reads.</summary>
        sealed class Slapd : IDisposable
        {
            readonly Process m_Process;
            public readonly int Port;

            public Slapd(string dir)
            {
                TcpListener free = new TcpListener(IPAddress.Loopback, 0);
                free.Start();
                Port = ((IPEndPoint)free.LocalEndpoint).Port;
                free.Stop();
                Directory.CreateDirectory(Path.Combine(dir, "ldap"));
                File.WriteAllText(Path.Combine(dir, "ad.schema"), string.Join("\n",
                    "attributetype ( 1.3.6.1.4.1.55555.1.1 NAME 'objectSid' EQUALITY octetStringMatch SYNTAX 1.3.6.1.4.1.1466.115.121.1.40 )",
                    "attributetype ( 1.3.6.1.4.1.55555.1.2 NAME 'objectGUID' EQUALITY octetStringMatch SYNTAX 1.3.6.1.4.1.1466.115.121.1.40 )",
                    "attributetype ( 1.3.6.1.4.1.55555.1.3 NAME 'dNSHostName' EQUALITY caseIgnoreMatch SYNTAX 1.3.6.1.4.1.1466.115.121.1.15 )",
                    "attributetype ( 1.3.6.1.4.1.55555.1.4 NAME 'operatingSystem' EQUALITY caseIgnoreMatch SYNTAX 1.3.6.1.4.1.1466.115.121.1.15 )",
                    "attributetype ( 1.3.6.1.4.1.55555.1.6 NAME 'objectCategory' EQUALITY caseIgnoreMatch SYNTAX 1.3.6.1.4.1.1466.115.121.1.15 )",
                    "attributetype ( 1.3.6.1.4.1.55555.1.5 NAME 'userAccountControl' EQUALITY integerMatch SYNTAX 1.3.6.1.4.1.1466.115.121.1.27 )",
                    "objectclass ( 1.3.6.1.4.1.55555.2.1 NAME 'computer' SUP top STRUCTURAL MUST cn MAY ( objectSid $ dNSHostName $ operatingSystem $ userAccountControl $ objectCategory ) )",
                    "objectclass ( 1.3.6.1.4.1.55555.2.2 NAME 'adObject' SUP top AUXILIARY MAY objectGUID )"));
                File.WriteAllText(Path.Combine(dir, "slapd.conf"), string.Join("\n",
                    "include /etc/ldap/schema/core.schema", "include " + Path.Combine(dir, "ad.schema"),
                    "modulepath /usr/lib/ldap", "moduleload back_mdb", "database mdb", "suffix \"dc=corp,dc=local\"",
                    "rootdn \"cn=admin,dc=corp,dc=local\"", "rootpw secret", "directory " + Path.Combine(dir, "ldap")));
                m_Process = Process.Start(new ProcessStartInfo("/usr/sbin/slapd", "-d 0 -f " + Path.Combine(dir, "slapd.conf") + " -h ldap://127.0.0.1:" + Port + "/") { UseShellExecute = false });
                try
                {
                    for (int attempt = 0; !Listening(); attempt++)
                    {
                        Assert.True(attempt < 100, "slapd did not start");
                        System.Threading.Thread.Sleep(50);
                    }
                    Add(Entry("dc=corp,dc=local", "objectClass: dcObject", "objectClass: organization", "o: corp", "dc: corp"));
                }
                catch
                {
                    Dispose();
                    throw;
                }
            }

            bool Listening()
            {
                try
                {
                    using (new TcpClient("127.0.0.1", Port))
                        return true;
                }
                catch (SocketException)
                {
                    return false;
                }
            }

            public void Add(params string[] entries)
            {
                Process add = Process.Start(new ProcessStartInfo("ldapadd", "-x -H ldap://127.0.0.1:" + Port + "/ -D cn=admin,dc=corp,dc=local -w secret") { UseShellExecute = false, RedirectStandardInput = true, RedirectStandardError = true });
                add.StandardInput.Write(string.Join("\n", entries));
                add.StandardInput.Close();
                add.WaitForExit();
                Assert.True(add.ExitCode == 0, add.StandardError.ReadToEnd());
            }

            public void Dispose()
            {
                m_Process.Kill();
                m_Process.WaitForExit();
            }
        }
    }
}
