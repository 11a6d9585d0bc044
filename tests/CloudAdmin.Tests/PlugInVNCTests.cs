/*
 * Checks the VNC plug-in end to end: it saves connection and proxy settings through the properties
 * dialog, then opens the connection against a real Xtigervnc server on the loopback interface. The
 * test reserves a free port, writes a password file with vncpasswd and starts the server there,
 * gathering its stderr into a shared log string. UserSteps.Run first adds the connection and two
 * credentials, then the second delegate works the dialog and the opened tab through the harness h.
 * Pick chooses credential entries by mouse or by keys and checks where the drop-down appears.
 */
using System;
using System.Diagnostics;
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
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Interfaces;
using CloudAdminUI.Dialogs;
using DevComponents.AdvTree;
using DevComponents.DotNetBar.Controls;
using PlugInVNC.Controls;
using PlugInVNC.DataObjects;
using Xunit;

namespace CloudAdmin.Tests
{
    /// <summary>The VNC plug-in from the running main window, against Debian's TigerVNC server on 127.0.0.1.</summary>
    [Collection("DataAccessor")]
    public class PlugInVNCTests
    {
        static Process Run(string file, string args)
        {
            // Starts the program directly, not through a shell, and redirects only stderr, so the
            // caller has to call BeginErrorReadLine to receive it.
            return Process.Start(new ProcessStartInfo(file, args) { UseShellExecute = false, RedirectStandardError = true });
        }

        [Fact]
        public void PropertiesWithProxyCredentialsAreSaved_AndOpeningTheItemStartsTheViewerForItsHostAndPort()
        {
            // Binding to port 0 lets the system choose a free port; the listener is stopped at
            // once so the VNC server can bind the same number.
            TcpListener free = new TcpListener(IPAddress.Loopback, 0);
            free.Start();
            int port = ((IPEndPoint)free.LocalEndpoint).Port;
            free.Stop();
            string dir = Path.Combine(Path.GetTempPath(), "PlugInVNCTests-" + Guid.NewGuid());
            Directory.CreateDirectory(dir);
            string passwd = Path.Combine(dir, "passwd");
            // WaitForExit makes sure the password file has been written before the server that
            // reads it is started.
            Run("sh", "-c \"echo secret12 | vncpasswd -f > " + passwd + "\"").WaitForExit();
            // The display number comes from the port: port 45123 gives 45123 % 10000 + 200 =
            // display :5323. -localhost and VncAuth make the server accept only loopback clients
            // that know the password.
            Process server = Run("Xtigervnc", ":" + (port % 10000 + 200) + " -localhost -rfbport " + port + " -SecurityTypes VncAuth -PasswordFile " + passwd);
            string log = string.Empty;
            // Error lines arrive on another thread, so appends to log lock on dir, a local object
            // that only this method uses.
            server.ErrorDataReceived += (s, e) => { lock (dir) log += e.Data + "\n"; };
            server.BeginErrorReadLine();
            Guid itemId = Guid.Empty, proxyCredential = Guid.Empty;
            try
            {
                UserSteps.Run(() =>
                {
                    itemId = UserSteps.AddConnection("vnc", new ConnectionProperties { Protocol = ConnectionProtocols.VNC, Destination = "127.0.0.1" }, PlugInVNC.PlugInVNC.NodeRole_VNC);
                    SyncTestEnvironment.AddCredential("vncuser", "secret12");
                    proxyCredential = SyncTestEnvironment.AddCredential("proxyuser", "proxypw");
                }, h =>
                {
                    CustomPropertiesDialog dialog = UserSteps.Properties(h, "vnc");
                    // the connection's credential chosen from the credentials tree with the mouse
                    Pick(h, h.Run(() => MainFormHarness.Controls(UserSteps.Page(dialog, NodeRolePropertyIds.CredAssignment)).OfType<ComboTree>().Single()), "vncuser", false);
                    ComboTree proxy = null;
                    // The selected indexes are cast from the enum values, so the combo items must
                    // follow enum order for ZRLE and Socks5 to be stored.
                    h.Run(() =>
                    {
                        Control page = UserSteps.Page(dialog, PlugInVNC.PlugInVNC.Properties_VNC_Connection);
                        UserSteps.Find<MaskedTextBox>(page, "textBoxPort").Text = port.ToString();
                        UserSteps.Find<ComboBoxEx>(page, "comboBoxExEncoding").SelectedIndex = (int)VNCEncodingTypes.ZRLE;
                        UserSteps.Find<ComboBoxEx>(page, "comboBoxExProxyType").SelectedIndex = (int)VNCProxyTypes.Socks5;
                        UserSteps.Find<TextBox>(page, "textBoxProxyIp").Text = "127.0.0.2";
                        UserSteps.Find<MaskedTextBox>(page, "textBoxProxyPort").Text = "1080";
                        proxy = UserSteps.Find<ComboTree>(page, "comboTreeCredentials");
                    });
                    // the proxy credential with the keys
                    Pick(h, proxy, "proxyuser", true);
                    UserSteps.Ok(h, dialog);
                    VNCConnectionProperties stored = UserSteps.FromFile<VNCConnectionProperties>(h, itemId, PlugInVNC.PlugInVNC.Properties_VNC_Connection);
                    Assert.Equal(port + " ZRLE Socks5 127.0.0.2 1080 " + proxyCredential,
                        string.Join(" ", stored.Port, stored.Encoding, stored.ProxyType, stored.ProxyIP, stored.ProxyPort, stored.ProxyCredentialsId));

                    IConnectionDocument tab = UserSteps.Open(h, "vnc");
                    Process viewer = ((VncClientControl)tab.ClientControl).ExternalProcess;
                    // Polls at most 100 times at 100 ms, which gives the viewer about ten seconds
                    // to complete the handshake that the server logs as its default pixel format.
                    for (int i = 0; i < 100 && !log.Contains("Server default pixel format"); i++)
                        Thread.Sleep(100);
                    // cmdline holds the arguments separated by NUL bytes with a trailing NUL,
                    // which is trimmed first; args[0] is the program, args[1..6] the fixed
                    // options, args[7] the password file and the last entry host::port.
                    string[] args = File.ReadAllText("/proc/" + viewer.Id + "/cmdline").TrimEnd('\0').Split('\0');
                    Assert.Equal(new[] { "-Shared=1", "-ReconnectOnError=0", "-AutoSelect=0", "-PreferredEncoding", "ZRLE", "-PasswordFile" }, args.Skip(1).Take(6));
                    Assert.Equal("127.0.0.1::" + port, args.Last());
                    // the viewer logged on with the stored password
                    Assert.Contains("Server default pixel format", log);
                    Assert.DoesNotContain("Authentication failure", log);

                    // Closing the tab must end the viewer within five seconds and delete the
                    // temporary password file that args[7] names.
                    h.Run(() => tab.CloseDocument());
                    Assert.True(viewer.WaitForExit(5000));
                    Assert.False(File.Exists(args[7]));
                });
            }
            finally
            {
                server.Kill();
                Directory.Delete(dir, true);
            }
        }

        /// <summary>Chooses the entry from the combo's drop-down tree as the user does: the mouse opens it with the arrow and
        /// clicks the entry, the keys open it with Alt+Down, move with Down and take the entry with Enter. The tree opens
        /// below the combo, as wide as it, and closes with the choice.</summary>
        static void Pick(MainFormHarness h, ComboTree combo, string text, bool keys)
        {
            // The mouse path finds the drop-down button by its ▾ caption, so the lookup fails if
            // that caption changes.
            if (keys)
                h.Press(Keys.Alt | Keys.Down, combo);
            else
                h.Run(() => combo.Controls.OfType<Button>().Single(cp => cp.Text == "▾").PerformClick());
            // The open drop-down is the AdvTree, on any visible form, that shares the combo's node
            // collection; SingleOrDefault gives null when none is open and throws if two match.
            AdvTree tree = h.Run(() => Application.OpenForms.Cast<Form>().Where(cp => cp.Visible).SelectMany(MainFormHarness.Controls).OfType<AdvTree>().SingleOrDefault(cp => cp.Nodes == combo.Nodes));
            Assert.True(tree != null, "the drop-down did not open");
            h.Run(() =>
            {
                System.Drawing.Rectangle shown = tree.RectangleToScreen(tree.ClientRectangle), below = combo.RectangleToScreen(combo.ClientRectangle);
                // Allows 2 pixels on position and up to 4 pixels of narrowing: under a combo 200
                // wide whose bottom is at 300, a tree with top 301 and width 197 passes, and one
                // 205 wide fails.
                Assert.True(Math.Abs(shown.Top - below.Bottom) <= 2 && Math.Abs(shown.Left - below.Left) <= 2 && shown.Width >= below.Width - 4 && shown.Width <= below.Width, shown + " below " + below);
                Assert.True(shown.Height >= 100, "height " + shown.Height);
            });
            Node node = h.Run(() => All(combo.Nodes).Single(cp => cp.Text == text));
            if (keys)
            {
                // Checks the selection before each Down press, at most ten presses; Enter then
                // takes whatever is selected, and the assertion below reports a wrong entry.
                for (int i = 0; i < 10 && h.Run(() => tree.SelectedNode != node); i++)
                    h.Press(Keys.Down, tree);
                h.Press(Keys.Enter, tree);
            }
            else
                h.Click(tree, () => node);
            Assert.Equal(text, h.Run(() => combo.SelectedNode?.Text));
            Assert.False(h.Run(() => tree.FindForm().Visible), "the drop-down stayed open");
        }

        /// <summary>
        /// Depth-first, each parent before its children, so entries nested in folders are found; an
        /// empty collection yields nothing.
        /// </summary>
        static System.Collections.Generic.IEnumerable<Node> All(NodeCollection nodes)
        {
            foreach (Node node in nodes)
            {
                yield return node;
                foreach (Node child in All(node.Nodes))
                    yield return child;
            }
        }
    }
}
