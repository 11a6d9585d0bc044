/*
 * These tests run the program's data layer and startup against a local MariaDB server, each on a
 * database of its own. The constructor makes a temporary folder and a new uniquely named database,
 * and points the static profile and offline file paths into that folder. Dispose drops the
 * database and deletes the folder. The static accessors are shared process state, so the class
 * joins the "DataAccessor" xUnit collection, whose tests xUnit runs one at a time. Sql, Add and
 * Check wrap single calls. Answer and Press build the dialog responders that
 * MainFormHarness.StartProgram is given.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using CloudAdminAPI.Access;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminCommon.Access;
using CloudAdminCommon.Config;
using CloudAdminCommon.User;
using CloudAdminDataAccess;
using CloudAdminUI.Dialogs;
using DevComponents.AdvTree;
using DevComponents.DotNetBar.Controls;
using MySqlConnector;
using Xunit;

namespace CloudAdmin.Tests
{
    /// <summary>
    /// Database environments on the MariaDB server tests/db-start.sh starts on this machine: each
    /// test works on a new empty database of its own.
    /// </summary>
    [Collection("DataAccessor")]
    public class DatabaseTests : IDisposable
    {
        /// <summary>
        /// Server-level connection string with no database, so CREATE DATABASE and DROP DATABASE
        /// can run while the test database does not exist.
        /// </summary>
        const string Server = "Server=127.0.0.1;Port=3306;User ID=cloudadmin;Password=cloudadmin";
        /// <summary>
        /// xUnit builds a new instance of the class for each test, so each test gets its own folder
        /// from this initialiser.
        /// </summary>
        readonly string m_Dir = Path.Combine(Path.GetTempPath(), "DatabaseTests-" + Guid.NewGuid());
        /// <summary>
        /// The "N" format gives 32 hex digits without hyphens. Taking 12 of them keeps the name a
        /// plain identifier, so it can go unquoted into CREATE and DROP DATABASE.
        /// </summary>
        readonly string m_Database = "cloudadmin_t" + Guid.NewGuid().ToString("N").Substring(0, 12);
        readonly string m_ConnectionString;

        public DatabaseTests()
        {
            Directory.CreateDirectory(m_Dir);
            // Profile and offline files are redirected before anything reads them, so every write
            // stays inside this test's folder.
            ProfileAccessor.ProfileFilePath = Path.Combine(m_Dir, "Profile.xml");
            DataAccessor.OfflineFile = Path.Combine(m_Dir, "offline.xml");
            // Offline is static; resetting it keeps a mode left by an earlier test from carrying
            // over.
            DataAccessor.Offline = false;
            // Gives each test a new message handler rather than the one an earlier test left in
            // the static property.
            MessagesAccessor.Messages = new MessageHandler();
            m_ConnectionString = Server + ";Database=" + m_Database;
            // The database is created last, once the connection string naming it is built.
            Sql(Server, "CREATE DATABASE " + m_Database);
        }

        public void Dispose()
        {
            // Offline is cleared before the drop so the accessor is not left in offline mode for
            // the next test.
            DataAccessor.Offline = false;
            Sql(Server, "DROP DATABASE " + m_Database);
            // The recursive delete also removes the profile and offline files written into the
            // folder.
            Directory.Delete(m_Dir, true);
        }

        /// <summary>
        /// Opens a new connection for each statement. ExecuteScalar returns the first column of the
        /// first row, or null for statements such as CREATE and DROP that return no rows.
        /// </summary>
        static object Sql(string connectionString, string sql)
        {
            using (MySqlConnection connection = new MySqlConnection(connectionString))
            {
                connection.Open();
                return new MySqlCommand(sql, connection).ExecuteScalar();
            }
        }

        /// <summary>
        /// Creates a connection item directly under the root of the connections folder and stores
        /// it through the static accessor. The generated id is returned so the test can look the
        /// item up again.
        /// </summary>
        static Guid Add(string text)
        {
            BaseItem item = new BaseItem { ItemId = Guid.NewGuid(), ParentItemId = DataAccessor.GetRootItem(NodeTypeIds.FolderConnections).ItemId, NodeTypeId = NodeTypeIds.Connection, Text = text };
            DataAccessor.BaseItemSet(item);
            return item.ItemId;
        }

        /// <summary>
        /// The exception and version numbers passed by ref are thrown away; only the VersionCheck
        /// result is checked.
        /// </summary>
        static VersionCheck Check()
        {
            Exception ex = null;
            int fileVersion = 0, currentVersion = 0;
            return DataAccessor.CheckDataSourceAndVersion(ref ex, ref fileVersion, ref currentVersion);
        }

        /// <summary>Answers the dialog of type TForm (or, for Form, the one showing that text as title or in a control) as <paramref name="answer"/> says.</summary>
        static Func<Form, Action> Answer<TForm>(Action<TForm> answer, string text = null) where TForm : Form
        {
            // A responder returns null for a form it does not match, and an action that calls
            // answer with the cast form when it does. With text null, any form of type TForm
            // matches. With a text, the form's title or the text of one of its controls must equal
            // it, as with Press("OK", title) below.
            return form => form is TForm && (text == null || form.Text == text || MainFormHarness.Controls(form).Any(cp => cp.Text == text)) ? () => answer((TForm)form) : (Action)null;
        }

        static Func<Form, Action> Press(string button, string title)
        {
            // In a matching form, First throws if no visible button carries that text, so a
            // missing button fails the test instead of leaving the dialog open.
            return Answer<Form>(form => MainFormHarness.Controls(form).OfType<Button>().First(cp => cp.Text == button && cp.Visible).PerformClick(), title);
        }

        /// <summary>
        /// Walks a first start from nothing: no profile, a database environment added through the
        /// environment manager and wizard, login, and the licence dialogs. Then it checks that the
        /// schema was created and that a folder survives a restart.
        /// </summary>
        [Fact]
        public void DatabaseEnvironmentAddedInTheManagerGetsTheSchemaAndKeepsItsItemsOverARestart()
        {
            // a new start: no profile, no environment chosen
            ProfileAccessor.Profile.CurrentEnvironment = string.Empty;
            // The profile is saved and then its file deleted, so the program's start finds no
            // profile file.
            ProfileAccessor.SaveProfile();
            File.Delete(ProfileAccessor.ProfileFilePath);
            DataAccessor.StartEnvironment = string.Empty;
            // Reads strings from the console assembly's resources by name, so titles are matched
            // against the same text the program shows.
            Func<string, string> console = name => new System.Resources.ResourceManager("CloudAdminConsole.Properties.Resources", typeof(CloudAdminConsole.MainForm).Assembly).GetString(name);

            // StartProgram receives the command line and the responders for the dialogs this start
            // opens; the run must end with exit code 0.
            Assert.Equal(0, MainFormHarness.StartProgram(new[] { "/profilefile:" + ProfileAccessor.ProfileFilePath },
                Press("OK", CloudAdminUI.Properties.Resources.Information),
                // Add > Database in the list's context menu
                Answer<EnvironmentManager>(form => MainFormHarness.Controls(form).Select(cp => cp.ContextMenuStrip).First(cp => cp != null).Items
                    .OfType<ToolStripMenuItem>().SelectMany(cp => cp.DropDownItems.OfType<ToolStripItem>()).Single(cp => cp.Name == "databaseToolStripMenuItem").PerformClick()),
                Answer<DatabaseWizard>(form =>
                {
                    // The wizard's text boxes are taken in control order and filled in that order:
                    // name, host and port, database, user, password.
                    TextBoxX[] fields = MainFormHarness.Controls(form).OfType<TextBoxX>().ToArray();
                    // Select is lazy; ToList forces the assignments to run.
                    new[] { "Central", "127.0.0.1:3306", m_Database, "cloudadmin", "cloudadmin" }.Select((text, i) => fields[i].Text = text).ToList();
                    MainFormHarness.Controls(form).OfType<Button>().Single(cp => cp.Text == CloudAdminUI.Properties.Resources.DatabaseWizard_TestConnection).PerformClick();
                    form.AcceptButton.PerformClick();
                }),
                Press("OK", CloudAdminUI.Properties.Resources.DatabaseWizard_Title),
                Answer<LoginDialog>(form => form.AcceptButton.PerformClick()),
                Press("OK", console("ErrorValidatingLicense")),
                Press("OK", console("LicenseNotValidTitle")),
                Press("Cancel", "Open")));
            // The wizard must have created exactly ten tables in the new database, counted through
            // information_schema.
            Assert.Equal(10L, Convert.ToInt64(Sql(Server, "SELECT COUNT(*) FROM information_schema.tables WHERE table_schema = '" + m_Database + "'")));

            // behind the licence check: a folder made in the main window is read back by the next start
            ProfileAccessor.ResetProfile();
            // Single requires that the wizard added exactly one environment; its stored connection
            // string drives the harness.
            string connectionString = EnvironmentAccessor.ReadAllEnvironments().Single().ConnectionString;
            // Finds the top-level "Connections" node; Single fails if there is none or more than
            // one.
            Func<AdvTree, Node> connections = tree => tree.Nodes.Cast<Node>().Single(cp => cp.Text == "Connections");
            using (MainFormHarness h = new MainFormHarness(connectionString, null, null, EnvironmentTypes.Database))
            {
                h.Click(h.Form.NavigationTree, () => connections(h.Form.NavigationTree));
                // The answer is registered before the menu command runs, so the properties dialog
                // opened for the new folder is named "Prod" and accepted.
                h.Answer<CustomPropertiesDialog>(form =>
                {
                    MainFormHarness.Controls(form).OfType<TextBoxX>().First(cp => cp.Visible).Text = "Prod";
                    form.AcceptButton.PerformClick();
                });
                // Aggregate walks the menu path. For "Edit" the seed is null, so the lookup starts
                // from the "barMenu" tool strip's items. For "New" and "Folder" it searches the
                // previous item's drop-down items. The "&" of mnemonics is stripped before
                // comparing, and only Available items count.
                h.Run(() => new[] { "Edit", "New", "Folder" }.Aggregate((ToolStripItem)null, (item, text) =>
                    ((item as ToolStripDropDownItem)?.DropDownItems ?? MainFormHarness.Controls(h.Form).OfType<ToolStrip>().Single(cp => cp.Name == "barMenu").Items)
                    .Cast<ToolStripItem>().Single(cp => cp.Available && cp.Text.Replace("&", "") == text)).PerformClick());
                // Answered confirms the registered dialog answer was used.
                Assert.True(h.Answered);
                h.Close();
                // A second harness on the same connection string reads the tree again; only the
                // "Prod" folder may stand under Connections.
                using (MainFormHarness again = new MainFormHarness(connectionString, null, h, EnvironmentTypes.Database))
                    Assert.Equal(new[] { "Prod" }, again.Run(() => connections(again.Form.NavigationTree).Nodes.Cast<Node>().Select(cp => cp.Text).ToArray()));
            }
        }

        /// <summary>
        /// An environment protected by Windows logon, with the database's internal settings
        /// changed, must show the login dialog at start. Cancelling that dialog still ends the
        /// program with exit code 0.
        /// </summary>
        [Fact]
        public void AWindowsLogonToADatabaseWithAnEnforcedPasswordAsksForTheLoginOnceItsPassThroughFails()
        {
            EnvironmentAccessor.StartCustomEnvironment(m_ConnectionString, "Central", EnvironmentTypes.Custom);
            // Initialize opens the test database so the internal settings below are written into
            // it.
            Assert.True(DataAccessor.Initialize(string.Empty));
            CloudAdminCommon.DataObjects.InternalSettings settings = ConfigDataAccessor.InternalSettings;
            settings.UPConfig = "internal users";
            // The changed settings object is assigned back so the setter stores it.
            ConfigDataAccessor.InternalSettings = settings;
            EnvironmentAccessor.AddEnvironment(new EnvironmentData { EnvironmentName = "Central", EnvironmentType = EnvironmentTypes.Central, EnvironmentProtection = EnvironmentProtectionTypes.Windows, ConnectionString = m_ConnectionString });
            // The saved profile names "Central" as the current environment, so the start opens it
            // straight away.
            ProfileAccessor.Profile.CurrentEnvironment = "Central";
            ProfileAccessor.SaveProfile();

            Assert.Equal(0, MainFormHarness.StartProgram(new[] { "/profilefile:" + ProfileAccessor.ProfileFilePath }, Answer<LoginDialog>(form => form.CancelButton.PerformClick())));
        }

        /// <summary>
        /// Two accessors on one database: the static DataAccessor stands for the first program and
        /// a DatabaseDataAccessor for the second.
        /// </summary>
        [Fact]
        public void TwoProgramsOnOneDatabaseSeeEachOthersChangesAfterRefresh()
        {
            // the first program is started with /dcs, the second works on the same database
            EnvironmentAccessor.StartCustomEnvironment(m_ConnectionString, "Central", EnvironmentTypes.Custom);
            Assert.True(DataAccessor.Initialize(string.Empty));
            DatabaseDataAccessor other = new DatabaseDataAccessor(m_ConnectionString);

            Guid first = Add("from the first");
            // The second accessor reads the first one's new item at once from the database.
            Assert.Equal("from the first", other.BaseItemGet(first, Guid.Empty).Text);

            BaseItem second = new BaseItem { ItemId = Guid.NewGuid(), ParentItemId = first, NodeTypeId = NodeTypeIds.Connection, Text = "from the second" };
            other.BaseItemSet(second);
            // The static accessor does not report the second program's child until ClearCache;
            // after it, the child appears once.
            Assert.Empty(DataAccessor.BaseItemGetChilds(first));
            DataAccessor.ClearCache();
            Assert.Equal("from the second", Assert.Single(DataAccessor.BaseItemGetChilds(first)).Text);
        }

        [Fact]
        public void ChangesMadeOfflineAreWrittenToTheDatabaseWhenItAnswersAgain()
        {
            // The same connection string with port 1, where no server listens, so connecting
            // fails.
            string unreachable = Server.Replace("Port=3306", "Port=1") + ";Database=" + m_Database;
            EnvironmentAccessor.StartCustomEnvironment(m_ConnectionString, "Central", EnvironmentTypes.Custom);
            Assert.True(DataAccessor.Initialize(string.Empty));
            DataAccessor.ReadOfflineChanges();
            Guid online = Add("online");

            // Switching to offline must create the offline file and keep serving items already
            // stored.
            DataAccessor.SwitchToOffline();
            Assert.True(DataAccessor.ExistOfflineFile());
            Assert.Equal("online", DataAccessor.BaseItemGet(online).Text);
            Guid offline = Add("offline");
            Assert.True(DataAccessor.OfflineChangesExists());
            DatabaseDataAccessor database = new DatabaseDataAccessor(m_ConnectionString);
            // An item added offline stays out of the database until it is synchronised.
            Assert.Null(database.BaseItemGet(offline, Guid.Empty));

            // the server does not answer: offline work goes on
            EnvironmentAccessor.StartCustomEnvironment(unreachable, "Central", EnvironmentTypes.Custom);
            // With the server unreachable, reconnecting returns false and the accessor stays
            // offline, still serving the offline item.
            Assert.False(DataAccessor.TryReconnectFromOffline());
            Assert.True(DataAccessor.Offline);
            Assert.Equal("offline", DataAccessor.BaseItemGet(offline).Text);

            // it answers again: going online offers the sync, which writes the journal
            EnvironmentAccessor.StartCustomEnvironment(m_ConnectionString, "Central", EnvironmentTypes.Custom);
            // With the reachable connection string, reconnecting returns true and leaves offline
            // mode.
            Assert.True(DataAccessor.TryReconnectFromOffline());
            Assert.False(DataAccessor.Offline);
            // The offline changes are saved before OfflineSync runs. After SyncChecked the item is
            // in the database and no offline changes remain.
            DataAccessor.SaveOfflineChanges();
            Assert.True(new OfflineSync().SyncChecked());
            Assert.Equal("offline", database.BaseItemGet(offline, Guid.Empty).Text);
            Assert.False(DataAccessor.OfflineChangesExists());

            // a start while the server is stopped: the login's check finds the database unavailable
            EnvironmentAccessor.StartCustomEnvironment(unreachable, "Central", EnvironmentTypes.Custom);
            // Initialize still returns true against the unreachable server; only the version check
            // reports the database as not available.
            Assert.True(DataAccessor.Initialize(string.Empty));
            Assert.Equal(VersionCheck.DBNotAvailable, Check());
        }
    }
}
