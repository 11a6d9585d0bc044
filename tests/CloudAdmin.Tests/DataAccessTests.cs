/*
 * Tests the jobs of a file environment through the static DataAccessor: creating and reopening
 * files, passwords, backups, removal and copying, logs, offline journaling and export, and
 * security groups. Each test opens a data file in its own temporary folder through Open, and
 * reopening with Open rereads the file from disk, which is how persistence is proved. The
 * constructor and Dispose reset the static Offline flag and OfflineFile around each test.
 * AnswerDialog lets a test pass through code that shows a modal dialog by clicking one of its
 * buttons from a timer.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminAPI.Security;
using CloudAdminCommon.Access;
using CloudAdminDataAccess;
using CommonHelper.Helper;
using Xunit;

namespace CloudAdmin.Tests
{
    /// <summary>The jobs of a file environment, through the DataAccessor facade on data files made here.</summary>
    [Collection("DataAccessor")]
    public class DataAccessTests : IDisposable
    {
        readonly string m_Dir = Path.Combine(Path.GetTempPath(), "DataAccessTests-" + Guid.NewGuid());
        readonly string m_File;

        public DataAccessTests()
        {
            Directory.CreateDirectory(m_Dir);
            // The data file lies in an "env" subfolder, which the constructor does not create.
            m_File = Path.Combine(m_Dir, "env", "data.xml");
            // OfflineFile is aimed into the test folder so that the offline tests write only
            // there.
            DataAccessor.OfflineFile = Path.Combine(m_Dir, "offline.xml");
            DataAccessor.Offline = false;
        }

        public void Dispose()
        {
            // One test switches Offline on; resetting it here keeps later tests online even when
            // that test fails before switching it back.
            DataAccessor.Offline = false;
            Directory.Delete(m_Dir, true);
        }

        /// <summary>
        /// EnvironmentFile is set again on every call, so calling Open a second time reloads the
        /// same file rather than keeping the loaded data.
        /// </summary>
        bool Open(string password = "")
        {
            DataAccessor.EnvironmentFile = m_File;
            return DataAccessor.Initialize(password);
        }

        static Guid Add(string text, Guid parentId, Guid nodeTypeId)
        {
            BaseItem item = new BaseItem { ItemId = Guid.NewGuid(), ParentItemId = parentId, NodeTypeId = nodeTypeId, Text = text };
            DataAccessor.BaseItemSet(item);
            return item.ItemId;
        }

        static void SetProperties(Guid itemId, Guid propertiesId, string xml)
        {
            DataAccessor.PropertiesSet(new PropertiesItemData { ItemId = itemId, PropertiesId = propertiesId, XmlData = xml });
        }

        static Guid Root(Guid folderTypeId)
        {
            return DataAccessor.GetRootItem(folderTypeId).ItemId;
        }

        [Fact]
        public void NewFileKeepsFoldersConnectionsCredentialsAndPropertiesAfterReopening()
        {
            Assert.True(Open());
            int fileVersion = 0, currentVersion = 0;
            Exception ex = null;
            // A freshly created file must pass the source and version check; the ref values are
            // only filled in by the call.
            Assert.Equal(VersionCheck.Valid, DataAccessor.CheckDataSourceAndVersion(ref ex, ref fileVersion, ref currentVersion));
            // A new file gets exactly these four root folders, in this order.
            Assert.Equal(new[] { "Credentials", "Connections", "Applications", "Favorites" }, DataAccessor.GetRootItems().Select(cp => cp.Text));

            Guid folder = Add("Servers", Root(NodeTypeIds.FolderConnections), NodeTypeIds.FolderConnections);
            Guid connection = Add("srv1", folder, NodeTypeIds.Connection);
            Guid credential = Add("admin", Root(NodeTypeIds.FolderCredentials), NodeTypeIds.Credential);
            SetProperties(connection, NodeRolePropertyIds.ConnectionProperties, "<ConnectionProperties><Destination>srv1</Destination></ConnectionProperties>");

            // Reopening rereads everything from disk, so the asserts below prove the data was
            // saved.
            Assert.True(Open());
            Assert.Equal(4, DataAccessor.GetRootItems().Count);
            Assert.Equal(new[] { "srv1" }, DataAccessor.BaseItemGetChilds(folder).Select(cp => cp.Text));
            Assert.Equal(NodeTypeIds.Credential, DataAccessor.BaseItemGet(credential).NodeTypeId);
            Assert.Contains("<Destination>srv1</Destination>", DataAccessor.PropertiesGet(connection, NodeTypeIds.Connection, NodeRolePropertyIds.ConnectionProperties));
        }

        [Fact]
        public void PasswordProtectedFileOpensOnlyWithItsPasswordAndWrongOneLeavesItAlone()
        {
            Assert.True(Open());
            Guid connection = Add("srv 1.lan", Root(NodeTypeIds.FolderConnections), NodeTypeIds.Connection);
            DataAccessor.ChangeEnvPassword("s3cret");
            // Once a password is set, the item text must no longer appear as plain text in the
            // file.
            Assert.DoesNotContain("srv 1.lan", File.ReadAllText(m_File));

            byte[] before = File.ReadAllBytes(m_File);
            Assert.False(Open("wrong"));
            Assert.True(DataAccessor.WrongPwd);
            // A failed open sets WrongPwd and must leave the file byte for byte unchanged.
            Assert.Equal(before, File.ReadAllBytes(m_File));

            Assert.True(Open("s3cret"));
            // A successful open clears the WrongPwd flag left by the failed attempt.
            Assert.False(DataAccessor.WrongPwd);
            Assert.Equal("srv 1.lan", DataAccessor.BaseItemGet(connection).Text);
        }

        [Fact]
        public void UnreadableFileOffersItsBackupWhichIsRestoredWhenAccepted()
        {
            Assert.True(Open());
            Guid connection = Add("srv1", Root(NodeTypeIds.FolderConnections), NodeTypeIds.Connection);
            Assert.True(Open());
            // The second open leaves a ".bak" copy beside the file, which the damage below depends
            // on.
            Assert.True(File.Exists(m_File + ".bak"));

            File.WriteAllText(m_File, "damaged");
            // Opening the damaged file shows a modal question; AnswerDialog clicks "Yes" to accept
            // the backup, and the item saved earlier must be readable again.
            Assert.True(AnswerDialog("Yes", () => Open()));
            Assert.Equal("srv1", DataAccessor.BaseItemGet(connection).Text);
        }

        [Fact]
        public void DeletingAFolderRemovesItsChildrenAndPropertiesWhileACopyKeepsThem()
        {
            Assert.True(Open());
            Guid connections = Root(NodeTypeIds.FolderConnections);
            Guid folder = Add("Old", connections, NodeTypeIds.FolderConnections);
            Guid other = Add("New", connections, NodeTypeIds.FolderConnections);
            Guid connection = Add("srv1", folder, NodeTypeIds.Connection);
            SetProperties(connection, NodeRolePropertyIds.ConnectionProperties, "<ConnectionProperties />");
            DataAccessor.BaseItemRolesAdd(connection, NodeRoleIds.RemoteAccessHTTP);

            // The copy is made before the removal, so it must survive with its own properties and
            // roles.
            IBaseItem copy = DataAccessor.ItemCopy(DataAccessor.BaseItemGet(connection), other);
            DataAccessor.StartTransaction();
            // Both the connection and its folder are removed in one transaction; the test requires
            // the call to return true.
            Assert.True(DataAccessor.BaseItemRemoveList(new List<Guid> { connection, folder }, null));
            DataAccessor.EndTransaction(true);

            Assert.True(Open());
            Assert.Null(DataAccessor.BaseItemGet(folder));
            Assert.Null(DataAccessor.BaseItemGet(connection));
            // Removing an item must also remove its properties and roles, while the copy made
            // earlier keeps them.
            Assert.Empty(DataAccessor.PropertiesGetAll(connection));
            Assert.Null(DataAccessor.BaseItemRolesGet(connection));
            Assert.Equal("srv1", DataAccessor.BaseItemGetChilds(other).Single().Text);
            Assert.Equal("<ConnectionProperties />", DataAccessor.PropertiesGet(copy.ItemId, NodeTypeIds.Connection, NodeRolePropertyIds.ConnectionProperties));
            Assert.Equal(new[] { NodeRoleIds.RemoteAccessHTTP }, DataAccessor.BaseItemRolesGet(copy.ItemId));
        }

        [Fact]
        public void LogsAreListedByTypeItemDatesAndUserAndRemovedByAge()
        {
            Assert.True(Open());
            Guid a = Add("A", Root(NodeTypeIds.FolderConnections), NodeTypeIds.Connection);
            Guid b = Add("B", Root(NodeTypeIds.FolderConnections), NodeTypeIds.Connection);
            DataAccessor.AddLogbookItem(a, "today");
            // These two entries are dated ten days back; only the first has the Computer type.
            AddLog(LogTypes.Computer, b, -10, "old", "alice");
            AddLog(LogTypes.Error, b, -10, "error", "alice");

            Assert.True(Open());
            // Guid.Empty with MaxValue for both dates applies no item or date filter, so both
            // Computer entries count and the Error entry does not.
            Assert.Equal(2, Details(DataAccessor.LogsGet(LogTypes.Computer, Guid.Empty, DateTime.MaxValue, DateTime.MaxValue)).Length);
            Assert.Equal(new[] { "today" }, Details(DataAccessor.LogsGet(LogTypes.Computer, a, DateTime.MaxValue, DateTime.MaxValue)));
            // The range of 20 to 5 days back contains only the ten-day-old entry.
            Assert.Equal(new[] { "old" }, Details(DataAccessor.LogsGet(LogTypes.Computer, Guid.Empty, DateTime.Now.AddDays(-20), DateTime.Now.AddDays(-5))));
            // Only "old" was logged as "alice"; "today" came from AddLogbookItem, which sets no
            // user here.
            Assert.Equal(new[] { "old" }, Details(DataAccessor.LogsGet(LogTypes.Computer, Guid.Empty, DateTime.MaxValue, DateTime.MaxValue, null, "alice")));

            // Computer entries older than five days are removed; the Error entry of the same age
            // must remain because removal is per type.
            DataAccessor.LogsRemoveByDays(LogTypes.Computer, 5);
            Assert.True(Open());
            Assert.Equal(new[] { "today" }, Details(DataAccessor.LogsGet(LogTypes.Computer, Guid.Empty, DateTime.MaxValue, DateTime.MaxValue)));
            Assert.Equal(new[] { "error" }, Details(DataAccessor.LogsGet(LogTypes.Error, Guid.Empty, DateTime.MaxValue, DateTime.MaxValue)));
        }

        [Fact]
        public void LogsRemoveByCountKeepsTheNewestEntries()
        {
            Assert.True(Open());
            AddLog(LogTypes.Computer, Guid.Empty, -3, "3 days", "bob");
            AddLog(LogTypes.Computer, Guid.Empty, -1, "1 day", "bob");
            AddLog(LogTypes.Computer, Guid.Empty, -2, "2 days", "bob");

            // Keeping the newest two drops the three-day entry, even though the entries were not
            // added in date order.
            DataAccessor.LogsRemoveByCount(LogTypes.Computer, 2);
            // The read order is not part of what is tested, so the details are sorted before
            // comparing.
            Assert.Equal(new[] { "1 day", "2 days" }, Details(DataAccessor.LogsGet(LogTypes.Computer, Guid.Empty, DateTime.MaxValue, DateTime.MaxValue)).OrderBy(cp => cp));
        }

        [Fact]
        public void ChangesMadeOfflineAreJournaledSavedAndReadBackNewestFirst()
        {
            Assert.True(Open());
            Guid connections = Root(NodeTypeIds.FolderConnections);
            // The offline journal is read while still online, before Offline is switched on.
            DataAccessor.ReadOfflineChanges();
            DataAccessor.Offline = true;
            Guid connection = Add("srv1", connections, NodeTypeIds.Connection);
            SetProperties(connection, NodeRolePropertyIds.ConnectionProperties, "<ConnectionProperties />");
            // The journal must keep the add, the properties write and the removal as three
            // separate entries.
            DataAccessor.BaseItemRemove(connection);
            DataAccessor.SaveOfflineChanges();
            DataAccessor.Offline = false;

            Assert.True(DataAccessor.ReadOfflineChanges());
            Assert.True(DataAccessor.OfflineChangesExists());
            List<OfflineChangeItem> changes = DataAccessor.OfflineChangesGet();
            // Changes come back newest first: the removal, then the properties add, then the item
            // add.
            Assert.Equal(new[] { ChangeActionTypes.Remove, ChangeActionTypes.Add, ChangeActionTypes.Add }, changes.Select(cp => cp.ChangeAction).ToArray());
            Assert.Equal(new[] { ChangeDestinationTypes.BaseItem, ChangeDestinationTypes.Properties, ChangeDestinationTypes.BaseItem }, changes.Select(cp => cp.ChangeDestination).ToArray());
            // The oldest entry, last in the list, carries the added item serialized as XML in
            // NewData.
            Assert.Equal("srv1", ((BaseItem)SerializerFunctions.GetObjectFromXmlString(typeof(BaseItem), changes[2].NewData)).Text);
        }

        [Fact]
        public void CurrentDataIsExportedToTheOfflineCopyWhichOpensOffline()
        {
            Assert.True(Open());
            Guid connection = Add("srv1", Root(NodeTypeIds.FolderConnections), NodeTypeIds.Connection);
            SetProperties(connection, NodeRolePropertyIds.ConnectionProperties, "<ConnectionProperties />");
            DataAccessor.PropertiesUsageSet(new PropertiesItemUsage { ItemId = connection, PropertiesId = NodeRolePropertyIds.BaseDisplay, UsageType = PropertiesUsageTypes.Inherited });
            DataAccessor.BaseItemRolesAdd(connection, NodeRoleIds.RemoteAccessHTTP);

            DataAccessor.SaveCurrentDataToOfflineFile();
            Assert.True(DataAccessor.ExistOfflineFile());
            // InitializeOfflineData loads the exported copy, which must hold the item, its
            // properties, its Inherited usage and its role.
            Assert.True(DataAccessor.InitializeOfflineData());
            Assert.Equal("srv1", DataAccessor.BaseItemGet(connection).Text);
            Assert.Equal("<ConnectionProperties />", DataAccessor.PropertiesGet(connection, NodeTypeIds.Connection, NodeRolePropertyIds.ConnectionProperties));
            Assert.Equal(PropertiesUsageTypes.Inherited, DataAccessor.PropertiesUsageGet(connection, NodeRolePropertyIds.BaseDisplay).UsageType);
            Assert.Equal(new[] { NodeRoleIds.RemoteAccessHTTP }, DataAccessor.BaseItemRolesGet(connection));
        }

        [Fact]
        public void SecurityIdentsApplyToTheUsersGroupsAndAreInheritedFromTheParent()
        {
            Assert.True(Open());
            Guid folder = Add("Folder", Root(NodeTypeIds.FolderConnections), NodeTypeIds.FolderConnections);
            Guid inside = Add("srv1", folder, NodeTypeIds.Connection);
            Guid outside = Add("srv2", Root(NodeTypeIds.FolderConnections), NodeTypeIds.Connection);
            // Before any group is defined or assigned, the test expects the ident to be allowed.
            Assert.True(DataAccessor.SecurityItemIsAllowedForIdent(outside, "_Edit_"));

            SecurityGroup group = new SecurityGroup { GroupId = Guid.NewGuid(), Groupname = "Operators" };
            DataAccessor.SecurityGroupSet(group);
            // The ident is granted on the folder only, so the connection inside must inherit it
            // from its parent.
            DataAccessor.SecurityIdentsOfGroupSet(new SecurityGroupAssignments { GroupId = group.GroupId, ItemId = folder, SecurityIdents = new List<string> { "_Edit_" } });
            // The current user is placed in this one group only, so rights not granted to it are
            // denied.
            DataAccessor.AssignedGroups = new List<Guid> { group.GroupId };

            Assert.True(DataAccessor.SecurityItemIsAllowedForIdent(inside, "_Edit_"));
            Assert.False(DataAccessor.SecurityItemIsAllowedForIdent(inside, "_Delete_"));
            Assert.False(DataAccessor.SecurityItemIsAllowedForIdent(outside, "_Edit_"));
            // Membership in the admin group allows the ident even where no assignment grants it.
            DataAccessor.AssignedGroups = new List<Guid> { SecurityGroup.AdminGroupId };
            Assert.True(DataAccessor.SecurityItemIsAllowedForIdent(outside, "_Edit_"));
        }

        static void AddLog(LogTypes type, Guid itemId, int days, string details, string user)
        {
            // Timestamp is set to a day offset from now, and the date-range and age tests rely on
            // that timestamp being kept.
            DataAccessor.LogsAdd(new LogItem { LogType = type, ItemId = itemId, ItemName = "", Username = user, Computername = "pc", Details = details, Timestamp = DateTime.Now.AddDays(days), SetTimestampByCode = true });
        }

        static string[] Details(List<LogItem> logs)
        {
            return logs.Select(cp => cp.Details).ToArray();
        }

        /// <summary>Runs the action while a timer presses the named button of the dialog it opens.</summary>
        internal static T AnswerDialog<T>(string button, Func<T> action)
        {
            // A Windows Forms Timer ticks through the message loop, so it keeps firing while a
            // modal dialog opened by the action runs its own loop on this thread.
            using (Timer timer = new Timer { Interval = 100 })
            {
                timer.Tick += (s, e) =>
                {
                    // The open forms are copied to a list first, because clicking a button can
                    // close a form while the loop still runs.
                    foreach (Form form in Application.OpenForms.Cast<Form>().ToList())
                    {
                        // Buttons can sit inside panels, so every nested control is searched for
                        // one with exactly the given text.
                        Button answer = Controls(form).OfType<Button>().FirstOrDefault(cp => cp.Text == button);
                        if (answer != null)
                            answer.PerformClick();
                    }
                };
                timer.Start();
                // The timer is disposed when the action returns, so no clicks reach later dialogs.
                return action();
            }
        }

        static IEnumerable<Control> Controls(Control parent)
        {
            // Walks the controls depth first, yielding each child before its own children.
            foreach (Control child in parent.Controls)
            {
                yield return child;
                foreach (Control grandChild in Controls(child))
                    yield return grandChild;
            }
        }
    }
}
