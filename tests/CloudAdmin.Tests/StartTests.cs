/*
 * Runs Program.Main in this process through MainFormHarness.StartProgram and answers each dialog
 * with a handler that returns an action only for a form it recognises; exit codes, files and
 * profile state are checked afterwards. Other tests call the command line parser, environment,
 * login, licence, CSV and log export code directly on a file environment. The constructor resets
 * static start state that the DataAccessor collection shares and puts every file in a new
 * temporary folder. Dispose turns silent mode and offline back off and deletes that folder.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Resources;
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
using CloudAdminConsole;
using CloudAdminUI.Dialogs;
using CommonHelper.Helper;
using CommonHelper.License;
using DevComponents.DotNetBar.Controls;
using Xunit;

namespace CloudAdmin.Tests
{
    /// <summary>
    /// The start: Program.Main run in this process as a new start, its dialogs answered
    /// as a user does; then the command line, environment, licence and export rules it rests on.
    /// </summary>
    [Collection("DataAccessor")]
    public class StartTests : IDisposable
    {
        /// <summary>
        /// xUnit creates one instance per test, so each test gets its own folder, and Dispose
        /// removes it.
        /// </summary>
        readonly string m_Dir = Path.Combine(Path.GetTempPath(), "StartTests-" + Guid.NewGuid());
        readonly string m_Profile;

        public StartTests()
        {
            Directory.CreateDirectory(m_Dir);
            m_Profile = PathOf("Profile.xml");
            // what a new process starts with: no environment chosen for this start, no silent login
            ProfileAccessor.ProfileFilePath = PathOf("reset.xml");
            // CurrentEnvironment is cleared through a save to a throwaway file, which is then
            // deleted; m_Profile does not exist yet, as on a first start.
            ProfileAccessor.Profile.CurrentEnvironment = string.Empty;
            ProfileAccessor.SaveProfile();
            File.Delete(PathOf("reset.xml"));
            ProfileAccessor.ProfileFilePath = m_Profile;
            // Start options are static, so values from an earlier test are cleared here and only
            // the command line sets them again.
            DataAccessor.StartEnvironment = string.Empty;
            DataAccessor.StartPassThroughArgs = false;
            // The offline copy lives in the test folder, so a test can prepare it beforehand and
            // Dispose deletes it with the folder.
            DataAccessor.OfflineFile = PathOf("offline.xml");
            DataAccessor.Offline = false;
            CloudAdminConsole.Helper.EnvironmentLogin._LoginSilent = false;
            MessagesAccessor.Messages = new MessageHandler();
        }

        public void Dispose()
        {
            // These switches are static and some tests turn them on, so they are reset here before
            // the next test in the collection runs.
            ConfigDataAccessor.RunInSilentMode = false;
            ConfigDataAccessor.SilentModeOutputFile = null;
            DataAccessor.Offline = false;
            CloudAdminConsole.Helper.EnvironmentLogin._LoginSilent = false;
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
            // Fails the calling test at once if the environment cannot be opened, before any data
            // is written.
            Assert.True(DataAccessor.Initialize(string.Empty));
        }

        static Guid Add(string text, Guid parentId, Guid nodeTypeId)
        {
            // A new id each time, so the same text can appear twice; the returned id serves as
            // parent or properties key for later items.
            BaseItem item = new BaseItem { ItemId = Guid.NewGuid(), ParentItemId = parentId, NodeTypeId = nodeTypeId, Text = text };
            DataAccessor.BaseItemSet(item);
            return item.ItemId;
        }

        /// <summary>A text of the console's resources.</summary>
        static string ConsoleText(string name)
        {
            // ResourceManager resolves texts for the current UI culture, so the expected dialog
            // texts match whatever language the console shows.
            return new ResourceManager("CloudAdminConsole.Properties.Resources", typeof(MainForm).Assembly).GetString(name);
        }

        /// <summary>Answers the dialog showing <paramref name="text"/> (as title or in a control) by pressing the button.</summary>
        static Func<Form, Action> Press(string button, string text)
        {
            // null means this handler does not take the form. A match needs a visible button with
            // exactly that caption, plus the text as the form's title or as any control's text.
            return form =>
            {
                List<Control> controls = MainFormHarness.Controls(form).ToList();
                Button answer = controls.OfType<Button>().FirstOrDefault(cp => cp.Text == button && cp.Visible);
                if (answer == null || (form.Text != text && !controls.Any(cp => cp.Text == text)))
                    return null;
                return answer.PerformClick;
            };
        }

        static Func<Form, Action> Answer<TForm>(Action<TForm> answer) where TForm : Form
        {
            // Matches on type alone; the returned action runs the answer only when it is invoked,
            // not while the form is being matched.
            return form => form is TForm ? () => answer((TForm)form) : (Action)null;
        }

        /// <summary>The login dialog: the environment it names is noted, then Cancel ends the start.</summary>
        static Func<Form, Action> CancelLogin(List<string> environments)
        {
            return Answer<LoginDialog>(form =>
            {
                // The environment name is the label after the one showing the Login_Environment
                // caption, so it depends on the label order in the control walk; ElementAt(1)
                // throws if no label follows.
                environments.Add(MainFormHarness.Controls(form).OfType<Label>().SkipWhile(cp => cp.Text != CloudAdminUI.Properties.Resources.Login_Environment).ElementAt(1).Text);
                form.CancelButton.PerformClick();
            });
        }

        [Fact]
        public void ANewUserCreatesAFileEnvironmentLogsOnAndIsOfferedTheLicenceImportWhoseCancelEndsTheProgram()
        {
            // Handlers cover a new user's start: the information box, the environment manager, the
            // file environment wizard, login, two licence messages, and the licence Open dialog,
            // whose Cancel ends the start with exit code 0.
            int exitCode = MainFormHarness.StartProgram(new[] { "/profilefile:" + m_Profile },
                Press("OK", CloudAdminUI.Properties.Resources.Information),
                // Add > File in the list's context menu
                Answer<EnvironmentManager>(form => MainFormHarness.Controls(form).Select(cp => cp.ContextMenuStrip).First(cp => cp != null).Items
                    .OfType<ToolStripMenuItem>().SelectMany(cp => cp.DropDownItems.OfType<ToolStripItem>()).Single(cp => cp.Name == "fileToolStripMenuItem").PerformClick()),
                Answer<FileEnvironmentWizard>(form =>
                {
                    // By their order in the control walk, the first field takes the environment
                    // name and the second the data file path.
                    TextBoxX[] fields = MainFormHarness.Controls(form).OfType<TextBoxX>().ToArray();
                    fields[0].Text = "Mine";
                    fields[1].Text = PathOf("mine.xml");
                    form.AcceptButton.PerformClick();
                }),
                Answer<LoginDialog>(form => form.AcceptButton.PerformClick()),
                Press("OK", ConsoleText("ErrorValidatingLicense")),
                Press("OK", ConsoleText("LicenseNotValidTitle")),
                Press("Cancel", "Open"));

            Assert.Equal(0, exitCode);
            Assert.True(File.Exists(PathOf("mine.xml")));
            ProfileAccessor.ResetProfile();
            Assert.Equal("Mine", ProfileAccessor.Profile.CurrentEnvironment);
            Assert.Equal(Environment.UserName, CloudAdminAPI.User.vCCUser.GetUserIdentity().Name);
        }

        [Fact]
        public void InstanceAndSettingsFileSwitchesPickTheEnvironmentAndAnUnknownSwitchEndsTheStartBeforeAnything()
        {
            // An unknown switch ends the start with 0 before the settings file is created or the
            // profile is saved.
            Assert.Equal(0, MainFormHarness.StartProgram(new[] { "/profilefile:" + m_Profile, "/settingsfile:" + PathOf("c.xml"), "/nosuchswitch" }));
            Assert.False(File.Exists(PathOf("c.xml")));
            Assert.False(File.Exists(m_Profile));

            // The profile chooses A, but /instance picks B by name and /settingsfile opens c.xml,
            // which the login dialog names c.
            EnvironmentAccessor.AddEnvironment(new EnvironmentData { EnvironmentName = "A", EnvironmentType = EnvironmentTypes.File, ConnectionString = PathOf("a.xml") });
            EnvironmentAccessor.AddEnvironment(new EnvironmentData { EnvironmentName = "B", EnvironmentType = EnvironmentTypes.File, ConnectionString = PathOf("b.xml") });
            ProfileAccessor.Profile.CurrentEnvironment = "A";
            ProfileAccessor.SaveProfile();
            List<string> shown = new List<string>();
            Assert.Equal(0, MainFormHarness.StartProgram(new[] { "/profilefile:" + m_Profile, "/instance:B" }, CancelLogin(shown)));
            Assert.Equal(0, MainFormHarness.StartProgram(new[] { "/profilefile:" + m_Profile, "/settingsfile:" + PathOf("c.xml") }, CancelLogin(shown)));

            Assert.Equal(new[] { "B", "c" }, shown);
            // Opening an environment creates its data file even though the login is cancelled,
            // while A's file never appears.
            Assert.True(File.Exists(PathOf("b.xml")) && File.Exists(PathOf("c.xml")));
            Assert.False(File.Exists(PathOf("a.xml")));
        }

        [Fact]
        public void SilentLoginEndsWithMinus10ForAnEnvironmentThatCannotBeOpenedAndMinus31AtTheLicenceWithoutADialog()
        {
            // Both silent starts share these switches; only /settingsfile differs between them.
            string[] login = { "/profilefile:" + m_Profile, "/loginsubmit", "/loginmethod:1", "/loginusername:anna", "/loginpassword:pw1" };
            // a file stands where the data file's folder should be made
            File.WriteAllText(PathOf("blocker"), string.Empty);
            // Creating the folder fails because a file has that name, so the environment cannot be
            // opened and the start returns -10.
            Assert.Equal(-10, MainFormHarness.StartProgram(login.Concat(new[] { "/settingsfile:" + Path.Combine(PathOf("blocker"), "env.xml") }).ToArray()));

            // an environment with the program's own user anna
            OpenFileEnvironment(PathOf("env.xml"));
            // Stores the internal user: after initialising with user and password, the Base64 of
            // SetClearTextPassword's result goes into UPConfig.
            prileno.vSIT2.vSecureIT2.InitializeWithUserPwd("anna", "pw1");
            InternalSettings settings = ConfigDataAccessor.InternalSettings;
            settings.UPConfig = Convert.ToBase64String(prileno.vSIT2.vSecureIT2.SetClearTextPassword("anna"));
            ConfigDataAccessor.InternalSettings = settings;
            // With the user now known, the same login passes and stops at the licence with -31; no
            // dialog handlers are supplied.
            Assert.Equal(-31, MainFormHarness.StartProgram(login.Concat(new[] { "/settingsfile:" + PathOf("env.xml") }).ToArray()));
            Assert.Equal("anna", CloudAdminAPI.User.vCCUser.GetUserIdentity().FullName);
        }

        [Fact]
        public void WithTheDatabaseServerStoppedTheStartOffersToWorkOfflineOnTheOfflineCopy()
        {
            // the offline copy of the last session
            OpenFileEnvironment(DataAccessor.OfflineFile);
            // This item exists only in the offline copy, so finding it after the start shows that
            // the copy was loaded.
            Guid srv1 = Add("srv1", DataAccessor.GetRootItem(NodeTypeIds.FolderConnections).ItemId, NodeTypeIds.Connection);
            // a database environment whose server does not answer (nothing listens on port 1), logged on to with the Windows account
            EnvironmentAccessor.AddEnvironment(new EnvironmentData { EnvironmentName = "Central", EnvironmentType = EnvironmentTypes.Database, ConnectionString = "Server=127.0.0.1;Port=1;Database=cloudadmin_none;User ID=cloudadmin;Password=cloudadmin" });
            ProfileAccessor.Profile.CurrentEnvironment = "Central";
            // With pass-through the start needs no login dialog handler, so the first dialog
            // answered is the offline question.
            ProfileAccessor.Profile.PassThroughLogin = true;
            ProfileAccessor.SaveProfile();

            Assert.Equal(0, MainFormHarness.StartProgram(new[] { "/profilefile:" + m_Profile },
                Press("Yes", ConsoleText("OfflineStart_ContinueOfflineExitTitle")),
                Press("OK", ConsoleText("ErrorValidatingLicense")),
                Press("OK", ConsoleText("LicenseNotValidTitle")),
                Press("Cancel", "Open")));

            // Offline mode is on, yet the current environment keeps the database environment's
            // name.
            Assert.True(DataAccessor.Offline);
            Assert.Equal("Central", EnvironmentAccessor.CurrentEnvironment.EnvironmentName);
            Assert.Equal("srv1", DataAccessor.BaseItemGet(srv1).Text);
        }

        [Fact]
        public void PassThroughOffOnTheCommandLineAsksForTheLoginThoughTheProfileAsksForPassThrough()
        {
            EnvironmentAccessor.AddEnvironment(new EnvironmentData { EnvironmentName = "Central", EnvironmentType = EnvironmentTypes.Database, ConnectionString = "Server=127.0.0.1;Port=1;Database=cloudadmin_none;User ID=cloudadmin;Password=cloudadmin" });
            ProfileAccessor.Profile.CurrentEnvironment = "Central";
            ProfileAccessor.Profile.PassThroughLogin = true;
            ProfileAccessor.SaveProfile();
            List<string> shown = new List<string>();

            // The switch overrides the profile's PassThroughLogin, so the login dialog appears and
            // its cancel records Central.
            Assert.Equal(0, MainFormHarness.StartProgram(new[] { "/profilefile:" + m_Profile, "/passthrough:false" }, CancelLogin(shown)));
            Assert.Equal(new[] { "Central" }, shown);
        }

        [Fact]
        public void CommandLineRefusesASwitchWithoutItsSlashOrValueOrWithAValueThatDoesNotFit()
        {
            Guid id = Guid.NewGuid();
            CmdLineArguments args = new CmdLineArguments();
            // Switch names match regardless of case, values after the colon are parsed to each
            // property's type, and an end date not given stays DateTime.MaxValue.
            Assert.True(args.ReadArguments(new[] { "/LoginSubmit", "/exportid:" + id, "/exportstartdate:2024-05-31" }));
            Assert.True(args.LoginSubmit);
            Assert.Equal(id, args.ExportId);
            Assert.Equal(new DateTime(2024, 5, 31), args.ExportStartDate);
            Assert.Equal(DateTime.MaxValue, args.ExportEndDate);

            // Refused in turn: no leading slash, an unparsable Guid, and a value switch with no
            // colon or value.
            Assert.False(new CmdLineArguments().ReadArguments(new[] { "instance:Test" }));
            Assert.False(new CmdLineArguments().ReadArguments(new[] { "/exportid:not-a-guid" }));
            Assert.False(new CmdLineArguments().ReadArguments(new[] { "/instance" }));
        }

        [Fact]
        public void AnEnvironmentNamedForThisStartHoldsUntilOneIsChosenInTheProfile()
        {
            Assert.True(EnvironmentAccessor.AddEnvironment(new EnvironmentData { EnvironmentName = "A", EnvironmentType = EnvironmentTypes.File, ConnectionString = PathOf("a.xml") }));
            // A name already present is refused, whatever the other fields hold.
            Assert.False(EnvironmentAccessor.AddEnvironment(new EnvironmentData { EnvironmentName = "A" }));
            EnvironmentAccessor.StartCustomEnvironment(PathOf("c.xml"), EnvironmentTypes.File, "CustomPwd");
            Assert.Equal(EnvironmentProtectionTypes.CustomPwd, EnvironmentAccessor.CurrentEnvironment.EnvironmentProtection);

            // saving the profile for another reason keeps this start's environment
            ProfileAccessor.Profile.OfflineExit = false;
            // A save that leaves CurrentEnvironment as it was keeps this start's file; changing
            // CurrentEnvironment, as next, switches back to the profile's choice.
            ProfileAccessor.SaveProfile();
            Assert.Equal(PathOf("c.xml"), DataAccessor.EnvironmentFile);

            // the environment manager chooses the profile's environment again
            ProfileAccessor.Profile.CurrentEnvironment = "A";
            ProfileAccessor.SaveProfile();
            Assert.Equal(PathOf("a.xml"), DataAccessor.EnvironmentFile);

            // Here the second argument is a name and the third the type; a Custom environment uses
            // a connection string, so there is no data file.
            EnvironmentAccessor.StartCustomEnvironment("Server=db;Database=x", "Central", EnvironmentTypes.Custom);
            Assert.Null(DataAccessor.EnvironmentFile);
        }

        [Fact]
        public void InternalUserAndEnvironmentPasswordAreCheckedAtLogin()
        {
            OpenFileEnvironment(PathOf("env.xml"));
            prileno.vSIT2.vSecureIT2.InitializeWithUserPwd("anna", "pw1");
            // Two values are stored together: UPConfig after the user initialisation,
            // ProtectionInfo after a separate initialisation with the environment password.
            InternalSettings settings = ConfigDataAccessor.InternalSettings;
            settings.UPConfig = Convert.ToBase64String(prileno.vSIT2.vSecureIT2.SetClearTextPassword("anna"));
            prileno.vSIT2.vSecureIT2.InitializeWithPwd("env");
            settings.ProtectionInfo = Convert.ToBase64String(prileno.vSIT2.vSecureIT2.SetClearTextPassword("MyPwdCheck"));
            ConfigDataAccessor.InternalSettings = settings;

            // With an internal user stored, pass-through is refused and a password is enforced.
            Assert.False(UserLogin.InitPassThrough());
            Assert.True(UserLogin.EnforcePwd);
            // A wrong password is refused under both protection types; the right one with
            // StandardPwd returns OK and sets the identity.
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
            // Well-formed terms whose signature is only the Base64 of plain text, so parsing must
            // throw LicenseException.
            string forged = "<License><Data>" + System.Security.SecurityElement.Escape(terms) + "</Data><Signature>" + Convert.ToBase64String(Encoding.UTF8.GetBytes("forged")) + "</Signature></License>";
            Assert.Throws<LicenseException>(() => LicenseHandler.GetLicenseFromText(forged));

            File.WriteAllText(PathOf("import.lic"), forged);
            ConfigDataAccessor.RunInSilentMode = true;
            ConfigDataAccessor.SilentModeOutputFile = PathOf("out.txt");
            // In silent mode the refusal reason goes to the output file, and the stored licence
            // text stays empty.
            Assert.False(LicenseHelper.ImportNewLicenseFromFile(PathOf("import.lic"), true));
            Assert.Contains("not signed", File.ReadAllText(PathOf("out.txt")));
            Assert.Equal(string.Empty, ConfigDataAccessor.LicenseText);

            // the time bomb beside the terms can be read and rewritten, but the text stays unverified
            TimeBomb timeBomb = new TimeBomb { InstallDate = new DateTime(2024, 1, 1) };
            // The time bomb travels beside the terms and can be read back from the unverified
            // text, while verification still throws.
            timeBomb.SetLastLogonDate(new DateTime(2024, 2, 1).Ticks);
            string withTimeBomb = LicenseHandler.SetTimeBombInfoToLicense(forged, timeBomb);
            Assert.Equal(new DateTime(2024, 2, 1), LicenseHandler.GetTimeBombInfoFromLicense(withTimeBomb).LastLogonDate);
            // With 30 expiry days, the date 30 days after install counts as expired and the date
            // 29 days after does not.
            Assert.True(ConfigDataAccessor.CheckForExpiredLicense(timeBomb, new DateTime(2024, 1, 31), new LicenseClass { ExpireDays = 30 }));
            Assert.False(ConfigDataAccessor.CheckForExpiredLicense(timeBomb, new DateTime(2024, 1, 30), new LicenseClass { ExpireDays = 30 }));
            Assert.Throws<LicenseException>(() => LicenseHandler.GetLicenseFromText(withTimeBomb));
        }

        [Fact]
        public void ConnectionsOfAFolderAreExportedToCsvAndAMissingIdIsReportedInTheOutputFile()
        {
            OpenFileEnvironment(PathOf("env.xml"));
            Guid root = DataAccessor.GetRootItem(NodeTypeIds.FolderConnections).ItemId;
            // Builds Servers holding srv1 directly and a Web subfolder holding www, below the root
            // connections folder.
            Guid servers = Add("Servers", root, NodeTypeIds.FolderConnections);
            Guid web = Add("Web", servers, NodeTypeIds.FolderConnections);
            Guid srv1 = Add("srv1", servers, NodeTypeIds.Connection);
            Add("www", web, NodeTypeIds.Connection);
            // Only srv1 gets connection properties, so www's destination, port and protocol
            // columns come out empty.
            DataAccessor.PropertiesSet(new PropertiesItemData
            {
                ItemId = srv1,
                PropertiesId = NodeRolePropertyIds.ConnectionProperties,
                XmlData = SerializerFunctions.GetXmlStringForObject(typeof(ConnectionProperties), new ConnectionProperties { Destination = "10.0.0.1", Port = 3389, Protocol = ConnectionProtocols.RDP })
            });

            ConfigDataAccessor.RunInSilentMode = true;
            // The export target is also the silent output file, so the missing-id message later
            // lands in it.
            ConfigDataAccessor.SilentModeOutputFile = PathOf("export.csv");
            CsvExportHelper helper = new CsvExportHelper();
            List<Guid> ids = helper.GetIdListForExportCsv(servers);
            helper.ExportCsv(PathOf("export.csv"), ids, ConfigDataAccessor.InternalSettings.CsvColumns);
            string[] lines = File.ReadAllLines(PathOf("export.csv"));
            // One header plus one line per connection; FolderName is relative to the exported
            // folder, so srv1 has an empty folder and www shows Web.
            Assert.Equal(3, lines.Length);
            Assert.StartsWith("FolderName;ConnectionName;ConnectionDestination;ConnectionDescription;ConnectionPort;ConnectionProtocol;", lines[0]);
            Assert.Contains(lines, cp => cp.StartsWith(";srv1;10.0.0.1;;3389;RDP;"));
            Assert.Contains(lines, cp => cp.StartsWith("Web;www;"));

            // The given column list sets header and value order; rows are sorted with the header
            // first, since their order is not relied on.
            helper.ExportCsv(PathOf("columns.csv"), ids, new List<string> { "ConnectionName", "FolderName" });
            Assert.Equal(new[] { "ConnectionName;FolderName", "srv1;", "www;Web" }, File.ReadAllLines(PathOf("columns.csv")).OrderBy(cp => cp.StartsWith("Conn") ? "" : cp));

            Guid missing = Guid.NewGuid();
            // An unknown folder id throws ArgumentException after the id has been written to the
            // silent output file.
            Assert.Throws<ArgumentException>(() => helper.GetIdListForExportCsv(missing));
            Assert.Contains(missing.ToString(), File.ReadAllText(PathOf("export.csv")));
        }

        [Fact]
        public void LogEntriesOfATypeAreExportedWithinTheDates()
        {
            OpenFileEnvironment(PathOf("env.xml"));
            // Two Computer entries fall on either side of the start date and one Error entry has
            // another type; all carry given timestamps with SetTimestampByCode set.
            DataAccessor.LogsAdd(new LogItem { LogType = LogTypes.Computer, ItemName = "srv1", Username = "anna", Details = "old", Timestamp = new DateTime(2024, 1, 1), SetTimestampByCode = true });
            DataAccessor.LogsAdd(new LogItem { LogType = LogTypes.Computer, ItemName = "srv1", Username = "anna", Details = "new", Timestamp = new DateTime(2024, 3, 1), SetTimestampByCode = true });
            DataAccessor.LogsAdd(new LogItem { LogType = LogTypes.Error, Details = "other type", Timestamp = new DateTime(2024, 3, 1), SetTimestampByCode = true });

            // Only the Computer entry on or after the start date passes, so Export returns 1 and
            // writes the header and that line with an empty Computername.
            Assert.Equal(1, LogHelper.Export(PathOf("log.csv"), LogTypes.Computer, new DateTime(2024, 2, 1), DateTime.MaxValue));
            Assert.Equal(new[] { "Timestamp;ItemName;Username;Computername;Details", "2024-03-01 00:00:00;srv1;anna;;new" }, File.ReadAllLines(PathOf("log.csv")));

            ConfigDataAccessor.RunInSilentMode = true;
            ConfigDataAccessor.SilentModeOutputFile = PathOf("out.txt");
            // A missing folder makes Export return -1 and, in silent mode, write a message about
            // the log export to the output file.
            Assert.Equal(-1, LogHelper.Export(Path.Combine(PathOf("no-such-folder"), "log.csv"), LogTypes.Computer, DateTime.MaxValue, DateTime.MaxValue));
            Assert.Contains("Log export", File.ReadAllText(PathOf("out.txt")));
        }
    }
}
