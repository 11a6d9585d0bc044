/*
 * Sets up a throwaway data file and silent-mode output for the sync tests, then runs CSV and
 * directory syncs both from the running main window and through the plug-in's silent sync.
 * SyncTestEnvironment points the static DataAccessor and ConfigDataAccessor at a fresh temp
 * directory and reads back what a sync wrote. Its static helpers create items and store or read
 * their XML-serialized properties. ProgramUi reaches the main window's and the properties dialog's
 * private fields by reflection, runs every UI step on the harness's thread through Run, and polls
 * with WaitUntil. Tests that need a directory start a local slapd, load LDIF entries with ldapadd,
 * and point GetDirProvider.Server at its port.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Windows.Forms;
using CloudAdminAPI.Access;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Helper;
using CloudAdminUI.Dialogs;
using CommonHelper.Helper;
using CommonHelper.License;
using DevComponents.AdvTree;
using PlugInSync.Controls;
using PlugInSync.DataObjects;
using Xunit;

namespace CloudAdmin.Tests
{
    /// <summary>A data file with the silent-mode output the sync jobs write their result to, for the sync tests.</summary>
    public class SyncTestEnvironment : IDisposable
    {
        /// <summary>
        /// Each environment gets its own directory under the temp path, so the data file, the
        /// output file and any CSV or slapd files of one test never collide with another's; Dispose
        /// deletes the whole directory recursively.
        /// </summary>
        public readonly string Dir = Path.Combine(Path.GetTempPath(), "SyncTests-" + Guid.NewGuid());
        public readonly string OutputFile;

        /// <summary>
        /// The order matters: the data file path is set before Initialize, which must succeed.
        /// Silent mode and its output file are switched on before any sync runs, so a sync's
        /// summary lands in OutputFile, where Output reads it back.
        /// </summary>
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

        /// <summary>
        /// Only the silent-mode switches are reset; DataAccessor.EnvironmentFile keeps its value
        /// until the next environment or harness sets it again.
        /// </summary>
        public void Dispose()
        {
            ConfigDataAccessor.RunInSilentMode = false;
            ConfigDataAccessor.SilentModeOutputFile = null;
            Directory.Delete(Dir, true);
        }

        /// <summary>
        /// Empty when no sync has written yet, or after a test deleted the file between two runs so
        /// that only the second run's summary is read.
        /// </summary>
        public string Output => File.Exists(OutputFile) ? File.ReadAllText(OutputFile) : string.Empty;

        /// <summary>
        /// Creates and stores a new item with a fresh id under the given parent. The caller picks
        /// the node type, so the same helper makes folders, connections and credentials.
        /// </summary>
        public static Guid AddItem(string text, Guid parentId, Guid nodeTypeId)
        {
            BaseItem item = new BaseItem { ItemId = Guid.NewGuid(), ParentItemId = parentId, NodeTypeId = nodeTypeId, Text = text };
            DataAccessor.BaseItemSet(item);
            return item.ItemId;
        }

        /// <summary>
        /// Places the folder directly under the root item of rootTypeId, using that same id as the
        /// folder's node type, then stores props as its properties page propertiesId.
        /// </summary>
        public static Guid AddFolder(Guid rootTypeId, string name, Guid propertiesId, object props)
        {
            Guid folder = AddItem(name, DataAccessor.GetRootItem(rootTypeId).ItemId, rootTypeId);
            SetProperties(folder, propertiesId, props);
            return folder;
        }

        /// <summary>
        /// The item sits under the credentials root and its text is the user name; the password
        /// goes through vSecureIT2.SetClearTextPassword before it is stored.
        /// </summary>
        public static Guid AddCredential(string username, string password)
        {
            Guid id = AddItem(username, DataAccessor.GetRootItem(NodeTypeIds.FolderCredentials).ItemId, NodeTypeIds.Credential);
            SetProperties(id, NodeRolePropertyIds.CredentialProperties, new CredentialsProperties { Username = username, Password = prileno.vSIT2.vSecureIT2.SetClearTextPassword(password) });
            return id;
        }

        /// <summary>
        /// Serializes by props' runtime type, so the stored XML matches the concrete class even
        /// though the parameter is typed object.
        /// </summary>
        public static void SetProperties(Guid itemId, Guid propertiesId, object props)
        {
            DataAccessor.PropertiesSet(new PropertiesItemData { ItemId = itemId, PropertiesId = propertiesId, XmlData = SerializerFunctions.GetXmlStringForObject(props.GetType(), props) });
        }

        /// <summary>
        /// Looks up the item's node type first because PropertiesGet takes it, then deserializes
        /// the XML into T. T must be the type the properties were saved as.
        /// </summary>
        public static T GetProperties<T>(Guid itemId, Guid propertiesId)
        {
            return (T)SerializerFunctions.GetObjectFromXmlString(typeof(T), DataAccessor.PropertiesGet(itemId, DataAccessor.BaseItemGet(itemId).NodeTypeId, propertiesId));
        }

        /// <summary>
        /// Returns the first direct child whose text matches exactly, or null when none does; the
        /// tests use null to check that a sync removed an item.
        /// </summary>
        public static IBaseItem Child(Guid parentId, string text)
        {
            return DataAccessor.BaseItemGetChilds(parentId).Find(cp => cp.Text == text);
        }
    }

    /// <summary>
    /// The user's steps in the running program (MainFormHarness) that the sync tests share: a folder's
    /// properties dialog opened from the navigation tree, one of its pages, the page's sync button,
    /// and the command line's sync as Program.Main runs it once the licence is checked.
    /// </summary>
    internal static class ProgramUi
    {
        /// <summary>A folder under the root of that type with the role whose pages it shows (credential folders show all).</summary>
        public static Guid AddFolder(Guid rootTypeId, string name, Guid roleId)
        {
            // Passing Guid.Empty as roleId adds no role.
            Guid folder = SyncTestEnvironment.AddItem(name, DataAccessor.GetRootItem(rootTypeId).ItemId, rootTypeId);
            if (roleId != Guid.Empty)
                DataAccessor.BaseItemRolesAdd(folder, roleId);
            return folder;
        }

        public static Node Find(NodeCollection nodes, Guid itemId)
        {
            return CloudAdminCommon.Helper.TreeHelper.GetNodeById(nodes, itemId);
        }

        /// <summary>Runs a menu item as a click on it does.</summary>
        public static void Click(DevComponents.DotNetBar.BaseItem item)
        {
            // OnItemClick is non-public, so it is called by reflection. If no such instance method
            // exists, GetMethod returns null and the Invoke call throws a NullReferenceException.
            typeof(DevComponents.DotNetBar.BaseItem).GetMethod("OnItemClick", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(item, null);
        }

        /// <summary>
        /// Walks from the runtime type up through each base type, because GetField with these flags
        /// does not return private fields declared on a base class. Throws MissingFieldException
        /// when no type in the chain declares the name, and InvalidCastException when the value is
        /// not a T.
        /// </summary>
        public static T Field<T>(object owner, string name)
        {
            for (Type type = owner.GetType(); type != null; type = type.BaseType)
            {
                FieldInfo field = type.GetField(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public);
                if (field != null)
                    return (T)field.GetValue(owner);
            }
            throw new MissingFieldException(owner.GetType().Name, name);
        }

        /// <summary>Selects the item in the navigation tree and chooses Properties in its context menu; the dialog stays open for the test.</summary>
        public static CustomPropertiesDialog OpenProperties(MainFormHarness h, Guid itemId)
        {
            // Selecting the node and clicking both happen on the UI thread through Run.
            // BeginInvoke queues the click, so Run returns even if the click then shows the dialog
            // modally.
            h.Run(() =>
            {
                h.Form.NavigationTree.SelectedNode = Find(h.Form.NavigationTree.Nodes, itemId);
                h.Form.BeginInvoke((Action)(() => Click(Field<DevComponents.DotNetBar.BaseItem>(h.Form, "buttonItemContextProperties"))));
            });
            CustomPropertiesDialog dialog = null;
            // Polls until a visible CustomPropertiesDialog is among the open forms; the lambda
            // assigns dialog as a side effect, so the form it found is returned.
            Assert.True(h.WaitUntil(() => (dialog = Application.OpenForms.OfType<CustomPropertiesDialog>().FirstOrDefault(cp => cp.Visible)) != null), "no properties dialog");
            return dialog;
        }

        /// <summary>Shows the dialog's page of that properties id, as a click on it in the dialog's tree does.</summary>
        public static T ShowPage<T>(MainFormHarness h, CustomPropertiesDialog dialog, Guid propertiesId) where T : Control
        {
            return h.Run(() =>
            {
                AdvTree tree = Field<AdvTree>(dialog, "advTree1");
                // Page nodes sit one level below the tree's top nodes, and each carries an
                // INodeRoleProperties in its Tag. Single throws if no visible page, or more than
                // one, has that properties id.
                tree.SelectedNode = tree.Nodes.Cast<Node>().SelectMany(cp => cp.Nodes.Cast<Node>()).Single(cp => cp.IsVisible && ((CloudAdminAPI.Interfaces.INodeRoleProperties)cp.Tag).RolePropertiesId == propertiesId);
                // Once the page node is selected, the dialog shows the page inside
                // panelDetailControl; Single expects exactly one control of type T there.
                return Field<Control>(dialog, "panelDetailControl").Controls.OfType<T>().Single();
            });
        }

        /// <summary>Presses the page's sync button: behind the licence check no licence is valid, so the
        /// check refuses with a LicenseException (what the code does; a program without a valid licence
        /// never gets this far). An async handler's exception reaches the UI thread's context.</summary>
        public static void PressSync(MainFormHarness h, Control page, string button = "buttonXSync")
        {
            Exception refused = null;
            try
            {
                h.Run(() =>
                {
                    // When button is null, the button is matched by its caption Sync_SynchNow;
                    // otherwise it is matched by its control name.
                    Button sync = MainFormHarness.Controls(page).OfType<Button>().Single(cp => button == null ? cp.Text == CloudAdminResources.Resources.Sync_SynchNow : cp.Name == button);
                    // A LicenseException from a synchronous click handler is caught here on the UI
                    // thread.
                    try { sync.PerformClick(); }
                    catch (LicenseException ex) { refused = ex; }
                });
            }
            catch (AggregateException ex) { refused = ex.InnerExceptions.Single(); }
            // An async handler's refusal reaches the UI thread a little later (this run or the next ones report it).
            for (int i = 0; refused == null && i < 100; i++)
            {
                // Each empty Run gives the UI thread a turn, and Run reports an exception posted
                // there as an AggregateException. At most 100 rounds of 50 ms bound the wait to
                // about five seconds.
                try { h.Run(() => { }); System.Threading.Thread.Sleep(50); }
                catch (AggregateException ex) { refused = ex.InnerExceptions.Single(); }
            }
            // Fails if no exception arrived at all, or if the exception was not a
            // LicenseException.
            Assert.IsType<LicenseException>(refused);
        }

        /// <summary>OK (saves) or Cancel, and waits until the dialog is closed.</summary>
        public static void Close(MainFormHarness h, CustomPropertiesDialog dialog, bool ok)
        {
            // Controls.Find searches recursively by name, so the OK and Cancel buttons are found
            // even when they sit inside nested containers.
            h.Run(() => ((Button)dialog.Controls.Find(ok ? "buttonXOK" : "buttonXCancel", true).Single()).PerformClick());
            Assert.True(h.WaitUntil(() => !dialog.Visible));
        }

        /// <summary>The command line's sync as Program.Main runs it after the login and licence check:
        /// silent mode with its output file, then PlugInAccessor.SyncSilent. The exit code and the output.</summary>
        public static int SyncSilent(MainFormHarness h, Guid folder, string type, Dictionary<string, string> commands, out string output)
        {
            // A fresh output file for each call keeps every run's text separate; the file lives in
            // the harness's own directory.
            string file = Path.Combine(h.Dir, "sync-" + Guid.NewGuid() + ".log");
            ConfigDataAccessor.RunInSilentMode = true;
            ConfigDataAccessor.SilentModeOutputFile = file;
            try
            {
                // A null commands dictionary is replaced by an empty one.
                return PlugInAccessor.SyncSilent(folder, type, commands ?? new Dictionary<string, string>());
            }
            finally
            {
                // The finally block turns silent mode off and reads the output even when
                // SyncSilent throws, so later UI steps in the same harness run without silent
                // mode.
                ConfigDataAccessor.RunInSilentMode = false;
                ConfigDataAccessor.SilentModeOutputFile = null;
                output = File.Exists(file) ? File.ReadAllText(file) : string.Empty;
            }
        }
    }

    /// <summary>Folders synced from a CSV file and from Active Directory, from their page in the
    /// running program and from the command line (the plug-in's silent sync).</summary>
    [Collection("DataAccessor")]
    public class SyncHelperTests : IDisposable
    {
        /// <summary>
        /// Created only on first use through m_Env, so tests that build their own MainFormHarness
        /// never initialize this environment as well.
        /// </summary>
        SyncTestEnvironment m_SilentEnv;

        /// <summary>The command line's environment, for the tests without the main window.</summary>
        SyncTestEnvironment m_Env => m_SilentEnv ?? (m_SilentEnv = new SyncTestEnvironment());

        /// <summary>
        /// Disposes the environment only if a test actually used it.
        /// </summary>
        public void Dispose()
        {
            m_SilentEnv?.Dispose();
        }

        /// <summary>What the page's sync button runs behind the licence check.</summary>
        static bool PageSync(FolderSyncPage page)
        {
            // Sync is non-public, so it is called by reflection. This runs what the button runs
            // past the licence check and returns whether the sync succeeded.
            return (bool)typeof(FolderSyncPage).GetMethod("Sync", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(page, null);
        }

        [Fact]
        public void CsvSyncFromTheFoldersPageInTheRunningProgramAddsTheRowsAsItems()
        {
            Guid folder = Guid.Empty;
            // The folder is created inside the harness's setup callback, and the lambda copies its
            // id into folder for the test body.
            using (MainFormHarness h = new MainFormHarness(() => folder = ProgramUi.AddFolder(NodeTypeIds.FolderConnections, "CSV", PlugInSync.PlugInSyncHelper.NodeRoleId_FolderSync)))
            {
                string csv = Path.Combine(h.Dir, "servers.csv");
                // The file is semicolon-separated with a header row. srv1 gets destination
                // srv1.corp and belongs in a folder named Site, which the assertions below check.
                File.WriteAllLines(csv, new[] { "ConnectionName;ConnectionDestination;FolderName", "srv1;srv1.corp;Site" });
                CustomPropertiesDialog dialog = ProgramUi.OpenProperties(h, folder);
                FolderSyncCsv page = ProgramUi.ShowPage<FolderSyncCsv>(h, dialog, NodeRolePropertyIds.Sync_Folder_Csv);
                // The path is typed into the page's m_File box, which the page's sync reads and
                // which later appears as the stored SourceFile.
                h.Run(() => ProgramUi.Field<TextBox>(page, "m_File").Text = csv);
                ProgramUi.PressSync(h, page, null);
                Assert.True(h.Run(() => PageSync(page)));
                // Cancel closes the dialog, yet SourceFile is checked as stored below. This shows
                // that the page's sync itself saved the CSV settings, not the OK button.
                ProgramUi.Close(h, dialog, false);

                // FolderName Site becomes a subfolder of the synced folder, and srv1 is placed
                // inside it.
                IBaseItem srv1 = SyncTestEnvironment.Child(SyncTestEnvironment.Child(folder, "Site").ItemId, "srv1");
                Assert.Equal("srv1.corp", SyncTestEnvironment.GetProperties<ConnectionProperties>(srv1.ItemId, NodeRolePropertyIds.ConnectionProperties).Destination);
                Assert.Equal(csv, SyncTestEnvironment.GetProperties<CsvProperties>(folder, NodeRolePropertyIds.Sync_Folder_Csv).SourceFile);
            }
        }

        [Theory]
        [InlineData("Delete")]
        [InlineData("ShowDeleteIcon")]
        [InlineData("NoDelete")]
        public void CsvSyncAddsChangesAndTreatsMissingRowsAsTheDeleteOptionSays(string deleteOption)
        {
            string csv = Path.Combine(m_Env.Dir, "servers.csv");
            // Only SourceFile is stored on the folder; the delete option comes with each run
            // through the commands dictionary.
            Guid folder = SyncTestEnvironment.AddFolder(NodeTypeIds.FolderConnections, "CSV", NodeRolePropertyIds.Sync_Folder_Csv, new CsvProperties { SourceFile = csv });
            Dictionary<string, string> commands = new Dictionary<string, string> { { "DeleteOption", deleteOption } };

            // In the first run, srv1 and srv3 have an empty FolderName and land directly in the
            // folder. srv2's Site\Rack builds two nested folders, and srv3 has an empty port
            // column.
            File.WriteAllLines(csv, new[] { "ConnectionName;ConnectionDestination;FolderName;ConnectionPort", "srv1;srv1.corp;;3389", "srv2;10.0.0.2;Site\\Rack;22", "srv3;srv3.corp;;" });
            // SyncSilent returns 1 for a successful CSV run, and the second run expects the same.
            Assert.Equal(1, PlugInAccessor.SyncSilent(folder, "Csv", commands));
            Guid rack = SyncTestEnvironment.Child(SyncTestEnvironment.Child(folder, "Site").ItemId, "Rack").ItemId;
            Assert.Equal(22, SyncTestEnvironment.GetProperties<ConnectionProperties>(SyncTestEnvironment.Child(rack, "srv2").ItemId, NodeRolePropertyIds.ConnectionProperties).Port);

            // In the second run, srv1's destination changes, srv2 is unchanged, srv3 is missing
            // and srv4 is new. That gives the expected 1 new and 1 changed.
            File.WriteAllLines(csv, new[] { "ConnectionName;ConnectionDestination;FolderName;ConnectionPort", "srv1;srv1.new;;3389", "srv2;10.0.0.2;Site\\Rack;22", "srv4;srv4.corp;;" });
            // Deleting the output file makes Output hold only this run's summary.
            File.Delete(m_Env.OutputFile);
            Assert.Equal(1, PlugInAccessor.SyncSilent(folder, "Csv", commands));

            Assert.Equal("srv1.new", SyncTestEnvironment.GetProperties<ConnectionProperties>(SyncTestEnvironment.Child(folder, "srv1").ItemId, NodeRolePropertyIds.ConnectionProperties).Destination);
            Assert.NotNull(SyncTestEnvironment.Child(folder, "srv4"));
            IBaseItem srv3 = SyncTestEnvironment.Child(folder, "srv3");
            // Delete removes srv3, ShowDeleteIcon keeps it with the Deleted image, and NoDelete
            // keeps it as it was; the two Equal asserts together cover all three cases.
            Assert.Equal(deleteOption == "Delete", srv3 == null);
            Assert.Equal(deleteOption == "ShowDeleteIcon", srv3 != null && srv3.ImageId == ImageIds.Deleted);
            // With NoDelete the summary must say 0 deleted; for the other two options only the
            // text up to the deleted count is checked.
            Assert.Contains(deleteOption == "NoDelete" ? "1 new, 1 changed, 0 deleted" : "1 new, 1 changed, 1 ", m_Env.Output);
            // The sync records when it ran in the folder's stored CSV properties.
            Assert.NotEqual(DateTime.MinValue, SyncTestEnvironment.GetProperties<CsvProperties>(folder, NodeRolePropertyIds.Sync_Folder_Csv).LastSync);
        }

        [Fact]
        public void CsvImportOnlyAddsNewRowsKeepsTheStoredSettingsAndDeletesMissingRowsOnlyWhenAsked()
        {
            string csv = Path.Combine(m_Env.Dir, "import.csv");
            // The third data row has one column more than the header; the import still succeeds,
            // and no item named bad appears among the children.
            File.WriteAllLines(csv, new[] { "ConnectionName;ConnectionDestination", "srv1;srv1.corp", "srv2;srv2.corp", "bad;line;extra" });
            // This is a plain folder with no CSV properties stored, unlike the folders in the sync
            // tests.
            Guid folder = SyncTestEnvironment.AddItem("Import", DataAccessor.GetRootItem(NodeTypeIds.FolderConnections).ItemId, NodeTypeIds.FolderConnections);
            // gone is not in the CSV, and srv1 already exists with its own destination.
            SyncTestEnvironment.AddItem("gone", folder, NodeTypeIds.Connection);
            Guid srv1 = SyncTestEnvironment.AddItem("srv1", folder, NodeTypeIds.Connection);
            SyncTestEnvironment.SetProperties(srv1, NodeRolePropertyIds.ConnectionProperties, new ConnectionProperties { Destination = "srv1.stored" });
            // as Program.Main's import: without /syncdeleteoption NoDelete, then Delete
            CsvProperties props = new CsvProperties { SourceFile = csv, ImportOnly = true, MessageImport = true, DeleteOption = SyncOptions.SyncDeleteOptions.NoDelete };

            // The first import with NoDelete adds only srv2 as new; srv1 keeps its stored data and
            // gone stays.
            Assert.True(PlugInSync.Helper.SyncHelper.SyncCsv(null, folder, props, null, true, null));
            Assert.Equal(new[] { "gone", "srv1", "srv2" }, DataAccessor.BaseItemGetChilds(folder).Select(cp => cp.Text).OrderBy(cp => cp));
            Assert.Contains("Import into 'Import': 1 new, 0 changed, 0 deleted", m_Env.Output);
            // The second import uses RemoveClients, which deletes gone. srv1 still keeps
            // srv1.stored because the import adds new rows only.
            props.DeleteOption = SyncOptions.SyncDeleteOptions.RemoveClients;
            Assert.True(PlugInSync.Helper.SyncHelper.SyncCsv(null, folder, props, null, true, null));

            Assert.Equal(new[] { "srv1", "srv2" }, DataAccessor.BaseItemGetChilds(folder).Select(cp => cp.Text).OrderBy(cp => cp));
            Assert.Equal("srv1.stored", SyncTestEnvironment.GetProperties<ConnectionProperties>(srv1, NodeRolePropertyIds.ConnectionProperties).Destination);
            // The import leaves no CSV sync properties on the folder.
            Assert.Null(DataAccessor.PropertiesGet(folder, NodeTypeIds.FolderConnections, NodeRolePropertyIds.Sync_Folder_Csv));
            Assert.Contains("Import into 'Import': 0 new, 0 changed, 1 deleted", m_Env.Output);
            // A source file that does not exist makes SyncCsv return false.
            Assert.False(PlugInSync.Helper.SyncHelper.SyncCsv(null, folder, new CsvProperties { SourceFile = Path.Combine(m_Env.Dir, "none.csv") }, null, true, null));
        }

        [Fact]
        public void ActiveDirectorySyncFromTheFoldersPageMakesConnectionsOfTheComputersUnderTheOuAndChangesNothingTheSecondTime()
        {
            Guid folder = Guid.Empty;
            using (MainFormHarness h = new MainFormHarness(() => folder = ProgramUi.AddFolder(NodeTypeIds.FolderConnections, "AD", PlugInSync.PlugInSyncHelper.NodeRoleId_FolderSync)))
            using (Slapd slapd = new Slapd(h.Dir))
            {
                // Servers directly holds SRV1 and OFF1, its sub-OU Web holds WEB1, and Old holds
                // OLD1. The OUs take the adObject class because only that class allows objectGUID.
                slapd.Add(
                    Entry("ou=Servers,dc=corp,dc=local", "objectClass: organizationalUnit", "objectClass: adObject", "ou: Servers", "objectGUID:: AQI="),
                    Entry("cn=SRV1,ou=Servers,dc=corp,dc=local", "objectClass: computer", "cn: SRV1", "objectCategory: computer", "objectSid:: AQUV", "dNSHostName: srv1.corp.local", "operatingSystem: Windows Server 2019", "userAccountControl: 4096"),
                    Entry("cn=OFF1,ou=Servers,dc=corp,dc=local", "objectClass: computer", "cn: OFF1", "objectCategory: computer", "objectSid:: AQUW", "dNSHostName: off1.corp.local", "operatingSystem: Windows Server 2019", "userAccountControl: 4098"),
                    Entry("ou=Web,ou=Servers,dc=corp,dc=local", "objectClass: organizationalUnit", "objectClass: adObject", "ou: Web", "objectGUID:: AQM="),
                    Entry("cn=WEB1,ou=Web,ou=Servers,dc=corp,dc=local", "objectClass: computer", "cn: WEB1", "objectCategory: computer", "objectSid:: AQUX", "dNSHostName: web1.corp.local", "operatingSystem: Windows Server 2022", "userAccountControl: 4096"),
                    Entry("ou=Old,ou=Servers,dc=corp,dc=local", "objectClass: organizationalUnit", "objectClass: adObject", "ou: Old", "objectGUID:: AQQ="),
                    Entry("cn=OLD1,ou=Old,ou=Servers,dc=corp,dc=local", "objectClass: computer", "cn: OLD1", "objectCategory: computer", "objectSid:: AQUY", "dNSHostName: old1.corp.local", "operatingSystem: Windows 10", "userAccountControl: 4096"));
                // Points the directory provider at the local slapd port for this test.
                CloudAdminCommon.Config.GetDirProvider.Server = "127.0.0.1:" + slapd.Port;
                // Old is excluded, so OLD1 must not appear among the synced items.
                SyncTestEnvironment.SetProperties(folder, NodeRolePropertyIds.Sync_Folder_ActiveDirectory,
                    new ActiveDirectoryProperties { OU = "OU=Servers,DC=corp,DC=local", ExcludeOU = "OU=Old,OU=Servers,DC=corp,DC=local", Protocol = ConnectionProtocols.RDP });
                CustomPropertiesDialog dialog = ProgramUi.OpenProperties(h, folder);
                FolderSyncActiveDirectory page = ProgramUi.ShowPage<FolderSyncActiveDirectory>(h, dialog, NodeRolePropertyIds.Sync_Folder_ActiveDirectory);
                ProgramUi.PressSync(h, page, null);
                // Both calls must return true, and the second must change nothing, as the message
                // checked below shows.
                Assert.True(h.Run(() => PageSync(page) && PageSync(page)));
                ProgramUi.Close(h, dialog, false);

                // Only SRV1 and the Web subfolder are direct children. OLD1's OU is excluded, and
                // OFF1, whose userAccountControl is 4098 instead of 4096, is left out.
                Assert.Equal(new[] { "SRV1", "Web" }, DataAccessor.BaseItemGetChilds(folder).Select(cp => cp.Text).OrderBy(cp => cp));
                IBaseItem web1 = SyncTestEnvironment.Child(SyncTestEnvironment.Child(folder, "Web").ItemId, "WEB1");
                Assert.Equal("web1.corp.local", SyncTestEnvironment.GetProperties<ConnectionProperties>(web1.ItemId, NodeRolePropertyIds.ConnectionProperties).Destination);
                // The new items also show up in the running window's navigation tree.
                Assert.True(h.Run(() => ProgramUi.Find(h.Form.NavigationTree.Nodes, web1.ItemId) != null));
                // This is the message from the second sync, reporting zero changes.
                Assert.Contains(h.Messages, cp => cp.Text == "Sync of 'AD': 0 new, 0 changed, 0 deleted.");
            }
        }

        [Fact]
        public void ActiveDirectorySyncOfServersOnlySkipsAComputerWithoutOperatingSystemAndReadsEachGroupMember()
        {
            using (Slapd slapd = new Slapd(m_Env.Dir))
            {
                // NEW1 has no operatingSystem attribute, and the Admins group lists both SRV1 and
                // NEW1 as members.
                slapd.Add(
                    Entry("ou=Servers,dc=corp,dc=local", "objectClass: organizationalUnit", "ou: Servers"),
                    Entry("cn=SRV1,ou=Servers,dc=corp,dc=local", "objectClass: computer", "cn: SRV1", "objectCategory: computer", "objectSid:: AQUV", "dNSHostName: srv1.corp.local", "operatingSystem: Windows Server 2019", "userAccountControl: 4096"),
                    Entry("cn=NEW1,ou=Servers,dc=corp,dc=local", "objectClass: computer", "cn: NEW1", "objectCategory: computer", "objectSid:: AQUW", "dNSHostName: new1.corp.local", "userAccountControl: 4096"),
                    Entry("cn=Admins,ou=Servers,dc=corp,dc=local", "objectClass: groupOfNames", "cn: Admins", "member: cn=SRV1,ou=Servers,dc=corp,dc=local", "member: cn=NEW1,ou=Servers,dc=corp,dc=local"));
                CloudAdminCommon.Config.GetDirProvider.Server = "127.0.0.1:" + slapd.Port;
                Guid ou = SyncTestEnvironment.AddFolder(NodeTypeIds.FolderConnections, "OU", NodeRolePropertyIds.Sync_Folder_ActiveDirectory,
                    new ActiveDirectoryProperties { OU = "OU=Servers,DC=corp,DC=local", SyncOnlyOSType = ActiveDirectoryProperties.SyncOSType.Servers });
                // The group sync reads the members of Admins. Custom1 names the directory
                // attribute whose value goes into each connection's Custom1.
                Guid group = SyncTestEnvironment.AddFolder(NodeTypeIds.FolderConnections, "Group", NodeRolePropertyIds.Sync_Folder_ActiveDirectory,
                    new ActiveDirectoryProperties { OU = "CN=Admins,OU=Servers,DC=corp,DC=local", SyncType = ActiveDirectoryProperties.ADSyncType.Group, SyncOnlyOSType = ActiveDirectoryProperties.SyncOSType.Servers, Custom1 = "operatingSystem" });

                // With the servers-only filter, the OU sync keeps SRV1 and skips NEW1, which has
                // no operatingSystem.
                Assert.Equal(1, PlugInAccessor.SyncSilent(ou, "ActiveDirectory", null));
                Assert.Equal(new[] { "SRV1" }, DataAccessor.BaseItemGetChilds(ou).Select(cp => cp.Text));
                // The group sync also yields only SRV1, with its operatingSystem value copied into
                // Custom1.
                Assert.Equal(1, PlugInAccessor.SyncSilent(group, "ActiveDirectory", null));
                IBaseItem srv1 = DataAccessor.BaseItemGetChilds(group).Single();
                Assert.Equal("SRV1", srv1.Text);
                Assert.Equal("Windows Server 2019", SyncTestEnvironment.GetProperties<ConnectionProperties>(srv1.ItemId, NodeRolePropertyIds.ConnectionProperties).Custom1);
            }
        }

        /// <summary>
        /// Builds one LDIF entry ending in a newline. Add joins entries with another newline, which
        /// leaves the blank line LDIF needs between entries.
        /// </summary>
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
                // Binding to port 0 lets the OS choose a free port; the port is read and the
                // listener released so slapd can bind it.
                TcpListener free = new TcpListener(IPAddress.Loopback, 0);
                free.Start();
                Port = ((IPEndPoint)free.LocalEndpoint).Port;
                free.Stop();
                Directory.CreateDirectory(Path.Combine(dir, "ldap"));
                // A minimal schema that declares the attributes and classes the test entries use
                // and core.schema does not define.
                File.WriteAllText(Path.Combine(dir, "ad.schema"), string.Join("\n",
                    "attributetype ( 1.3.6.1.4.1.55555.1.1 NAME 'objectSid' EQUALITY octetStringMatch SYNTAX 1.3.6.1.4.1.1466.115.121.1.40 )",
                    "attributetype ( 1.3.6.1.4.1.55555.1.2 NAME 'objectGUID' EQUALITY octetStringMatch SYNTAX 1.3.6.1.4.1.1466.115.121.1.40 )",
                    "attributetype ( 1.3.6.1.4.1.55555.1.3 NAME 'dNSHostName' EQUALITY caseIgnoreMatch SYNTAX 1.3.6.1.4.1.1466.115.121.1.15 )",
                    "attributetype ( 1.3.6.1.4.1.55555.1.4 NAME 'operatingSystem' EQUALITY caseIgnoreMatch SYNTAX 1.3.6.1.4.1.1466.115.121.1.15 )",
                    "attributetype ( 1.3.6.1.4.1.55555.1.6 NAME 'objectCategory' EQUALITY caseIgnoreMatch SYNTAX 1.3.6.1.4.1.1466.115.121.1.15 )",
                    "attributetype ( 1.3.6.1.4.1.55555.1.5 NAME 'userAccountControl' EQUALITY integerMatch SYNTAX 1.3.6.1.4.1.1466.115.121.1.27 )",
                    "objectclass ( 1.3.6.1.4.1.55555.2.1 NAME 'computer' SUP top STRUCTURAL MUST cn MAY ( objectSid $ dNSHostName $ operatingSystem $ userAccountControl $ objectCategory ) )",
                    "objectclass ( 1.3.6.1.4.1.55555.2.2 NAME 'adObject' SUP top AUXILIARY MAY objectGUID )"));
                // Sets up an mdb database rooted at dc=corp,dc=local with the root account that
                // Add binds as; the database files go in the ldap subdirectory created above.
                File.WriteAllText(Path.Combine(dir, "slapd.conf"), string.Join("\n",
                    "include /etc/ldap/schema/core.schema", "include " + Path.Combine(dir, "ad.schema"),
                    "modulepath /usr/lib/ldap", "moduleload back_mdb", "database mdb", "suffix \"dc=corp,dc=local\"",
                    "rootdn \"cn=admin,dc=corp,dc=local\"", "rootpw secret", "directory " + Path.Combine(dir, "ldap")));
                // -d 0 keeps slapd in the foreground, so m_Process is the server itself and Kill
                // stops it; -h binds it to the chosen loopback port only.
                m_Process = Process.Start(new ProcessStartInfo("/usr/sbin/slapd", "-d 0 -f " + Path.Combine(dir, "slapd.conf") + " -h ldap://127.0.0.1:" + Port + "/") { UseShellExecute = false });
                try
                {
                    // Waits until a TCP connect succeeds, for up to 100 tries of 50 ms; the
                    // failing Assert throws into the catch below.
                    for (int attempt = 0; !Listening(); attempt++)
                    {
                        Assert.True(attempt < 100, "slapd did not start");
                        System.Threading.Thread.Sleep(50);
                    }
                    // The suffix entry must exist before any entry below it can be added.
                    Add(Entry("dc=corp,dc=local", "objectClass: dcObject", "objectClass: organization", "o: corp", "dc: corp"));
                }
                catch
                {
                    // Stops the started process when startup throws, because the caller's using
                    // never gets an object to dispose.
                    Dispose();
                    throw;
                }
            }

            bool Listening()
            {
                try
                {
                    // Connects and closes at once; the call only checks whether a listener
                    // accepts.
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
                // Simple bind as the root account. The entries go to standard input, which is
                // closed so ldapadd sees the end, and a non-zero exit fails the assert with
                // ldapadd's error output.
                Process add = Process.Start(new ProcessStartInfo("ldapadd", "-x -H ldap://127.0.0.1:" + Port + "/ -D cn=admin,dc=corp,dc=local -w secret") { UseShellExecute = false, RedirectStandardInput = true, RedirectStandardError = true });
                add.StandardInput.Write(string.Join("\n", entries));
                add.StandardInput.Close();
                add.WaitForExit();
                Assert.True(add.ExitCode == 0, add.StandardError.ReadToEnd());
            }

            public void Dispose()
            {
                // Waiting for the exit makes sure slapd has stopped before the test's directory is
                // deleted.
                m_Process.Kill();
                m_Process.WaitForExit();
            }
        }
    }
}
