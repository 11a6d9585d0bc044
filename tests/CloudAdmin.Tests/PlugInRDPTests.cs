/*
 * Exercises the RDP plug-in outside the main window against a data store created in a fresh
 * temporary directory for each test. The constructor installs a Windows Forms synchronization
 * context, points DataAccessor's files into that directory, initializes the store and swaps in a
 * recording message handler; Dispose restores the handler and deletes the directory. Connection
 * tests first choose the retry behaviour with SetRetry, then open a client on a loopback port and
 * pump the message loop until the tab's connect or disconnect counters reach the expected value.
 * Import tests write .rdp files, read them and deserialize the stored property XML back.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Windows.Forms;
using CloudAdminAPI.Access;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Helper;
using CloudAdminCommon.Interfaces;
using CommonHelper.Helper;
using eTaskDialogButton = DevComponents.DotNetBar.eTaskDialogButton;
using eTaskDialogResult = DevComponents.DotNetBar.eTaskDialogResult;
using PlugInRDP;
using PlugInRDP.Controls;
using PlugInRDP.DataObjects;
using PlugInRDP.Dialogs;
using PlugInRDP.Helper;
using PlugInRDP.RDPControl;
using Xunit;

namespace CloudAdmin.Tests
{
    /// <summary>
    /// The RDP plug-in's rules without the main window (its jobs from the main window: ConnectionTests):
    /// which disconnect codes retry, the retry question, the import options of .rdp files and the
    /// client check, on a data file made here.
    /// </summary>
    [Collection("DataAccessor")]
    public class PlugInRDPTests : IDisposable
    {
        /// <summary>Records the messages' titles and answers the questions in turn (then No).</summary>
        sealed class Messages : IMessageHandler
        {
            /// <summary>
            /// Holds one entry per message in arrival order: the title, or the text for the
            /// overload that has no title. Tests count these entries to count retry prompts.
            /// </summary>
            public readonly List<string> Titles = new List<string>();
            /// <summary>
            /// Replies are taken one per question; once the queue is empty, every further question
            /// is answered No.
            /// </summary>
            public readonly Queue<eTaskDialogResult> Answers = new Queue<eTaskDialogResult>();
            void Add(string title) { Titles.Add(title); }
            public void AddMessage(IWin32Window owner, MessageTypes type, string text) { Add(text); }
            public void AddMessage(IWin32Window owner, MessageTypes type, string title, Exception ex) { Add(title); }
            public void AddMessage(IWin32Window owner, MessageTypes type, string title, Exception ex, bool show) { Add(title); }
            public void AddMessage(IWin32Window owner, MessageTypes type, string title, string text) { Add(title); }
            public void AddMessage(IWin32Window owner, MessageTypes type, string title, string text, bool show) { Add(title); }
            public void AddMessage(IWin32Window owner, MessageTypes type, string title, string text, Exception ex) { Add(title); }
            /// <summary>
            /// This is the only overload that returns a reply, so it is the one asking questions.
            /// For example, with one Yes queued, the first retry question gets Yes, the second gets
            /// No, and Titles ends with two entries.
            /// </summary>
            public eTaskDialogResult AddMessage(IWin32Window owner, MessageTypes type, string title, string text, bool show, eTaskDialogButton buttons) { Add(title); return Answers.Count > 0 ? Answers.Dequeue() : eTaskDialogResult.No; }
        }

        /// <summary>
        /// The directory name is unique per test instance, so runs never share data files; Dispose
        /// removes it recursively.
        /// </summary>
        readonly string m_Dir = Path.Combine(Path.GetTempPath(), "PlugInRDPTests-" + Guid.NewGuid());
        readonly Messages m_Messages = new Messages();
        /// <summary>
        /// Field initializers run before the constructor body, so this captures the handler that
        /// was active before the constructor replaces it.
        /// </summary>
        readonly IMessageHandler m_OldMessages = MessagesAccessor.Messages;
        readonly RdpPlugIn m_PlugIn = new RdpPlugIn();

        public PlugInRDPTests()
        {
            // Gives the test thread a Windows Forms synchronization context, so anything posted
            // through SynchronizationContext.Current runs here when Pump calls
            // Application.DoEvents.
            SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
            Directory.CreateDirectory(m_Dir);
            DataAccessor.OfflineFile = Path.Combine(m_Dir, "offline.xml");
            DataAccessor.Offline = false;
            DataAccessor.EnvironmentFile = Path.Combine(m_Dir, "env", "data.xml");
            // Every test depends on a store initialized from these paths, so a failed Initialize
            // stops the test at construction.
            Assert.True(DataAccessor.Initialize());
            // The handler is swapped only after Initialize, so only messages raised by the tests
            // themselves are recorded.
            MessagesAccessor.Messages = m_Messages;
        }

        public void Dispose()
        {
            MessagesAccessor.Messages = m_OldMessages;
            Directory.Delete(m_Dir, true);
        }

        /// <summary>
        /// Runs the message loop in 10 ms steps until the condition holds or the time limit passes.
        /// It then checks the condition once more, so a state reached during the last sleep still
        /// counts. It returns false on timeout, and callers assert on that result.
        /// </summary>
        static bool Pump(Func<bool> until, int milliseconds = 10000)
        {
            var watch = Stopwatch.StartNew();
            while (!until() && watch.ElapsedMilliseconds < milliseconds)
            {
                Application.DoEvents();
                Thread.Sleep(10);
            }
            return until();
        }

        static int FreePort()
        {
            // Binding to port 0 lets the OS pick a free loopback port. After Stop the port is
            // closed, so connections to it are refused until something listens there.
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            return port;
        }

        /// <summary>An RDP item of the given port on 127.0.0.1, sized to its tab.</summary>
        static ConnectionParameter Item(int port)
        {
            var connection = new ConnectionParameter
            {
                BaseItem = new BaseItem { ItemId = Guid.NewGuid(), Text = "rdp" },
                ConnectionProperties = new ConnectionProperties { Destination = "127.0.0.1" },
                DisplayProperties = new DisplayProperties { ConnectionPlace = ConnectionPlace.Container, AutoSize = true },
                Protocol = ConnectionProtocols.RDP
            };
            // The RDP port goes into the RDPConnectionProperties added to Properties, not into
            // ConnectionProperties, which carries only the destination.
            connection.Properties.Add(new RDPConnectionProperties { Port = port });
            return connection;
        }

        sealed class Tab
        {
            public readonly RdpClientControl Client;
            public int Connected, Disconnected;

            /// <summary>
            /// The cast requires GetClientControl to return an RdpClientControl for RDP, and throws
            /// otherwise. The fixed 640x480 size gives the control a desktop size without any
            /// window.
            /// </summary>
            public Tab(IClientControl client)
            {
                Client = (RdpClientControl)client;
                Client.OnConnected += () => Connected++;
                Client.OnDisconnected += () => Disconnected++;
                Client.Size = new System.Drawing.Size(640, 480);
            }
        }

        Tab Open(ConnectionParameter connection)
        {
            var tab = new Tab(m_PlugIn.GetClientControl(ConnectionProtocols.RDP));
            // Connect must succeed at once; the connection's outcome arrives later through the
            // Connected and Disconnected counters.
            Assert.True(tab.Client.Connect(connection, null));
            return tab;
        }

        static void SetRetry(ConnectionSettings.RetryConnectFailedTypes type, string codes = "", int attempts = 3)
        {
            // Replaces the whole ConnectionSettings object, so the retry kind, the code list (such
            // as "264; 516"), a wait time of 1 and the attempt limit are always set together.
            ConfigDataAccessor.ConnectionSettings = new ConnectionSettings { RetryConnectFails = type, RetryReturnCodes = codes, RetryWaitTime = 1, RetryMaxAttempts = attempts };
        }

        [Fact]
        public void UnreachableHost_RetriesAutomaticallyOnTheListedCodes_OtherwiseReportsTheDisconnect()
        {
            // 516: the connection was refused. A code that is not listed ends the session at once.
            SetRetry(ConnectionSettings.RetryConnectFailedTypes.AutomaticReconnect, "264");
            // Only 264 is listed, so the refusal (516) is not retried and the session ends with
            // exactly one disconnect.
            Tab refused = Open(Item(FreePort()));
            Assert.True(Pump(() => refused.Disconnected == 1));

            SetRetry(ConnectionSettings.RetryConnectFailedTypes.AutomaticReconnect, "264; 516");
            int port = FreePort();
            Tab tab = Open(Item(port));
            // The client now retries refusals while the port is still closed. After 300 ms a
            // listener opens on that same port, so a later attempt connects with no disconnect
            // reported in between.
            Thread.Sleep(300);
            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            try
            {
                Assert.True(Pump(() => tab.Connected == 1));
                Assert.Equal(0, tab.Disconnected);
                // An explicit Disconnect must still raise OnDisconnected exactly once.
                tab.Client.Disconnect();
                Assert.True(Pump(() => tab.Disconnected == 1));
            }
            finally
            {
                // Releases the port even when an assertion fails.
                listener.Stop();
            }
        }

        [Fact]
        public void UnreachableHost_AsksToRetry_AndNoEndsTheSession()
        {
            SetRetry(ConnectionSettings.RetryConnectFailedTypes.ErrorMessageWithRetry);
            // With one Yes queued, the first refusal asks and gets Yes, the retry is refused
            // again, the second question gets the default No, and the session ends. That gives two
            // titles, each naming code 516.
            m_Messages.Answers.Enqueue(eTaskDialogResult.Yes);
            Tab tab = Open(Item(FreePort()));
            Assert.True(Pump(() => tab.Disconnected == 1));
            Assert.Equal(2, m_Messages.Titles.Count);
            Assert.All(m_Messages.Titles, t => Assert.Contains("516", t));
        }

        string WriteRdp(string name, params string[] lines)
        {
            // .rdp content is one "name:type:value" setting per line.
            string file = Path.Combine(m_Dir, name);
            File.WriteAllLines(file, lines);
            return file;
        }

        T Stored<T>(Guid itemId, Guid propertiesId, PropertiesUsageTypes usage = PropertiesUsageTypes.Default)
        {
            // Fetches the XML stored for the item's connection node under the given property ID
            // and usage, then deserializes it as T. A group stored as Personal must be read with
            // Personal usage.
            return (T)SerializerFunctions.GetObjectFromXmlString(typeof(T), DataAccessor.PropertiesGet(itemId, NodeTypeIds.Connection, propertiesId, usage));
        }

        [Fact]
        public void ReadFile_StoresEachGroupAsItsOptionSays()
        {
            Guid folder = DataAccessor.GetRootItem(NodeTypeIds.FolderConnections).ItemId;
            string errors = null;
            // The connection group is stored for the current user and the experience group is not
            // stored; other groups keep their default usage.
            var options = new ImportOptionsRdp { Connection = PropertiesUsageTypes.Personal, Experience = PropertiesUsageTypes.NotUsed };
            Assert.True(new ReadRdpFile().ReadFile(WriteRdp("a.rdp", "full address:s:personal", "server port:i:4000", "session bpp:i:8"), folder, ref errors, options));
            // A missing file makes ReadFile return false, with the same errors reference passed
            // in.
            Assert.False(new ReadRdpFile().ReadFile(Path.Combine(m_Dir, "missing.rdp"), folder, ref errors, options));

            // The imported item is named after the full address value, so each test looks it up by
            // that text.
            Guid item = DataAccessor.BaseItemGetChilds(folder).Single(i => i.Text == "personal").ItemId;
            List<IPropertiesItemData> stored = DataAccessor.PropertiesGetAll(item);
            // The personal connection group carries the current user's ID, while the gateway
            // group, left at its default option, is stored with an empty user ID.
            Assert.Equal(DataAccessor.UserId, stored.Single(p => p.PropertiesId == NodeRolePropertyIds.RDP_Connection).UserId);
            Assert.Equal(Guid.Empty, stored.Single(p => p.PropertiesId == NodeRolePropertyIds.RDP_Gateway).UserId);
            Assert.DoesNotContain(stored, p => p.PropertiesId == NodeRolePropertyIds.RDP_Experience);
            Assert.Equal(4000, Stored<RDPConnectionProperties>(item, NodeRolePropertyIds.RDP_Connection, PropertiesUsageTypes.Personal).Port);
        }

        [Fact]
        public void ReadFile_StoresTheSettingsAsTheFileMeansThem()
        {
            Guid folder = DataAccessor.GetRootItem(NodeTypeIds.FolderConnections).ItemId;
            string errors = null;
            // The trailing empty line must be tolerated. Default ImportOptionsRdp stores every
            // group with default usage, which is why Stored is called without a usage here.
            Assert.True(new ReadRdpFile().ReadFile(WriteRdp("b.rdp", "full address:s:meant", "alternate shell:s:C:\\Tools\\app.exe", "authentication level:i:1",
                "negotiate security layer:i:1", "audiomode:i:1", ""), folder, ref errors, new ImportOptionsRdp()));

            Guid item = DataAccessor.BaseItemGetChilds(folder).Single(i => i.Text == "meant").ItemId;
            Assert.Equal("C:\\Tools\\app.exe", Stored<RDPStartProgramProperties>(item, NodeRolePropertyIds.RDP_Program).ExecutablePath);
            RDPConnectionProperties connection = Stored<RDPConnectionProperties>(item, NodeRolePropertyIds.RDP_Connection);
            // Comparing both values as one array means a failure shows both of them:
            // authentication level 1 maps to RequireAuth and negotiate security layer 1 maps to
            // DisableCredSSP false.
            Assert.Equal(new object[] { RDPConnectionProperties.AuthenticationLevel.RequireAuth, false }, new object[] { connection.Authentication, connection.DisableCredSSP });
            Assert.Equal(RDPLocalResourcesProperties.RDPRemoteAudioPlayback.PlayOnServer, Stored<RDPLocalResourcesProperties>(item, NodeRolePropertyIds.RDP_Resources).RemoteAudioPlayback);
        }

        [Fact]
        public void ComponentCheck_ReportsTheRdpClientVersion()
        {
            // Single throws unless the check yields exactly one entry; its text must begin with
            // the RDP control's version.
            ComponentCheckData check = m_PlugIn.ExecuteCheck().Single();
            Assert.Equal(ComponentCheckResult.OK, check.Result);
            Assert.StartsWith(RdpControl.Version.ToString(), check.Text);
        }
    }
}
