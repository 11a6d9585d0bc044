using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using CloudAdminAPI.Access;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CloudAdminCommon.Config;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Helper;
using CloudAdminCommon.User;
using CommonHelper.Helper;
using CommonHelper.License;
using Xunit;

namespace CloudAdmin.Tests
{
    /// <summary>The start's jobs without a window: command line, environment choice, silent login, licence, exports.</summary>
    [Collection("DataAccessor")]
    public class StartTests : IDisposable
    {
        readonly string m_Dir = Path.Combine(Path.GetTempPath(), "StartTests-" + Guid.NewGuid());

        public StartTests()
        {
            Directory.CreateDirectory(m_Dir);
            ProfileAccessor.ProfileFilePath = Path.Combine(m_Dir, "Profile.xml");
            DataAccessor.OfflineFile = Path.Combine(m_Dir, "offline.xml");
            DataAccessor.Offline = false;
            MessagesAccessor.Messages = new MessageHandler();
        }

        public void Dispose()
        {
            ConfigDataAccessor.RunInSilentMode = false;
            ConfigDataAccessor.SilentModeOutputFile = null;
            Directory.Delete(m_Dir, true);
        }

        string PathOf(string name)
        {
            return Path.Combine(m_Dir, name);
        }

        /// <summary>Opens a file environment the way Program does for /settingsfile.</summary>
        void OpenFileEnvironment(string file)
        {
            EnvironmentAccessor.StartCustomEnvironment(file, EnvironmentTypes.File, string.Empty);
            Assert.True(DataAccessor.Initialize(string.Empty));
        }

        static Guid Add(string text, Guid parentId, Guid nodeTypeId)
        {
            BaseItem item = new BaseItem { ItemId = Guid.NewGuid(), ParentItemId = parentId, NodeTypeId = nodeTypeId, Text = text };
            DataAccessor.BaseItemSet(item);
            return item.ItemId;
        }

        [Fact]
        public void CommandLineTakesKnownSwitchesAndRefusesUnknownOnesAndBadValues()
        {
            Guid id = Guid.NewGuid();
            CmdLineArguments args = new CmdLineArguments();
            Assert.True(args.ReadArguments(new[] { "/instance:Test Env", @"/settingsfile:C:\data\env.xml", "/LoginSubmit", "/exportid:" + id, "/exportstartdate:2024-05-31" }));
            Assert.Equal("Test Env", args.StartInstance);
            Assert.Equal(@"C:\data\env.xml", args.SettingsFile);
            Assert.True(args.LoginSubmit);
            Assert.Equal(id, args.ExportId);
            Assert.Equal(new DateTime(2024, 5, 31), args.ExportStartDate);
            Assert.Equal(DateTime.MaxValue, args.ExportEndDate);

            Assert.False(new CmdLineArguments().ReadArguments(new[] { "/resetlayout", "/nosuchswitch" }));
            Assert.False(new CmdLineArguments().ReadArguments(new[] { "instance:Test" }));
            Assert.False(new CmdLineArguments().ReadArguments(new[] { "/exportid:not-a-guid" }));
            Assert.False(new CmdLineArguments().ReadArguments(new[] { "/instance" }));
        }

        [Fact]
        public void InstanceAndSettingsFileSwitchesPickTheEnvironmentUntilOneIsChosenInTheProfile()
        {
            Assert.True(EnvironmentAccessor.AddEnvironment(new EnvironmentData { EnvironmentName = "A", EnvironmentType = EnvironmentTypes.File, ConnectionString = PathOf("a.xml") }));
            Assert.True(EnvironmentAccessor.AddEnvironment(new EnvironmentData { EnvironmentName = "B", EnvironmentType = EnvironmentTypes.File, ConnectionString = PathOf("b.xml") }));
            Assert.False(EnvironmentAccessor.AddEnvironment(new EnvironmentData { EnvironmentName = "B" }));
            ProfileAccessor.Profile.CurrentEnvironment = "A";
            ProfileAccessor.SaveProfile();
            Assert.Equal(PathOf("a.xml"), DataAccessor.EnvironmentFile);

            // a new start reads the profile again
            ProfileAccessor.ResetProfile();
            Assert.Equal("A", EnvironmentAccessor.CurrentEnvironment.EnvironmentName);

            DataAccessor.StartEnvironment = "B";
            Assert.Equal("B", EnvironmentAccessor.CurrentEnvironment.EnvironmentName);
            Assert.Equal(PathOf("b.xml"), DataAccessor.EnvironmentFile);

            EnvironmentAccessor.StartCustomEnvironment(PathOf("c.xml"), EnvironmentTypes.File, "CustomPwd");
            Assert.Equal(EnvironmentProtectionTypes.CustomPwd, EnvironmentAccessor.CurrentEnvironment.EnvironmentProtection);
            Assert.Equal(PathOf("c.xml"), DataAccessor.EnvironmentFile);

            // saving the profile for another reason keeps this start's environment
            ProfileAccessor.Profile.OfflineExit = false;
            ProfileAccessor.SaveProfile();
            Assert.Equal(PathOf("c.xml"), DataAccessor.EnvironmentFile);

            // the environment manager chooses the profile's environment again
            ProfileAccessor.Profile.CurrentEnvironment = "A";
            ProfileAccessor.SaveProfile();
            Assert.Equal(PathOf("a.xml"), DataAccessor.EnvironmentFile);

            EnvironmentAccessor.StartCustomEnvironment("Server=db;Database=x", "Central", EnvironmentTypes.Custom);
            Assert.Null(DataAccessor.EnvironmentFile);
        }

        [Fact]
        public void SilentLoginFailsToOpenAnEnvironmentThatCannotBeOpenedAndStopsAtTheLicenceOfOneThatCan()
        {
            // -10: the data file's folder cannot be made (a file stands in its way)
            File.WriteAllText(PathOf("blocker"), string.Empty);
            EnvironmentAccessor.StartCustomEnvironment(Path.Combine(PathOf("blocker"), "env.xml"), EnvironmentTypes.File, string.Empty);
            Assert.False(DataAccessor.Initialize(string.Empty));

            // -31: the login succeeds, the licence check fails without a dialog
            OpenFileEnvironment(PathOf("env.xml"));
            UserLogin.SilentLogin = true;
            Assert.Equal(DialogResult.OK, UserLogin.Login(null, EnvironmentAccessor.CurrentEnvironment.EnvironmentProtection, null, null, false, 0, null, null, UserLogin.GetDomainList(), false));
            Assert.Equal(Environment.UserName, CloudAdminAPI.User.vCCUser.GetUserIdentity().Name);
            Assert.Throws<LicenseException>(() => ConfigDataAccessor.License);
        }

        [Fact]
        public void InternalUserAndEnvironmentPasswordAreCheckedAtLogin()
        {
            OpenFileEnvironment(PathOf("env.xml"));
            prileno.vSIT2.vSecureIT2.InitializeWithUserPwd("anna", "pw1");
            InternalSettings settings = ConfigDataAccessor.InternalSettings;
            settings.UPConfig = Convert.ToBase64String(prileno.vSIT2.vSecureIT2.SetClearTextPassword("anna"));
            prileno.vSIT2.vSecureIT2.InitializeWithPwd("env");
            settings.ProtectionInfo = Convert.ToBase64String(prileno.vSIT2.vSecureIT2.SetClearTextPassword("MyPwdCheck"));
            ConfigDataAccessor.InternalSettings = settings;

            Assert.False(UserLogin.InitPassThrough());
            Assert.True(UserLogin.EnforcePwd);
            Assert.Equal(DialogResult.Cancel, UserLogin.Login(null, EnvironmentProtectionTypes.CustomPwd, "anna", "wrong", false, 1, null, null, null, false));
            Assert.Equal(DialogResult.Cancel, UserLogin.Login(null, EnvironmentProtectionTypes.StandardPwd, "anna", "wrong", false, 1, null, null, null, false));
            Assert.Equal(DialogResult.OK, UserLogin.Login(null, EnvironmentProtectionTypes.StandardPwd, "anna", "pw1", false, 1, null, null, null, false));
            Assert.Equal("anna", CloudAdminAPI.User.vCCUser.GetUserIdentity().FullName);
        }

        [Fact]
        public void NoLicenceVerifiesAndAnImportIsRefusedWithItsReasonInTheOutputFile()
        {
            OpenFileEnvironment(PathOf("env.xml"));
            string terms = "<Terms><ProductType>Freeware</ProductType><EvalLicense>false</EvalLicense><IsTimeBombed>false</IsTimeBombed><ExpireDays>0</ExpireDays><MaintenanceEnd>2099-12-31</MaintenanceEnd></Terms>";
            string forged = "<License><Data>" + System.Security.SecurityElement.Escape(terms) + "</Data><Signature>" + Convert.ToBase64String(Encoding.UTF8.GetBytes("forged")) + "</Signature></License>";
            Assert.Throws<LicenseException>(() => LicenseHandler.GetLicenseFromText(forged));

            File.WriteAllText(PathOf("import.lic"), forged);
            ConfigDataAccessor.RunInSilentMode = true;
            ConfigDataAccessor.SilentModeOutputFile = PathOf("out.txt");
            Assert.False(LicenseHelper.ImportNewLicenseFromFile(PathOf("import.lic"), true));
            Assert.Contains("not signed", File.ReadAllText(PathOf("out.txt")));
            Assert.Equal(string.Empty, ConfigDataAccessor.LicenseText);

            // the time bomb beside the terms can be read and rewritten, but the text stays unverified
            TimeBomb timeBomb = new TimeBomb { InstallDate = new DateTime(2024, 1, 1) };
            timeBomb.SetLastLogonDate(new DateTime(2024, 2, 1).Ticks);
            string withTimeBomb = LicenseHandler.SetTimeBombInfoToLicense(forged, timeBomb);
            Assert.Equal(new DateTime(2024, 2, 1), LicenseHandler.GetTimeBombInfoFromLicense(withTimeBomb).LastLogonDate);
            Assert.True(ConfigDataAccessor.CheckForExpiredLicense(timeBomb, new DateTime(2024, 1, 31), new LicenseClass { ExpireDays = 30 }));
            Assert.False(ConfigDataAccessor.CheckForExpiredLicense(timeBomb, new DateTime(2024, 1, 30), new LicenseClass { ExpireDays = 30 }));
            Assert.Throws<LicenseException>(() => LicenseHandler.GetLicenseFromText(withTimeBomb));
        }

        [Fact]
        public void ConnectionsOfAFolderAreExportedToCsvAndAMissingIdIsReportedInTheOutputFile()
        {
            OpenFileEnvironment(PathOf("env.xml"));
            Guid root = DataAccessor.GetRootItem(NodeTypeIds.FolderConnections).ItemId;
            Guid servers = Add("Servers", root, NodeTypeIds.FolderConnections);
            Guid web = Add("Web", servers, NodeTypeIds.FolderConnections);
            Guid srv1 = Add("srv1", servers, NodeTypeIds.Connection);
            Add("www", web, NodeTypeIds.Connection);
            DataAccessor.PropertiesSet(new PropertiesItemData
            {
                ItemId = srv1,
                PropertiesId = NodeRolePropertyIds.ConnectionProperties,
                XmlData = SerializerFunctions.GetXmlStringForObject(typeof(ConnectionProperties), new ConnectionProperties { Destination = "10.0.0.1", Port = 3389, Protocol = ConnectionProtocols.RDP })
            });

            ConfigDataAccessor.RunInSilentMode = true;
            ConfigDataAccessor.SilentModeOutputFile = PathOf("export.csv");
            CsvExportHelper helper = new CsvExportHelper();
            List<Guid> ids = helper.GetIdListForExportCsv(servers);
            helper.ExportCsv(PathOf("export.csv"), ids, ConfigDataAccessor.InternalSettings.CsvColumns);
            string[] lines = File.ReadAllLines(PathOf("export.csv"));
            Assert.Equal(3, lines.Length);
            Assert.StartsWith("FolderName;ConnectionName;ConnectionDestination;ConnectionDescription;ConnectionPort;ConnectionProtocol;", lines[0]);
            Assert.Contains(lines, cp => cp.StartsWith(";srv1;10.0.0.1;;3389;RDP;"));
            Assert.Contains(lines, cp => cp.StartsWith("Web;www;"));

            helper.ExportCsv(PathOf("columns.csv"), ids, new List<string> { "ConnectionName", "FolderName" });
            Assert.Equal(new[] { "ConnectionName;FolderName", "srv1;", "www;Web" }, File.ReadAllLines(PathOf("columns.csv")).OrderBy(cp => cp.StartsWith("Conn") ? "" : cp));

            Guid missing = Guid.NewGuid();
            Assert.Throws<ArgumentException>(() => helper.GetIdListForExportCsv(missing));
            Assert.Contains(missing.ToString(), File.ReadAllText(PathOf("export.csv")));
        }

        [Fact]
        public void LogEntriesOfATypeAreExportedWithinTheDates()
        {
            OpenFileEnvironment(PathOf("env.xml"));
            DataAccessor.LogsAdd(new LogItem { LogType = LogTypes.Computer, ItemName = "srv1", Username = "anna", Details = "old", Timestamp = new DateTime(2024, 1, 1), SetTimestampByCode = true });
            DataAccessor.LogsAdd(new LogItem { LogType = LogTypes.Computer, ItemName = "srv1", Username = "anna", Details = "new", Timestamp = new DateTime(2024, 3, 1), SetTimestampByCode = true });
            DataAccessor.LogsAdd(new LogItem { LogType = LogTypes.Error, Details = "other type", Timestamp = new DateTime(2024, 3, 1), SetTimestampByCode = true });

            Assert.Equal(1, LogHelper.Export(PathOf("log.csv"), LogTypes.Computer, new DateTime(2024, 2, 1), DateTime.MaxValue));
            Assert.Equal(new[] { "Timestamp;ItemName;Username;Computername;Details", "2024-03-01 00:00:00;srv1;anna;;new" }, File.ReadAllLines(PathOf("log.csv")));

            ConfigDataAccessor.RunInSilentMode = true;
            ConfigDataAccessor.SilentModeOutputFile = PathOf("out.txt");
            Assert.Equal(-1, LogHelper.Export(Path.Combine(PathOf("no-such-folder"), "log.csv"), LogTypes.Computer, DateTime.MaxValue, DateTime.MaxValue));
            Assert.Contains("Log export", File.ReadAllText(PathOf("out.txt")));
        }
    }
}
