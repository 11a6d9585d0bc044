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
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Interfaces;
using DevComponents.DotNetBar.Controls;
using PlugInSSHTelnet.Controls;
using PlugInSSHTelnet.DataObjects;
using PlugInSSHTelnet;
using PlugInSSHTelnet.Helper;
using prileno.SshLib;
using prileno.vSIT2;
using Xunit;

namespace CloudAdmin.Tests
{
    /// <summary>
    /// The SSH/Telnet plug-in's own rules: PuTTY's sessions (files under ~/.putty on Unix) as the
    /// session list sees them through the registry, PuTTY's command line for an item, and the SSH
    /// command sent to Debian's OpenSSH server started by SshTestServer.sh.
    /// </summary>
    [Collection("DataAccessor")]
    public class PlugInSSHTelnetTests : IDisposable
    {
        readonly string m_Dir = Path.Combine(Path.GetTempPath(), "PlugInSSHTelnetTests-" + Guid.NewGuid());

        public PlugInSSHTelnetTests()
        {
            PuttySessionStore.PuttyDirectory = Path.Combine(m_Dir, ".putty");
            Directory.CreateDirectory(Path.Combine(m_Dir, ".putty", "sessions"));
            File.WriteAllText(Path.Combine(m_Dir, ".putty", "sessions", "Web%20Server"), "HostName=web\nPortNumber=2222\n");
        }

        public void Dispose()
        {
            Directory.Delete(m_Dir, true);
        }

        static List<string> StartedArguments(IClientControl client, ConnectionParameter connection, CredentialsParameter credentials)
        {
            Assert.True(client.Connect(connection, credentials));
            int pid = ((PuttyClientControl)client).ExternalProcess.Id;
            string cmdline = string.Empty;
            // until the started process runs PuTTY (before its exec it still shows the test's command line)
            for (int i = 0; i < 50 && !cmdline.StartsWith("putty\0") && !cmdline.Contains("/putty\0"); i++, Thread.Sleep(100))
                cmdline = File.ReadAllText("/proc/" + pid + "/cmdline");
            return cmdline.TrimEnd('\0').Split('\0').Skip(1).ToList();
        }

        [Fact]
        public void PuttySessionFiles_FillTheSessionList()
        {
            using (SSHConnectionPropertiesControl page = new SSHConnectionPropertiesControl())
            {
                ComboBoxEx sessions = (ComboBoxEx)page.Controls.Find("comboBoxExSession", true)[0];
                // Mono's registry keeps key names in lower case; PuTTY gets the file's name back (below).
                Assert.Equal(new[] { " (None)", "web server" }, sessions.Items.Cast<object>().Select(i => i.ToString()));
            }
            File.Delete(Path.Combine(m_Dir, ".putty", "sessions", "Web%20Server"));
            Assert.Empty(PuttySessionStore.GetRegistrySessions());
        }

        [Fact]
        public void OpenItem_StartsPuttyWithTheItemsArguments_AndDisconnectEndsIt()
        {
            // a server that takes the connection and never answers keeps PuTTY waiting
            TcpListener server = new TcpListener(IPAddress.Loopback, 0);
            server.Start();
            string port = ((IPEndPoint)server.LocalEndpoint).Port.ToString();
            var plugIn = new PlugInSSHTelnet.PlugInSSHTelnet();
            string log = Path.Combine(m_Dir, "a b.log"), command = Path.Combine(m_Dir, "cmd.txt");
            File.WriteAllText(command, "uptime\n");
            var connection = new ConnectionParameter { ConnectionProperties = new ConnectionProperties { Destination = "127.0.0.1" }, Protocol = ConnectionProtocols.SSH };
            connection.Properties.Add(new SSHConnectionProperties { Port = port, PuTTYSession = "web server", Compression = true, Logfile = log, AppendLogFile = true, RemoteCommand = command, PseudoTerminal = true });
            var credentials = new CredentialsParameter { CredentialsProperties = new CredentialsProperties { Username = "admin", Password = vSecureIT2.SetClearTextPassword("p\"w") } };

            IClientControl ssh = plugIn.GetClientControl(ConnectionProtocols.SSH);
            Assert.Equal(new[] { "-ssh", "-load", "Web Server", "-P", port, "-l", "admin", "-pw", "p\"w", "-C", "-sessionlog", log, "-logappend", "-m", command, "-t", "127.0.0.1" },
                StartedArguments(ssh, connection, credentials));
            var process = ((PuttyClientControl)ssh).ExternalProcess;
            ssh.Disconnect();
            Assert.True(process.WaitForExit(5000));

            // Telnet: its own port and session, and no password on the command line.
            connection.Properties.Add(new TelnetConnectionProperties { Port = port, PuTTYSession = string.Empty });
            IClientControl telnet = plugIn.GetClientControl(ConnectionProtocols.Telnet);
            Assert.Equal(new[] { "-telnet", "-P", port, "-l", "admin", "127.0.0.1" }, StartedArguments(telnet, connection, credentials));
            ((Control)telnet).Dispose();
            Assert.True(((PuttyClientControl)telnet).ExternalProcess.WaitForExit(5000));
            server.Stop();
        }

        [Fact]
        public void SshExecutor_SendsTheCommand_AndAWrongPasswordThrows()
        {
            // user, password and port of the server SshTestServer.sh started
            string[] login = File.ReadAllLines("/tmp/cloudadmin-sshtest/login");
            string received = "/tmp/cloudadmin-sshtest/received";
            string command = "init 0 #" + Guid.NewGuid();

            Assert.True(new SshExecutor(null).ExecuteSSHv2("127.0.0.1", login[0], login[1], command, int.Parse(login[2])));
            Assert.Contains(command, File.ReadAllLines(received));
            Assert.ThrowsAny<Exception>(() => new SshExecutor(null).ExecuteSSHv2("127.0.0.1", login[0], "wrong", "reboot", int.Parse(login[2])));
        }

        [Fact]
        public void RestartLinux_SendsRebootWithTheAssignedCredentials_AndReportsAnItemWithout()
        {
            string[] login = File.ReadAllLines("/tmp/cloudadmin-sshtest/login");
            string received = "/tmp/cloudadmin-sshtest/received";
            using (SyncTestEnvironment env = new SyncTestEnvironment())
            {
                Guid root = DataAccessor.GetRootItem(NodeTypeIds.FolderConnections).ItemId;
                Guid withCreds = SyncTestEnvironment.AddItem("linux1", root, NodeTypeIds.Connection), without = SyncTestEnvironment.AddItem("linux2", root, NodeTypeIds.Connection);
                SyncTestEnvironment.SetProperties(withCreds, NodeRolePropertyIds.ConnectionProperties, new ConnectionProperties { Destination = "127.0.0.1", Protocol = ConnectionProtocols.SSH });
                SyncTestEnvironment.SetProperties(withCreds, SshTelnetIds.Properties_SSH_Connection, new SSHConnectionProperties { Port = login[2] });
                SyncTestEnvironment.SetProperties(withCreds, NodeRolePropertyIds.CredAssignment, new AssignedCredentialsProperties { CredentialsId = SyncTestEnvironment.AddCredential(login[0], login[1]) });
                int reboots = File.ReadAllLines(received).Count(l => l == "reboot");

                DataAccessTests.AnswerDialog("Yes", () => { LinuxShutdownRestartHelper.OnShutdownOrRestartServerLinux(new List<Guid> { withCreds, without }, false, true); return 0; });
                Assert.Equal(reboots + 1, File.ReadAllLines(received).Count(l => l == "reboot"));
                Assert.Contains("No credentials configured", env.Output);
                Assert.Contains("No credentials configured", DataAccessor.LogsGet(LogTypes.Error, Guid.Empty, DateTime.MaxValue, DateTime.MaxValue).Single().Details);
            }
        }
    }
}
