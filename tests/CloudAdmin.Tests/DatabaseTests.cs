using System;
using System.IO;
using CloudAdminAPI.Access;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminCommon.Access;
using CloudAdminCommon.Config;
using CloudAdminCommon.User;
using CloudAdminDataAccess;
using CloudAdminUI.Dialogs;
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
        const string Server = "Server=127.0.0.1;Port=3306;User ID=cloudadmin;Password=cloudadmin";
        readonly string m_Dir = Path.Combine(Path.GetTempPath(), "DatabaseTests-" + Guid.NewGuid());
        readonly string m_Database = "cloudadmin_t" + Guid.NewGuid().ToString("N").Substring(0, 12);
        readonly string m_ConnectionString;

        public DatabaseTests()
        {
            Directory.CreateDirectory(m_Dir);
            ProfileAccessor.ProfileFilePath = Path.Combine(m_Dir, "Profile.xml");
            DataAccessor.OfflineFile = Path.Combine(m_Dir, "offline.xml");
            DataAccessor.Offline = false;
            MessagesAccessor.Messages = new MessageHandler();
            m_ConnectionString = Server + ";Database=" + m_Database;
            Sql(Server, "CREATE DATABASE " + m_Database);
        }

        public void Dispose()
        {
            DataAccessor.Offline = false;
            Sql(Server, "DROP DATABASE " + m_Database);
            Directory.Delete(m_Dir, true);
        }

        static object Sql(string connectionString, string sql)
        {
            using (MySqlConnection connection = new MySqlConnection(connectionString))
            {
                connection.Open();
                return new MySqlCommand(sql, connection).ExecuteScalar();
            }
        }

        static Guid Add(string text)
        {
            BaseItem item = new BaseItem { ItemId = Guid.NewGuid(), ParentItemId = DataAccessor.GetRootItem(NodeTypeIds.FolderConnections).ItemId, NodeTypeId = NodeTypeIds.Connection, Text = text };
            DataAccessor.BaseItemSet(item);
            return item.ItemId;
        }

        static VersionCheck Check()
        {
            Exception ex = null;
            int fileVersion = 0, currentVersion = 0;
            return DataAccessor.CheckDataSourceAndVersion(ref ex, ref fileVersion, ref currentVersion);
        }

        [Fact]
        public void DatabaseEnvironmentAddedInTheManagerGetsTheSchemaAndKeepsItsDataOverARestart()
        {
            // as the environment manager adds a database environment and connects to it
            EnvironmentData environment = new EnvironmentData { EnvironmentName = "Central", EnvironmentType = EnvironmentTypes.Database, ConnectionString = m_ConnectionString };
            Assert.True(EnvironmentAccessor.AddEnvironment(environment));
            ProfileAccessor.Profile.CurrentEnvironment = environment.EnvironmentName;
            ProfileAccessor.SaveProfile();

            Assert.True(DataAccessor.Initialize(string.Empty));
            Assert.Equal(10L, Convert.ToInt64(Sql(Server, "SELECT COUNT(*) FROM information_schema.tables WHERE table_schema = '" + m_Database + "'")));
            Assert.Equal(VersionCheck.Valid, Check());
            Assert.True(UserLogin.InitPassThrough());
            Guid userId = DataAccessor.UserId;
            Assert.NotEqual(Guid.Empty, userId);
            Guid connection = Add("srv1");
            DataAccessor.PropertiesSet(new PropertiesItemData { ItemId = connection, PropertiesId = NodeRolePropertyIds.ConnectionProperties, XmlData = "<ConnectionProperties />" });
            DataAccessor.BaseItemRolesAdd(connection, NodeRoleIds.RemoteAccessHTTP);

            // a restart: the profile and the store are read anew
            ProfileAccessor.ResetProfile();
            DataAccessor.UserId = Guid.Empty;
            Assert.True(DataAccessor.Initialize(string.Empty));
            Assert.True(UserLogin.InitPassThrough());
            Assert.Equal(userId, DataAccessor.UserId);
            Assert.Equal("srv1", DataAccessor.BaseItemGet(connection).Text);
            Assert.Equal("<ConnectionProperties />", DataAccessor.PropertiesGet(connection, NodeTypeIds.Connection, NodeRolePropertyIds.ConnectionProperties));
            Assert.Equal(new[] { NodeRoleIds.RemoteAccessHTTP }, DataAccessor.BaseItemRolesGet(connection));
        }

        [Fact]
        public void TwoProgramsOnOneDatabaseSeeEachOthersChangesAfterRefresh()
        {
            // the first program is started with /dcs, the second works on the same database
            EnvironmentAccessor.StartCustomEnvironment(m_ConnectionString, "Central", EnvironmentTypes.Custom);
            Assert.True(DataAccessor.Initialize(string.Empty));
            DatabaseDataAccessor other = new DatabaseDataAccessor(m_ConnectionString);

            Guid first = Add("from the first");
            Assert.Equal("from the first", other.BaseItemGet(first, Guid.Empty).Text);

            BaseItem second = new BaseItem { ItemId = Guid.NewGuid(), ParentItemId = first, NodeTypeId = NodeTypeIds.Connection, Text = "from the second" };
            other.BaseItemSet(second);
            Assert.Empty(DataAccessor.BaseItemGetChilds(first));
            DataAccessor.ClearCache();
            Assert.Equal("from the second", Assert.Single(DataAccessor.BaseItemGetChilds(first)).Text);
        }

        [Fact]
        public void ChangesMadeOfflineAreWrittenToTheDatabaseWhenItAnswersAgain()
        {
            string unreachable = Server.Replace("Port=3306", "Port=1") + ";Database=" + m_Database;
            EnvironmentAccessor.StartCustomEnvironment(m_ConnectionString, "Central", EnvironmentTypes.Custom);
            Assert.True(DataAccessor.Initialize(string.Empty));
            DataAccessor.ReadOfflineChanges();
            Guid online = Add("online");

            DataAccessor.SwitchToOffline();
            Assert.True(DataAccessor.ExistOfflineFile());
            Assert.Equal("online", DataAccessor.BaseItemGet(online).Text);
            Guid offline = Add("offline");
            Assert.True(DataAccessor.OfflineChangesExists());
            DatabaseDataAccessor database = new DatabaseDataAccessor(m_ConnectionString);
            Assert.Null(database.BaseItemGet(offline, Guid.Empty));

            // the server does not answer: offline work goes on
            EnvironmentAccessor.StartCustomEnvironment(unreachable, "Central", EnvironmentTypes.Custom);
            Assert.False(DataAccessor.TryReconnectFromOffline());
            Assert.True(DataAccessor.Offline);
            Assert.Equal("offline", DataAccessor.BaseItemGet(offline).Text);

            // it answers again: going online offers the sync, which writes the journal
            EnvironmentAccessor.StartCustomEnvironment(m_ConnectionString, "Central", EnvironmentTypes.Custom);
            Assert.True(DataAccessor.TryReconnectFromOffline());
            Assert.False(DataAccessor.Offline);
            DataAccessor.SaveOfflineChanges();
            Assert.True(new OfflineSync().SyncChecked());
            Assert.Equal("offline", database.BaseItemGet(offline, Guid.Empty).Text);
            Assert.False(DataAccessor.OfflineChangesExists());

            // a start while the server is stopped: the login's check finds the database unavailable
            EnvironmentAccessor.StartCustomEnvironment(unreachable, "Central", EnvironmentTypes.Custom);
            Assert.True(DataAccessor.Initialize(string.Empty));
            Assert.Equal(VersionCheck.DBNotAvailable, Check());
        }
    }
}
