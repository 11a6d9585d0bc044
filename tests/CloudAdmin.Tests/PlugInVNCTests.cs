using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using CloudAdminAPI.DataObjects;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Interfaces;
using PlugInVNC.Controls;
using PlugInVNC.DataObjects;
using prileno.vSIT2;
using Xunit;

namespace CloudAdmin.Tests
{
    /// <summary>The VNC plug-in's viewer against Debian's TigerVNC server on 127.0.0.1.</summary>
    [Collection("DataAccessor")]
    public class PlugInVNCTests
    {
        static Process Run(string file, string args)
        {
            return Process.Start(new ProcessStartInfo(file, args) { UseShellExecute = false, RedirectStandardError = true });
        }

        [Fact]
        public void OpenItem_ViewerLogsOnWithTheStoredPassword_AndDisconnectEndsIt()
        {
            TcpListener free = new TcpListener(IPAddress.Loopback, 0);
            free.Start();
            int port = ((IPEndPoint)free.LocalEndpoint).Port;
            free.Stop();
            string dir = Path.Combine(Path.GetTempPath(), "PlugInVNCTests-" + Guid.NewGuid());
            Directory.CreateDirectory(dir);
            string passwd = Path.Combine(dir, "passwd");
            Run("sh", "-c \"echo secret12 | vncpasswd -f > " + passwd + "\"").WaitForExit();
            Process server = Run("Xtigervnc", ":" + (port % 10000 + 200) + " -localhost -rfbport " + port + " -SecurityTypes VncAuth -PasswordFile " + passwd);
            string log = string.Empty;
            server.ErrorDataReceived += (s, e) => { lock (dir) log += e.Data + "\n"; };
            server.BeginErrorReadLine();
            try
            {
                Thread.Sleep(1000);
                var connection = new ConnectionParameter { ConnectionProperties = new ConnectionProperties { Destination = "127.0.0.1" }, Protocol = ConnectionProtocols.VNC };
                connection.Properties.Add(new VNCConnectionProperties { Port = port.ToString(), Encoding = VNCEncodingTypes.ZRLE });
                var credentials = new CredentialsParameter { CredentialsProperties = new CredentialsProperties { Password = vSecureIT2.SetClearTextPassword("secret12") } };

                IClientControl viewer = new PlugInVNC.PlugInVNC().GetClientControl(ConnectionProtocols.VNC);
                Assert.True(viewer.Connect(connection, credentials));
                Process process = ((VncClientControl)viewer).ExternalProcess;
                for (int i = 0; i < 100 && !log.Contains("Server default pixel format"); i++)
                    Thread.Sleep(100);
                string[] args = File.ReadAllText("/proc/" + process.Id + "/cmdline").TrimEnd('\0').Split('\0');
                Assert.Equal(new[] { "-Shared=1", "-ReconnectOnError=0", "-AutoSelect=0", "-PreferredEncoding", "ZRLE", "-PasswordFile" }, args.Skip(1).Take(6));
                Assert.Equal("127.0.0.1::" + port, args.Last());
                Assert.Contains("Server default pixel format", log);
                Assert.DoesNotContain("Authentication failure", log);

                viewer.Disconnect();
                Assert.True(process.WaitForExit(5000));
                Assert.False(File.Exists(args[7]));
            }
            finally
            {
                server.Kill();
                Directory.Delete(dir, true);
            }
        }
    }
}
