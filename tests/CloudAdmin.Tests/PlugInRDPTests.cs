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
    /// The RDP plug-in's jobs without the main window: its client control against a listener on
    /// 127.0.0.1 (the RDP client stand-in connects by TCP), its property pages and the import of
    /// .rdp files, on a data file made here.
    /// </summary>
    [Collection("DataAccessor")]
    public class PlugInRDPTests : IDisposable
    {
        /// <summary>Records the messages' titles and answers the questions in turn (then No).</summary>
        sealed class Messages : IMessageHandler
        {
            public readonly List<string> Titles = new List<string>();
            public readonly Queue<eTaskDialogResult> Answers = new Queue<eTaskDialogResult>();
            void Add(string title) { Titles.Add(title); }
            public void AddMessage(IWin32Window owner, MessageTypes type, string text) { Add(text); }
            public void AddMessage(IWin32Window owner, MessageTypes type, string title, Exception ex) { Add(title); }
            public void AddMessage(IWin32Window owner, MessageTypes type, string title, Exception ex, bool show) { Add(title); }
            public void AddMessage(IWin32Window owner, MessageTypes type, string title, string text) { Add(title); }
            public void AddMessage(IWin32Window owner, MessageTypes type, string title, string text, bool show) { Add(title); }
            public void AddMessage(IWin32Window owner, MessageTypes type, string title, string text, Exception ex) { Add(title); }
            public eTaskDialogResult AddMessage(IWin32Window owner, MessageTypes type, string title, string text, bool show, eTaskDialogButton buttons) { Add(title); return Answers.Count > 0 ? Answers.Dequeue() : eTaskDialogResult.No; }
        }

        readonly string m_Dir = Path.Combine(Path.GetTempPath(), "PlugInRDPTests-" + Guid.NewGuid());
        readonly Messages m_Messages = new Messages();
        readonly IMessageHandler m_OldMessages = MessagesAccessor.Messages;
        readonly RdpPlugIn m_PlugIn = new RdpPlugIn();

        public PlugInRDPTests()
        {
            SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
            Directory.CreateDirectory(m_Dir);
            DataAccessor.OfflineFile = Path.Combine(m_Dir, "offline.xml");
            DataAccessor.Offline = false;
            DataAccessor.EnvironmentFile = Path.Combine(m_Dir, "env", "data.xml");
            Assert.True(DataAccessor.Initialize());
            MessagesAccessor.Messages = m_Messages;
        }

        public void Dispose()
        {
            MessagesAccessor.Messages = m_OldMessages;
            Directory.Delete(m_Dir, true);
        }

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
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            return port;
        }

        /// <summary>An RDP item of the given port on 127.0.0.1, sized to its tab.</summary>
        static ConnectionParameter Item(int port, params object[] properties)
        {
            var connection = new ConnectionParameter
            {
                BaseItem = new BaseItem { ItemId = Guid.NewGuid(), Text = "rdp" },
                ConnectionProperties = new ConnectionProperties { Destination = "127.0.0.1" },
                DisplayProperties = new DisplayProperties { ConnectionPlace = ConnectionPlace.Container, AutoSize = true },
                Protocol = ConnectionProtocols.RDP
            };
            connection.Properties.Add(new RDPConnectionProperties { Port = port });
            connection.Properties.AddRange(properties);
            return connection;
        }

        sealed class Tab
        {
            public readonly RdpClientControl Client;
            public int Connected, Disconnected;

            public Tab(IClientControl client)
            {
                Client = (RdpClientControl)client;
                Client.OnConnected += () => Connected++;
                Client.OnDisconnected += () => Disconnected++;
                Client.Size = new System.Drawing.Size(640, 480);
            }

            public Button ReconnectButton
            {
                get { return (Button)Client.Controls.Find("buttonReconnect", true).FirstOrDefault(); }
            }
        }

        Tab Open(ConnectionParameter connection)
        {
            var tab = new Tab(m_PlugIn.GetClientControl(ConnectionProtocols.RDP));
            Assert.True(tab.Client.Connect(connection, null));
            return tab;
        }

        static void SetRetry(ConnectionSettings.RetryConnectFailedTypes type, string codes = "", int attempts = 3)
        {
            ConfigDataAccessor.ConnectionSettings = new ConnectionSettings { RetryConnectFails = type, RetryReturnCodes = codes, RetryWaitTime = 1, RetryMaxAttempts = attempts };
        }

        [Fact]
        public void RdpItemConnectsToTheHost_AndDisconnectEndsTheSession()
        {
            Assert.Null(m_PlugIn.GetClientControl(ConnectionProtocols.VNC));
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            try
            {
                int port = ((IPEndPoint)listener.LocalEndpoint).Port;
                Tab tab = Open(Item(port, new RDPLogonProperties { SendReturn = true, WaitSecForSendReturn = 0 }));
                Assert.True(Pump(() => tab.Connected == 1));
                Assert.True(listener.Pending());
                Assert.True(tab.Client.RdpControl.IsConnected);
                Assert.Equal(640, tab.Client.DesktopWidth);

                tab.Client.Disconnect();
                Assert.True(Pump(() => tab.Disconnected == 1));
                Assert.False(tab.Client.RdpControl.IsConnected);
                Assert.Empty(m_Messages.Titles);
            }
            finally
            {
                listener.Stop();
            }
        }

        [Fact]
        public void UnreachableHost_ShowsTheReconnectButton_WhichConnectsOnceTheHostListens()
        {
            SetRetry(ConnectionSettings.RetryConnectFailedTypes.Button);
            int port = FreePort();
            Tab tab = Open(Item(port));
            Assert.True(Pump(() => tab.ReconnectButton != null));
            Assert.Equal(0, tab.Disconnected);

            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            try
            {
                tab.ReconnectButton.PerformClick();
                Assert.True(Pump(() => tab.Connected == 1));
                // Ended here, or the stopped listener's reset would be reported into the next test.
                tab.Client.Disconnect();
                Assert.True(Pump(() => tab.Disconnected == 1));
            }
            finally
            {
                listener.Stop();
            }
        }

        [Fact]
        public void UnreachableHost_RetriesAutomaticallyOnTheListedCodes_OtherwiseReportsTheDisconnect()
        {
            // 516: the connection was refused. A code that is not listed ends the session at once.
            SetRetry(ConnectionSettings.RetryConnectFailedTypes.AutomaticReconnect, "264");
            Tab refused = Open(Item(FreePort()));
            Assert.True(Pump(() => refused.Disconnected == 1));

            SetRetry(ConnectionSettings.RetryConnectFailedTypes.AutomaticReconnect, "264; 516");
            int port = FreePort();
            Tab tab = Open(Item(port));
            Thread.Sleep(300);
            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            try
            {
                Assert.True(Pump(() => tab.Connected == 1));
                Assert.Equal(0, tab.Disconnected);
                tab.Client.Disconnect();
                Assert.True(Pump(() => tab.Disconnected == 1));
            }
            finally
            {
                listener.Stop();
            }
        }

        [Fact]
        public void UnreachableHost_AsksToRetry_AndNoEndsTheSession()
        {
            SetRetry(ConnectionSettings.RetryConnectFailedTypes.ErrorMessageWithRetry);
            m_Messages.Answers.Enqueue(eTaskDialogResult.Yes);
            Tab tab = Open(Item(FreePort()));
            Assert.True(Pump(() => tab.Disconnected == 1));
            Assert.Equal(2, m_Messages.Titles.Count);
            Assert.All(m_Messages.Titles, t => Assert.Contains("516", t));
        }

        /// <summary>An object of each RDP page's type with every field the page shows changed from its default.</summary>
        static object Changed(Type type, Guid credentialsId)
        {
            if (type == typeof(RDPConnectionProperties))
                return new RDPConnectionProperties { Port = 3390, ConnectToConsole = true, ReconnectIfConnectionDroped = false, Compression = true, PluginsEnabled = true, UseMultiMonitor = true, Authentication = RDPConnectionProperties.AuthenticationLevel.RequireAuth, DisableCredSSP = true, RestrictedAdmin = true, ClientProtocolSpec = RDPConnectionProperties.ClientSpec.FullMode, LoadBalancerInfo = "lb" };
            if (type == typeof(RDPExperienceProperties))
                return new RDPExperienceProperties { ColorDepth = RDPExperienceProperties.RDPColorDepthTypes._24bit, SmartSizing = false, VisualStyles = false, BitmapCaching = false, DirectX = false, DesktopBackground = false, ShowContentsWhileDraging = true, FontSmoothing = false, DesktopComposition = false, DetectConnectionQuality = false };
            if (type == typeof(RDPLocalResourcesProperties))
                return new RDPLocalResourcesProperties { Printer = true, Serial = true, ClipBoard = false, KeyboardMode = RDPLocalResourcesProperties.RDPKeyboardMode.ApplyRemote, LocalDrives = true, DynamicLocalDrives = false, PlugAndPlayDevices = true, SmartCard = true, RemoteAudioPlayback = RDPLocalResourcesProperties.RDPRemoteAudioPlayback.PlayOnServer, RemoteAudioRecording = RDPLocalResourcesProperties.RDPRemoteAudioRecording.RecordFromThisComputer, RdpDrives = new List<RdpDrive> { new RdpDrive("/", true, 0) } };
            if (type == typeof(RDPStartProgramProperties))
                return new RDPStartProgramProperties { StartProgram = true, ExecutablePath = "notepad %Username%", StartFolder = "work" };
            if (type == typeof(RDPLogonProperties))
                return new RDPLogonProperties { SendReturn = true, WaitSecForSendReturn = 5, UseCustomKeys = true, CustomKeys = "9;65;<SHIFT>" };
            if (type == typeof(RDPGatewayProperties))
                return new RDPGatewayProperties { UsageType = RDPGatewayProperties.RDGatewayUsageTypes.UseThese, Servername = "gw", LogonType = RDGatewayLogonTypes.SmartCard, ProfileMethod = RDGatewayProfileMethodTypes.Default, BypassRDG = true, UseConnectionCredentials = true, CredentialsId = credentialsId };
            return new RDPLAPSProperties { ActivateLAPS = true, LocalAdminLAPS = "admin", UseWindowsIdentity = true };
        }

        static string Xml(object value)
        {
            return SerializerFunctions.GetXmlStringForObject(value.GetType(), value);
        }

        static IEnumerable<string> MultiEditTags(Control control)
        {
            string tag = control.Tag as string;
            IEnumerable<string> own = tag != null && tag.StartsWith("MultiEdit:") ? new[] { tag.Substring("MultiEdit:".Length) } : new string[0];
            return own.Concat(control.Controls.Cast<Control>().SelectMany(MultiEditTags));
        }

        [Fact]
        public void EveryRdpPage_EditsItsPropertiesIntoTheDataFile_AndEachMultiEditTagChangesItsField()
        {
            var credential = new BaseItem { ItemId = Guid.NewGuid(), ParentItemId = DataAccessor.GetRootItem(NodeTypeIds.FolderCredentials).ItemId, NodeTypeId = NodeTypeIds.Credential, Text = "gateway" };
            DataAccessor.BaseItemSet(credential);
            Guid connection = Guid.NewGuid();
            List<INodeRoleProperties> pages = m_PlugIn.GetPlugInNodeRoleProperties();
            Assert.Equal(7, pages.Select(p => p.RolePropertiesId).Distinct().Count());
            var written = new Dictionary<Guid, string>();
            foreach (INodeRoleProperties page in pages)
            {
                Type type = page.PropertyDataType;
                IPropertiesControl control = page.PropertyControl;
                control.Properties = Changed(type, credential.ItemId);
                written[page.RolePropertiesId] = Xml(control.Properties);
                Assert.Equal(Xml(Changed(type, credential.ItemId)), written[page.RolePropertiesId]);
                DataAccessor.PropertiesSet(new PropertiesItemData { ItemId = connection, PropertiesId = page.RolePropertiesId, XmlData = written[page.RolePropertiesId] });

                foreach (string tag in MultiEditTags((Control)control))
                {
                    var customized = (IMultiEditCustomizeProperties)Activator.CreateInstance(type);
                    customized.CustomizeWithMultiEditTags(Changed(type, credential.ItemId), new List<string> { tag });
                    Assert.True(Xml(customized) != Xml(Activator.CreateInstance(type)), type.Name + ": " + tag);
                }
            }

            Assert.True(DataAccessor.Initialize());
            foreach (INodeRoleProperties page in pages)
                Assert.Equal(written[page.RolePropertiesId], DataAccessor.PropertiesGet(connection, NodeTypeIds.Connection, page.RolePropertiesId));
        }

        [Fact]
        public void LocalResourcesDialog_OffersTheLocalDrives_AndKeepsTheChosenOnes()
        {
            List<RdpDrive> local = new RdpControl().RdpDrives;
            Assert.NotEmpty(local);
            var props = new RDPLocalResourcesProperties { LocalDrives = true, DynamicLocalDrives = false, RdpDrives = new List<RdpDrive> { new RdpDrive(local[0].Name, true, 0) } };
            using (var dialog = new LocalResourcesDialog(props, new RdpControl()))
            {
                Assert.Equal(local.Select(d => d.Name), dialog.RdpDrives.Select(d => d.Name));
                Assert.Equal(local.Select((d, i) => i == 0), dialog.RdpDrives.Select(d => d.Redirect));
                Assert.False(dialog.DynamicDrives);
                Assert.Equal(CheckState.Indeterminate, dialog.DriveMapping);
            }
        }

        string WriteRdp(string name, params string[] lines)
        {
            string file = Path.Combine(m_Dir, name);
            File.WriteAllLines(file, lines);
            return file;
        }

        T Stored<T>(Guid itemId, Guid propertiesId, PropertiesUsageTypes usage = PropertiesUsageTypes.Default)
        {
            return (T)SerializerFunctions.GetObjectFromXmlString(typeof(T), DataAccessor.PropertiesGet(itemId, NodeTypeIds.Connection, propertiesId, usage));
        }

        [Fact]
        public void ImportOnAConnectionFolder_ReadsTheRdpFileIntoANewConnectionWithItsProperties()
        {
            Guid folder = DataAccessor.GetRootItem(NodeTypeIds.FolderConnections).ItemId;
            Assert.Single(m_PlugIn.GetExtensionMenuItemsForNode(DataAccessor.BaseItemGet(folder), null, null));
            Assert.Empty(m_PlugIn.GetExtensionMenuItemsForNode(new BaseItem { NodeTypeId = NodeTypeIds.Connection }, null, null));

            var credential = new BaseItem { ItemId = Guid.NewGuid(), ParentItemId = DataAccessor.GetRootItem(NodeTypeIds.FolderCredentials).ItemId, NodeTypeId = NodeTypeIds.Credential, Text = "admin" };
            DataAccessor.BaseItemSet(credential);
            DataAccessor.PropertiesSet(new PropertiesItemData { ItemId = credential.ItemId, PropertiesId = NodeRolePropertyIds.CredentialProperties, XmlData = Xml(new CredentialsProperties { Username = "admin", Domain = "CORP" }) });

            string file = WriteRdp("server.rdp", "full address:s:rdphost:3390", "username:s:CORP\\admin", "session bpp:i:24", "disable wallpaper:i:1", "redirectclipboard:i:0",
                "drivestoredirect:s:*", "gatewayhostname:s:gw", "gatewayusagemethod:i:2", "remoteapplicationmode:i:1", "remoteapplicationprogram:s:notepad",
                "screen mode id:i:1", "desktopwidth:i:1024", "desktopheight:i:768", "madeupkey:i:5");
            using (var dialog = new ImportRdpDialog(folder))
            {
                dialog.AddFiles(new[] { file, WriteRdp("nohost.rdp", "session bpp:i:8") });
                Assert.Equal(1, dialog.Import());
                Assert.Equal("Field: 'madeupkey' not in parser list => will be ignored\r\nNo destination found", dialog.Errors);
            }

            IBaseItem item = DataAccessor.BaseItemGetChilds(folder).Single(i => i.Text == "rdphost");
            Assert.Equal(NodeTypeIds.Connection, item.NodeTypeId);
            Assert.Equal("rdphost", Stored<ConnectionProperties>(item.ItemId, NodeRolePropertyIds.ConnectionProperties).Destination);
            Assert.Equal(3390, Stored<RDPConnectionProperties>(item.ItemId, NodeRolePropertyIds.RDP_Connection).Port);
            Assert.Equal(credential.ItemId, Stored<AssignedCredentialsProperties>(item.ItemId, NodeRolePropertyIds.CredAssignment).CredentialsId);
            var experience = Stored<RDPExperienceProperties>(item.ItemId, NodeRolePropertyIds.RDP_Experience);
            Assert.Equal(RDPExperienceProperties.RDPColorDepthTypes._24bit, experience.ColorDepth);
            Assert.False(experience.DesktopBackground);
            var resources = Stored<RDPLocalResourcesProperties>(item.ItemId, NodeRolePropertyIds.RDP_Resources);
            Assert.False(resources.ClipBoard);
            Assert.True(resources.LocalDrives && resources.DynamicLocalDrives);
            var gateway = Stored<RDPGatewayProperties>(item.ItemId, NodeRolePropertyIds.RDP_Gateway);
            Assert.Equal(new object[] { "gw", RDPGatewayProperties.RDGatewayUsageTypes.UseThese, true }, new object[] { gateway.Servername, gateway.UsageType, gateway.BypassRDG });
            var program = Stored<RDPStartProgramProperties>(item.ItemId, NodeRolePropertyIds.RDP_Program);
            Assert.True(program.StartProgram);
            Assert.Equal("notepad", program.ExecutablePath);
            var display = Stored<DisplayProperties>(item.ItemId, NodeRolePropertyIds.BaseDisplay);
            Assert.Equal(new object[] { 1024, 768, ConnectionPlace.FixResolution }, new object[] { display.ResolutionX, display.ResolutionY, display.ConnectionPlace });
        }

        [Fact]
        public void ReadFile_StoresEachGroupAsItsOptionSays()
        {
            Guid folder = DataAccessor.GetRootItem(NodeTypeIds.FolderConnections).ItemId;
            string errors = null;
            var options = new ImportOptionsRdp { Connection = PropertiesUsageTypes.Personal, Experience = PropertiesUsageTypes.NotUsed };
            Assert.True(new ReadRdpFile().ReadFile(WriteRdp("a.rdp", "full address:s:personal", "server port:i:4000", "session bpp:i:8"), folder, ref errors, options));
            Assert.False(new ReadRdpFile().ReadFile(Path.Combine(m_Dir, "missing.rdp"), folder, ref errors, options));

            Guid item = DataAccessor.BaseItemGetChilds(folder).Single(i => i.Text == "personal").ItemId;
            List<IPropertiesItemData> stored = DataAccessor.PropertiesGetAll(item);
            Assert.Equal(DataAccessor.UserId, stored.Single(p => p.PropertiesId == NodeRolePropertyIds.RDP_Connection).UserId);
            Assert.Equal(Guid.Empty, stored.Single(p => p.PropertiesId == NodeRolePropertyIds.RDP_Gateway).UserId);
            Assert.DoesNotContain(stored, p => p.PropertiesId == NodeRolePropertyIds.RDP_Experience);
            Assert.Equal(4000, Stored<RDPConnectionProperties>(item, NodeRolePropertyIds.RDP_Connection, PropertiesUsageTypes.Personal).Port);
        }

        [Fact]
        public void ComponentCheck_ReportsTheRdpClientVersion()
        {
            ComponentCheckData check = m_PlugIn.ExecuteCheck().Single();
            Assert.Equal(ComponentCheckResult.OK, check.Result);
            Assert.StartsWith(RdpControl.Version.ToString(), check.Text);
        }
    }
}
