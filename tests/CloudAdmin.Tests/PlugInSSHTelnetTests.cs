/*
 * Drives the SSH/Telnet plug-in through the running main window using UserSteps and
 * MainFormHarness. The first delegate given to UserSteps.Run sets up data; the second receives a
 * harness h, whose Run executes on the UI thread and whose Answer registers replies to message
 * boxes before the action that raises them. The constructor points PuttySessionStore at a
 * temporary .putty directory holding one session file, and Dispose restores the path and deletes
 * the directory. The tests cover the properties dialog and PuTTY store, PuTTY's command line read
 * from /proc, and the restart/shutdown menu against the server whose login and received commands
 * lie under /tmp/cloudadmin-sshtest.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Windows.Forms;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Interfaces;
using CloudAdminUI.Dialogs;
using DevComponents.DotNetBar.Controls;
using PlugInSSHTelnet;
using PlugInSSHTelnet.Controls;
using PlugInSSHTelnet.DataObjects;
using PlugInSSHTelnet.Dialogs;
using PlugInSSHTelnet.Helper;
using Xunit;

namespace CloudAdmin.Tests
{
    /// <summary>
    /// The SSH/Telnet plug-in's jobs from the running main window: PuTTY's sessions
    /// (files under ~/.putty on Unix, seen through the registry), PuTTY started for an item, and
    /// the Linux restart/shutdown menu against Debian's OpenSSH server started by SshTestServer.sh.
    /// </summary>
    [Collection("DataAccessor")]
    public class PlugInSSHTelnetTests : IDisposable
    {
        readonly string m_Dir = Path.Combine(Path.GetTempPath(), "PlugInSSHTelnetTests-" + Guid.NewGuid());
        /// <summary>
        /// Captured before the constructor changes the path, so Dispose can restore it for later
        /// tests.
        /// </summary>
        readonly string m_OldPuttyDirectory = PuttySessionStore.PuttyDirectory;

        public PlugInSSHTelnetTests()
        {
            PuttySessionStore.PuttyDirectory = Path.Combine(m_Dir, ".putty");
            Directory.CreateDirectory(Path.Combine(m_Dir, ".putty", "sessions"));
            // The file name is percent-encoded, and the store lists it as "Web Server". Its two
            // lines, host and port, are what the copy-back step compares after sorting.
            File.WriteAllText(Path.Combine(m_Dir, ".putty", "sessions", "Web%20Server"), "HostName=web\nPortNumber=2222\n");
        }

        public void Dispose()
        {
            PuttySessionStore.PuttyDirectory = m_OldPuttyDirectory;
            Directory.Delete(m_Dir, true);
        }

        static Guid AddSsh(string text, string host, SSHConnectionProperties ssh, Guid folder = default(Guid))
        {
            // The SSH properties are stored separately under the SSH connection property ID after
            // the item is added. A default folder is passed through to AddConnection unchanged.
            Guid id = UserSteps.AddConnection(text, new ConnectionProperties { Protocol = ConnectionProtocols.SSH, Destination = host }, SshTelnetIds.NodeRole_SSH, folder);
            SyncTestEnvironment.SetProperties(id, SshTelnetIds.Properties_SSH_Connection, ssh);
            return id;
        }

        /// <summary>The arguments of the PuTTY the tab started.</summary>
        static List<string> PuttyArguments(IConnectionDocument tab)
        {
            // The external PuTTY process's arguments are read from /proc/<pid>/cmdline, where each
            // argument ends with a NUL.
            int pid = ((PuttyClientControl)tab.ClientControl).ExternalProcess.Id;
            string cmdline = string.Empty;
            // until the started process runs PuTTY (before its exec it still shows the test's command line)
            for (int i = 0; i < 50 && !cmdline.StartsWith("putty\0") && !cmdline.Contains("/putty\0"); i++, Thread.Sleep(100))
                cmdline = File.ReadAllText("/proc/" + pid + "/cmdline");
            // Drops the final NUL, splits on NUL and skips argv[0]. For example,
            // "putty\0-telnet\0-P\0..." becomes ["-telnet", "-P", ...].
            return cmdline.TrimEnd('\0').Split('\0').Skip(1).ToList();
        }

        [Fact]
        public void PropertiesDialog_EditsSshAndTelnet_ListsThePuttySessions_AndThePuttyStoreCopiesASessionBothWays()
        {
            Guid itemId = Guid.Empty;
            UserSteps.Run(() =>
            {
                itemId = AddSsh("linux", "127.0.0.1", new SSHConnectionProperties());
                // Giving the item both the SSH and the Telnet role makes the dialog show a page
                // for each.
                SyncTestEnvironment.SetProperties(itemId, NodeRolePropertyIds.BaseRoles, new List<Guid> { SshTelnetIds.NodeRole_SSH, SshTelnetIds.NodeRole_Telnet });
            }, h =>
            {
                CustomPropertiesDialog dialog = UserSteps.Properties(h, "linux");
                Control ssh = null;
                h.Run(() =>
                {
                    ssh = UserSteps.Page(dialog, SshTelnetIds.Properties_SSH_Connection);
                    // its buttons show their captions
                    Assert.All(MainFormHarness.Controls(ssh).OfType<DevComponents.DotNetBar.ButtonX>(), cp => Assert.True(CaptionDrawn(cp), cp.Name));
                    ComboBoxEx sessions = UserSteps.Find<ComboBoxEx>(ssh, "comboBoxExSession");
                    // Mono's registry keeps key names in lower case; PuTTY gets the file's name back.
                    Assert.Equal(new[] { " (None)", "web server" }, sessions.Items.Cast<object>().Select(cp => cp.ToString()));
                    sessions.SelectedIndex = 1;
                    UserSteps.Find<MaskedTextBox>(ssh, "textBoxPort").Text = "2022";
                    UserSteps.Find<CheckBox>(ssh, "checkBoxCompression").Checked = true;
                    UserSteps.Find<TextBox>(ssh, "textBoxLogFile").Text = "/tmp/ssh.log";
                    UserSteps.Find<CheckBox>(ssh, "checkBoxAppendLog").Checked = true;
                    UserSteps.Find<TextBox>(ssh, "textBoxRemoteCommand").Text = "/tmp/cmd.txt";
                    Control telnet = UserSteps.Page(dialog, SshTelnetIds.Properties_Telnet_Connection);
                    UserSteps.Find<MaskedTextBox>(telnet, "textBoxPort").Text = "2323";
                    // Index 0 is the no-session choice, which is stored as an empty PuTTYSession;
                    // the later "2323 " assertion checks this.
                    UserSteps.Find<ComboBoxEx>(telnet, "comboBoxExSession").SelectedIndex = 0;
                    UserSteps.Page(dialog, SshTelnetIds.Properties_SSH_Connection);
                });

                // The PuTTY store: the session of ~/.putty into the data store, and back after PuTTY lost it.
                PuttyStoreDialog store = UserSteps.Dialog<PuttyStoreDialog>(h, () => UserSteps.Find<Button>(ssh, "buttonXPuttyStore").PerformClick());
                ListView registry = null, datastore = null;
                // Replies are registered before the Run whose copy raises the message.
                h.Answer("Successfully copied PuTTY sessions", "OK");
                h.Run(() =>
                {
                    registry = UserSteps.Find<ListView>(store, "listViewRegistry");
                    datastore = UserSteps.Find<ListView>(store, "listViewDatastore");
                    Assert.Equal(new[] { "Web Server" }, registry.Items.Cast<ListViewItem>().Select(cp => cp.Text));
                    Assert.Empty(datastore.Items);
                    // Only checked entries are copied, so the registry entry is checked before
                    // copying; the datastore list must then show it.
                    registry.Items[0].Checked = true;
                    UserSteps.Find<Button>(store, "buttonXCopyToDatastore").PerformClick();
                    Assert.Equal(new[] { "Web Server" }, datastore.Items.Cast<ListViewItem>().Select(cp => cp.Text));
                });
                string sessionFile = Path.Combine(PuttySessionStore.PuttyDirectory, "sessions", "Web%20Server");
                // Removing the file makes PuTTY lose the session, so copying back must recreate it
                // from the data store.
                File.Delete(sessionFile);
                // the list still shows it: the user agrees to overwrite
                h.Answer("Copy all selected PuTTY sessions overwriting existing ones?", "Yes");
                h.Answer("Successfully copied PuTTY sessions", "OK");
                h.Run(() =>
                {
                    datastore.Items[0].Checked = true;
                    UserSteps.Find<Button>(store, "buttonXCopyToRegistry").PerformClick();
                    UserSteps.Find<Button>(store, "buttonXClose").PerformClick();
                });
                // All registered replies must have been used, meaning the overwrite question and
                // both success messages appeared.
                Assert.True(h.Answered);
                // Sorting makes the comparison independent of the order in which the rewritten
                // file lists its keys.
                Assert.Equal(new[] { "HostName=web", "PortNumber=2222" }, File.ReadAllLines(sessionFile).OrderBy(cp => cp));
                UserSteps.Ok(h, dialog);

                SSHConnectionProperties stored = UserSteps.FromFile<SSHConnectionProperties>(h, itemId, SshTelnetIds.Properties_SSH_Connection);
                // Six fields are joined into one string so a single assertion covers them. The
                // session is stored in the lower-case form the combo box showed.
                Assert.Equal("2022 web server True /tmp/ssh.log True /tmp/cmd.txt", string.Join(" ", stored.Port, stored.PuTTYSession, stored.Compression, stored.Logfile, stored.AppendLogFile, stored.RemoteCommand));
                TelnetConnectionProperties storedTelnet = UserSteps.FromFile<TelnetConnectionProperties>(h, itemId, SshTelnetIds.Properties_Telnet_Connection);
                Assert.Equal("2323 ", storedTelnet.Port + " " + storedTelnet.PuTTYSession);
                // The copied session is kept in the settings under its file name, not under its
                // display name.
                List<PuttySession> kept = UserSteps.FromFile<List<PuttySession>>(h, ConfigDataAccessor.SettingsId, SshTelnetIds.Properties_PuttySessions);
                Assert.Equal("Web%20Server", kept.Single().Name);
            });
        }

        [Fact]
        public void OpenItem_StartsPuttyWithTheItemsArguments_AndClosingTheTabEndsIt()
        {
            // a server that takes the connection and never answers keeps PuTTY waiting
            TcpListener server = new TcpListener(IPAddress.Loopback, 0);
            server.Start();
            // The port is kept as a string because the properties' Port field is set from a string
            // here.
            string port = ((IPEndPoint)server.LocalEndpoint).Port.ToString();
            // The log path contains a space, which checks that it reaches PuTTY as a single
            // argument.
            string log = Path.Combine(m_Dir, "a b.log"), command = Path.Combine(m_Dir, "cmd.txt");
            File.WriteAllText(command, "uptime\n");
            try
            {
                UserSteps.Run(() =>
                {
                    UserSteps.AssignCredential(AddSsh("ssh", "127.0.0.1", new SSHConnectionProperties { Port = port, PuTTYSession = "web server", Compression = true, Logfile = log, AppendLogFile = true, RemoteCommand = command, PseudoTerminal = true }),
                        "admin", "p\"w");
                    Guid telnet = UserSteps.AddConnection("telnet", new ConnectionProperties { Protocol = ConnectionProtocols.Telnet, Destination = "127.0.0.1" }, SshTelnetIds.NodeRole_Telnet);
                    SyncTestEnvironment.SetProperties(telnet, SshTelnetIds.Properties_Telnet_Connection, new TelnetConnectionProperties { Port = port, PuTTYSession = string.Empty });
                    UserSteps.AssignCredential(telnet, "admin", "secret");
                }, h =>
                {
                    IConnectionDocument ssh = UserSteps.Open(h, "ssh");
                    // The stored lower-case session name is passed to -load as "Web Server", the
                    // name PuTTY's file gives.
                    Assert.Equal(new[] { "-ssh", "-load", "Web Server", "-P", port, "-l", "admin", "-pw", "p\"w", "-C", "-sessionlog", log, "-logappend", "-m", command, "-t", "127.0.0.1" },
                        PuttyArguments(ssh));
                    // Telnet: its own port and session, and no password on the command line.
                    IConnectionDocument telnet = UserSteps.Open(h, "telnet");
                    Assert.Equal(new[] { "-telnet", "-P", port, "-l", "admin", "127.0.0.1" }, PuttyArguments(telnet));

                    // Each tab is closed on the UI thread, and its PuTTY process must exit within
                    // five seconds; afterwards the connection manager must hold no documents.
                    foreach (IConnectionDocument tab in new[] { ssh, telnet })
                    {
                        System.Diagnostics.Process putty = ((PuttyClientControl)tab.ClientControl).ExternalProcess;
                        h.Run(() => tab.CloseDocument());
                        Assert.True(putty.WaitForExit(5000));
                    }
                    Assert.Empty(ConnectionManagerAccessor.ConnectionManager.ConnectionDocuments);
                });
            }
            finally
            {
                server.Stop();
            }
        }

        [Fact]
        public void LinuxRestartAndShutdownMenu_SendsTheCommandOverSsh_AndReportsTheServersItCouldNotReach()
        {
            // user, password and port of the server SshTestServer.sh started
            string[] login = File.ReadAllLines("/tmp/cloudadmin-sshtest/login");
            string received = "/tmp/cloudadmin-sshtest/received";
            // Counts exact matches of a line in the server's received file. Counting before and
            // after the action makes lines left by earlier runs irrelevant.
            Func<string, int> count = line => File.ReadAllLines(received).Count(cp => cp == line);
            UserSteps.Run(() =>
            {
                Guid folder = SyncTestEnvironment.AddItem("linux servers", DataAccessor.GetRootItem(NodeTypeIds.FolderConnections).ItemId, NodeTypeIds.FolderConnections);
                // linux1 has valid credentials, linux2 has none, and linux3 has a wrong password,
                // so only linux1 can run the command.
                UserSteps.AssignCredential(AddSsh("linux1", "127.0.0.1", new SSHConnectionProperties { Port = login[2] }, folder), login[0], login[1]);
                AddSsh("linux2", "127.0.0.1", new SSHConnectionProperties { Port = login[2] }, folder);
                UserSteps.AssignCredential(AddSsh("linux3", "127.0.0.1", new SSHConnectionProperties { Port = login[2] }, folder), login[0], "wrong");
            }, h =>
            {
                int reboots = count("reboot"), shutdowns = count("init 0");
                // Restart on the folder: its servers, after the user agreed; one without credentials and one refused by the server are reported.
                h.Answer("Would you like to restart the chosen Server(s)? (The Server will be closed immediately, no users will be notified)", "Yes");
                // One OK is registered for each of the two servers that are reported as
                // unreachable.
                h.Answer("Remote Command", "OK");
                h.Answer("Remote Command", "OK");
                ToolStripItem restart = MenuItem(h, "linux servers", "Restart SSH server");
                h.Run(() => restart.PerformClick());
                Assert.True(h.Answered);
                // Only linux1 is reached, so the reboot count rises by exactly one.
                Assert.Equal(reboots + 1, count("reboot"));
                Assert.Contains(h.Messages, cp => cp.ToString().Contains("No credentials configured for the server linux2."));
                Assert.Contains(h.Messages, cp => cp.ToString().Contains("Error during executing Command to shutdown or restart the server linux3"));

                // Shut down the one server.
                h.Answer("Would you like to shutdown the chosen server(s)? (The Server will be closed immediately, no users will be notified)", "Yes");
                ToolStripItem shutdown = MenuItem(h, "linux1", "Shutdown SSH server");
                h.Run(() => shutdown.PerformClick());
                Assert.True(h.Answered);
                Assert.Equal(shutdowns + 1, count("init 0"));
            });
        }

        /// <summary>True when the button, painted as on the screen, shows text pixels (unlike its face) inside its border and focus frame.</summary>
        static bool CaptionDrawn(Control button)
        {
            // The bitmap and graphics are sized to the button and disposed after the scan.
            using (System.Drawing.Bitmap bitmap = new System.Drawing.Bitmap(button.Width, button.Height))
            using (System.Drawing.Graphics graphics = System.Drawing.Graphics.FromImage(bitmap))
            {
                // OnPaint is protected, so it is invoked through reflection to render the button
                // into the bitmap.
                typeof(Control).GetMethod("OnPaint", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(button, new object[] { new PaintEventArgs(graphics, button.ClientRectangle) });
                // Pixel (5,5) is taken as the face colour; the scan keeps a 6-pixel margin, so a
                // button under 13 pixels wide or tall is reported as showing no caption.
                System.Drawing.Color face = bitmap.GetPixel(5, 5);
                for (int x = 6; x < button.Width - 6; x++)
                    for (int y = 6; y < button.Height - 6; y++)
                        if (bitmap.GetPixel(x, y) != face)
                            return true;
                return false;
            }
        }

        /// <summary>The entry of the navigation tree's context menu for the item, as the menu shows it when it opens (once: the entries of an earlier opening are gone).</summary>
        static ToolStripItem MenuItem(MainFormHarness h, string item, string text)
        {
            // Selects the item first, so the context menu is built for it when shown.
            UserSteps.Select(h, item);
            return h.Run(() =>
            {
                ContextMenuStrip menu = h.Form.NavigationTree.ContextMenuStrip;
                menu.Show(h.Form.NavigationTree, System.Drawing.Point.Empty);
                // Searches nested drop-downs as well; Single throws when the entry is missing or
                // appears twice.
                ToolStripItem found = All(menu.Items).Single(cp => cp.Text == text);
                // The menu is closed again so the test can click the returned entry later.
                menu.Close();
                return found;
            });
        }

        static IEnumerable<ToolStripItem> All(ToolStripItemCollection items)
        {
            // Depth-first in menu order: each item comes before the items of its drop-down,
            // through all levels.
            foreach (ToolStripItem item in items)
            {
                yield return item;
                if (item is ToolStripDropDownItem dropDown)
                    foreach (ToolStripItem sub in All(dropDown.DropDownItems))
                        yield return sub;
            }
        }
    }
}
