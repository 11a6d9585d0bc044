/*
 * Exercises the main window's tool windows in the running MainForm. Each test seeds items in the
 * harness's setup callback, drives the window with shortcuts and tree selection, and reads the
 * tool window's grid or list back on the UI thread. Helpers build web connections to an
 * unreachable port and a VMware console whose host refuses, so an error is raised. Message boxes
 * are answered in advance with Answer, and tests that leave connections open answer Yes to ending
 * them. The last test restarts the harness on the same data file to check the saved docking
 * layout.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using CloudAdminAPI.Access;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Interfaces;
using CloudAdminCommon.User;
using CloudAdminUI.DockControls;
using DevComponents.DotNetBar;
using PlugInHttp.DataObjects;
using PlugInVMware;
using PlugInVMware.DataObjects;
using TD.SandDock;
using Xunit;
using BrowserTypes = PlugInHttp.DataObjects.BrowserTypes;

namespace CloudAdmin.Tests
{
    /// <summary>The main window's tool windows, opened by their shortcuts in the running MainForm.</summary>
    [Collection("DataAccessor")]
    public class ToolWindowTests
    {
        /// <summary>
        /// Places the item under the root of rootTypeId while its own node type may differ, for
        /// example an Application under the applications root.
        /// </summary>
        static Guid Item(string text, Guid rootTypeId, Guid nodeTypeId)
        {
            return SyncTestEnvironment.AddItem(text, DataAccessor.GetRootItem(rootTypeId).ItemId, nodeTypeId);
        }

        /// <summary>A web connection (the stand-in Gecko engine) to a closed port: its tab opens.</summary>
        static Guid Web(string text)
        {
            Guid id = Item(text, NodeTypeIds.FolderConnections, NodeTypeIds.Connection);
            // Protocol HTTP, together with the HTTP_General page below, makes the item open in the
            // Gecko browser rather than the standard one.
            SyncTestEnvironment.SetProperties(id, NodeRolePropertyIds.ConnectionProperties, new ConnectionProperties { Protocol = ConnectionProtocols.HTTP, Url = "http://127.0.0.1:1/" });
            SyncTestEnvironment.SetProperties(id, NodeRolePropertyIds.HTTP_General, new HttpConnectionProperties { UseStandardBrowser = false, BrowserType = BrowserTypes.Gecko });
            return id;
        }

        /// <summary>A VMware console whose host (a closed port) refuses: the connection fails with an error message.</summary>
        static Guid FailingConsole()
        {
            // The VMware role makes the folder an ESX folder. Its sync properties point at
            // loopback port 1 with a stored root credential.
            Guid folder = ProgramUi.AddFolder(NodeTypeIds.FolderConnections, "ESX", VMwarePlugIn.NodeRoleId_VMware);
            SyncTestEnvironment.SetProperties(folder, NodeRolePropertyIds.VMware_Folder_Sync, new EsxSyncProperties { EsxHost = "http://127.0.0.1:1", CredId = SyncTestEnvironment.AddCredential("root", "secret") });
            Guid vm = SyncTestEnvironment.AddItem("vm01", folder, NodeTypeIds.Connection);
            SyncTestEnvironment.SetProperties(vm, NodeRolePropertyIds.ConnectionProperties, new ConnectionProperties { Protocol = ConnectionProtocols.VMware });
            // EsxHostId links the VM to the folder, whose host it contacts when opened.
            SyncTestEnvironment.SetProperties(vm, NodeRolePropertyIds.VMware_Connection, new EsxMachineProperties { EsxHostId = folder });
            return vm;
        }

        /// <summary>Selects the item in the navigation tree.</summary>
        static void Select(MainFormHarness h, Guid itemId)
        {
            h.Run(() => h.Form.NavigationTree.SelectedNode = ProgramUi.Find(h.Form.NavigationTree.Nodes, itemId));
        }

        /// <summary>Opens the item as Enter in the navigation tree does.</summary>
        static void Open(MainFormHarness h, Guid itemId)
        {
            Select(h, itemId);
            // Enter is sent to the tree control itself, so the tree's own key handling opens the
            // selected item.
            h.Press(Keys.Enter, h.Form.NavigationTree);
        }

        /// <summary>Opens the failing console and answers its error message.</summary>
        static void OpenFailing(MainFormHarness h, Guid itemId)
        {
            // Registered before opening, so the harness can answer the error message titled with
            // the program name as soon as it shows.
            h.Answer(ProgramName.Fullname, "OK");
            Open(h, itemId);
            Assert.True(h.WaitUntil(() => h.Answered), "no error message");
        }

        /// <summary>Answers Yes to ending the open connections when the window closes.</summary>
        static void EndingEndsTheConnections(MainFormHarness h)
        {
            h.Answer(null, "Yes");
        }

        static T Window<T>(MainFormHarness h, string field)
        {
            // Read on the UI thread; the field can be null, as it is for History after a layout
            // reset.
            return h.Run(() => ProgramUi.Field<T>(h.Form, field));
        }

        /// <summary>The texts of a grid column, top down (as shown).</summary>
        static List<string> Column(MainFormHarness h, Control content, string column)
        {
            // Expects exactly one DataGridView anywhere inside content; null cell values become
            // empty strings through Convert.ToString.
            return h.Run(() => MainFormHarness.Controls(content).OfType<DataGridView>().Single().Rows.Cast<DataGridViewRow>()
                .Select(cp => Convert.ToString(cp.Cells[column].Value)).ToList());
        }

        [Fact]
        public void LogbookShowsTheSelectedItemsEntriesFollowsTheSelectionAndStoresANewEntry()
        {
            Guid a = Guid.Empty, b = Guid.Empty;
            using (MainFormHarness h = new MainFormHarness(() =>
            {
                a = Web("srvA");
                b = Web("srvB");
                // srvA gets one logbook entry before the window starts; srvB gets none.
                DataAccessor.AddLogbookItem(a, "disk replaced");
            }))
            {
                Select(h, a);
                h.Press(Keys.Control | Keys.L);
                ComputerLogControl logbook = Window<ComputerLogControl>(h, "m_ComputerLogControl");
                Assert.Equal(new[] { "disk replaced" }, Column(h, logbook, "Details"));

                // Selecting another item refills the open logbook without pressing the shortcut
                // again.
                Select(h, b);
                Assert.Empty(Column(h, logbook, "Details"));
                h.Run(() =>
                {
                    logbook.Controls.Find("textBoxLogText", true).Single().Text = "patched";
                    ((ButtonX)logbook.Controls.Find("buttonXAddLog", true).Single()).PerformClick();
                });
                Assert.Equal(new[] { "patched" }, Column(h, logbook, "Details"));
                // The new entry is stored for srvB, the item selected at the time, not for srvA.
                Assert.Equal(new[] { "patched" }, DataAccessor.LogsGet(LogTypes.Computer, b, DateTime.MaxValue, DateTime.MaxValue).Select(cp => cp.Details));
            }
        }

        [Fact]
        public void HistoryListsTheOpenedConnectionsNewestFirstAndMessagesListTheFailedConnectionsError()
        {
            Guid web = Guid.Empty, vm = Guid.Empty;
            using (MainFormHarness h = new MainFormHarness(() =>
            {
                web = Web("web");
                vm = FailingConsole();
            }))
            {
                // The web connection opens first and the failing console second, so the
                // newest-first history shows vm01 on top.
                Open(h, web);
                OpenFailing(h, vm);

                h.Press(Keys.Control | Keys.H);
                Assert.Equal(new[] { "vm01", "web" }, Column(h, Window<HistoryControl>(h, "m_HistoryControl"), "ItemName"));

                // Taken before the messages window opens, so this is the console's connection
                // error.
                MessageItem error = h.Messages.Last(cp => cp.MessageType == MessageTypes.Error);
                h.Press(Keys.Control | Keys.M);
                MessagesControl messages = Window<MessagesControl>(h, "m_MessagesControl");
                // The first row's third column holds the message, which must include the error's
                // title.
                Assert.Contains(error.Title, h.Run(() => MainFormHarness.Controls(messages).OfType<ListView>().Single().Items[0].SubItems[2].Text));
                EndingEndsTheConnections(h);
            }
        }

        [Fact]
        public void ErrorChangeAndSecurityLogsListTheirEntriesByDateRange()
        {
            Guid old = Guid.Empty, vm = Guid.Empty;
            using (MainFormHarness h = new MainFormHarness(() =>
            {
                old = Web("old name");
                vm = FailingConsole();
                // The security log records the logon below only while this setting is on.
                ConfigDataAccessor.LogSettings = new LogSettings { ActivateSecurityLog = true };
            }))
            {
                // an error reported, an item renamed (F2 in the tree), a user logged in
                OpenFailing(h, vm);
                Select(h, old);
                h.Press(Keys.F2);
                // F2 shows an edit box inside the tree; the visible one is the rename editor.
                TextBox edit = h.Run(() => h.Form.NavigationTree.Controls.OfType<TextBox>().Single(cp => cp.Visible));
                h.Run(() => edit.Text = "new name");
                h.Press(Keys.Enter, edit);
                // A Windows login through UserLogin writes the Logon entry to the security log.
                Assert.Equal(DialogResult.OK, UserLogin.Login(null, EnvironmentAccessor.CurrentEnvironment.EnvironmentProtection, string.Empty, string.Empty, true,
                    (int)vCCAuthType.Windows, string.Empty, null, UserLogin.GetDomainList(), false));

                h.Press(Keys.Control | Keys.R);
                Assert.Contains(Column(h, Window<ErrorLogControl>(h, "m_ErrorLogControl"), "Details"), cp => cp.Contains(h.Messages.Last(m => m.MessageType == MessageTypes.Error).Title));
                h.Press(Keys.Control | Keys.G);
                ChangeLogControl changes = Window<ChangeLogControl>(h, "m_ChangeLogControl");
                // The newest change is the rename, which is listed under the new name.
                Assert.Equal("new name", Column(h, changes, "ItemName").First());
                h.Press(Keys.Control | Keys.Y);
                SecurityLogControl security = Window<SecurityLogControl>(h, "m_SecurityLogControl");
                Assert.Equal(new[] { "Logon" }, Column(h, security, "Details"));

                // From today: all of today's entries; to yesterday: none
                h.Run(() =>
                {
                    // The first picker and check box set a from-date of today, so today's Logon
                    // still shows.
                    MainFormHarness.Controls(security).OfType<DateTimePicker>().First().Value = DateTime.Today;
                    MainFormHarness.Controls(security).OfType<CheckBox>().First().Checked = true;
                });
                Assert.Equal(new[] { "Logon" }, Column(h, security, "Details"));
                h.Run(() =>
                {
                    // The last picker and check box set a to-date of yesterday, which excludes
                    // everything logged today.
                    MainFormHarness.Controls(security).OfType<DateTimePicker>().Last().Value = DateTime.Today.AddDays(-1);
                    MainFormHarness.Controls(security).OfType<CheckBox>().Last().Checked = true;
                });
                Assert.Empty(Column(h, security, "Details"));
                EndingEndsTheConnections(h);
            }
        }

        [Fact]
        public void ComponentsCheckListsEachPlugInsCheckWithItsResult()
        {
            using (MainFormHarness h = new MainFormHarness())
            {
                h.Press(Keys.Control | Keys.K);
                ComponentsCheckControl check = Window<ComponentsCheckControl>(h, "m_ComponentCheckControl");
                // Pairs each shown row's category with its result, row by row.
                List<string> shown = Column(h, check, "Category").Zip(Column(h, check, "Result"), (category, result) => category + " " + result).ToList();
                // Runs every plug-in's check directly. Each resulting row must appear in the
                // window in any order, while extra shown rows are allowed.
                List<string> expected = PlugInAccessor.PlugIns.OfType<IPlugInComponentCheck>().SelectMany(cp => cp.ExecuteCheck()).Select(cp => cp.Category + " " + cp.Result).ToList();
                Assert.NotEmpty(expected);
                Assert.Empty(expected.Except(shown));
            }
        }

        [Fact]
        public void OverviewShowsTheOpenConnectionsAndChoosingOneActivatesItsTab()
        {
            Guid first = Guid.Empty, second = Guid.Empty;
            using (MainFormHarness h = new MainFormHarness(() =>
            {
                first = Web("first");
                second = Web("second");
            }))
            {
                Open(h, first);
                Open(h, second);
                h.Press(Keys.Control | Keys.O);
                OverviewControl overview = Window<OverviewControl>(h, "m_OverviewControl");
                ListView tiles = h.Run(() => MainFormHarness.Controls(overview).OfType<ListView>().Single());
                Assert.Equal(new[] { "first", "second" }, h.Run(() => tiles.Items.Cast<ListViewItem>().Select(cp => cp.Text).ToArray()));

                h.Run(() => tiles.Items[0].Selected = true);
                // Enter on the selected first tile must make the first connection's tab the active
                // tabbed document.
                h.Press(Keys.Enter, tiles);
                DockControl tab = ConnectionManagerAccessor.ConnectionManager.GetOpenedConnections(first).Single().DockControl;
                Assert.Same(tab, h.Run(() => ProgramUi.Field<SandDockManager>(h.Form, "sandDockManager1").ActiveTabbedDocument));
                EndingEndsTheConnections(h);
            }
        }

        [Fact]
        public void ExternalApplicationRunsWithTheItemsArgumentsInATabThatClosesWhenItEnds()
        {
            string dir = Path.Combine(Path.GetTempPath(), "ExtApp-" + Guid.NewGuid());
            Directory.CreateDirectory(dir);
            string script = Path.Combine(dir, "tool.sh");
            // writes its arguments, then runs until the test lets it end
            File.WriteAllText(script, "#!/bin/sh\necho \"$@\" > args.tmp\nmv args.tmp args.txt\nwhile [ ! -f end ]; do sleep 0.1; done\n");
            // Makes the script executable; this test relies on a Unix shell and chmod.
            System.Diagnostics.Process.Start("chmod", "+x \"" + script + "\"").WaitForExit();
            Guid app = Guid.Empty;
            try
            {
                using (MainFormHarness h = new MainFormHarness(() =>
                {
                    app = Item("tool", NodeTypeIds.FolderApplications, NodeTypeIds.Application);
                    // %Name% is replaced by the item's text, so the arguments become tool
                    // --verbose.
                    SyncTestEnvironment.SetProperties(app, NodeRolePropertyIds.ExtAppProperties, new ExtAppProperties { Filename = script, Arguments = "%Name% --verbose" });
                }))
                {
                    Open(h, app);
                    Assert.True(h.WaitUntil(() => File.Exists(Path.Combine(dir, "args.txt"))), "not started");
                    Assert.Equal("tool --verbose", File.ReadAllText(Path.Combine(dir, "args.txt")).Trim());
                    // The tab is the DockControl holding the ExternalAppControl, and its title is
                    // the item's text.
                    DockControl tab = h.Run(() => MainFormHarness.Controls(h.Form).OfType<ExternalAppControl>().Single().Parent as DockControl);
                    Assert.True(h.Run(() => tab.IsOpen && tab.Text == "tool"));

                    // Creating end lets the script exit, after which the tab must close on its
                    // own.
                    File.WriteAllText(Path.Combine(dir, "end"), string.Empty);
                    Assert.True(h.WaitUntil(() => !tab.IsOpen), "tab still open");
                }
            }
            finally
            {
                // The directory is removed even when an assertion fails.
                Directory.Delete(dir, true);
            }
        }

        [Fact]
        public void ClosingATabSavesTheLayoutAtOnceWhenTheSettingsAskForIt()
        {
            Guid web = Guid.Empty;
            using (MainFormHarness h = new MainFormHarness(() =>
            {
                web = Web("web");
                ApplicationSettings settings = ConfigDataAccessor.ApplicationSettings;
                settings.SaveLayoutAndConnectionsImmediately = true;
                // The changed settings are assigned back through ConfigDataAccessor before the
                // window starts.
                ConfigDataAccessor.ApplicationSettings = settings;
            }))
            {
                // History is opened first so that the saved layout contains a known window's guid
                // to look for.
                h.Press(Keys.Control | Keys.H);
                Open(h, web);
                h.Run(() => ConnectionManagerAccessor.ConnectionManager.GetOpenedConnections(web).Single().DockControl.Close());
                // Closing the tab saves the layout on the spot, while the window is still running,
                // and the saved layout names the history window's guid.
                Assert.Contains(Window<DockControl>(h, "dockWinHistory").Guid.ToString(), ConfigDataAccessor.InternalSettings.DockingLayout);
            }
        }

        [Fact]
        public void ToolWindowsReopenWhereTheyWereAndResetLayoutBringsBackTheDefault()
        {
            Rectangle floating = new Rectangle(40, 50, 300, 200);
            Guid web = Guid.Empty;
            using (MainFormHarness first = new MainFormHarness(() => web = Web("web")))
            {
                first.Press(Keys.Control | Keys.M);
                first.Press(Keys.Control | Keys.H);
                DockControl moved = Window<DockControl>(first, "dockWinHistory");
                // Floats History at a fixed rectangle so that the next start can compare its
                // location.
                first.Run(() => moved.OpenFloating(floating, WindowOpenMethod.OnScreenActivate));
                first.Close();

                // The second start uses the first harness's data file and reads the layout the
                // first start saved.
                using (MainFormHarness next = new MainFormHarness(first.DataFile, null, first))
                {
                    DockControl history = Window<DockControl>(next, "dockWinHistory");
                    DockControl messages = Window<DockControl>(next, "dockWinMessages");
                    Assert.True(next.Run(() => history.DockSituation == DockSituation.Floating && history.FloatingLocation == floating.Location));
                    // Messages was open and docked, and it comes back that way.
                    Assert.True(next.Run(() => messages.IsOpen && messages.DockSituation == DockSituation.Docked));

                    // Reset layout (Ctrl+F9) restarts the program (Application.Restart would start the test host again):
                    // refusing to end the open connection keeps this one running
                    Open(next, web);
                    // Two answers are queued: Yes for the reset question, then No for ending the
                    // open connection.
                    next.Answer(null, "Yes");
                    next.Answer(null, "No");
                    next.Press(Keys.Control | Keys.F9);
                    // Checks that the queued answers were used.
                    Assert.True(next.Answered);
                    // Queued again for the question about open connections that closing brings.
                    EndingEndsTheConnections(next);
                    next.Close();
                }

                using (MainFormHarness reset = new MainFormHarness(first.DataFile, null, first))
                {
                    // After the reset the History window is not created at all, while Navigation
                    // and Overview are open as in the default layout.
                    Assert.Null(Window<DockControl>(reset, "dockWinHistory"));
                    DockControl navigation = Window<DockControl>(reset, "dockWinNavigation"), overview = Window<DockControl>(reset, "dockWinOverview");
                    Assert.True(reset.Run(() => navigation.IsOpen && overview.IsOpen));
                }
            }
        }
    }
}
