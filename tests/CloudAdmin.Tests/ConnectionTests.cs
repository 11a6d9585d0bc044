/*
 * Checks RDP connections end to end by driving the program's main window through MainFormHarness.
 * Each test builds its data in the harness's setup callback and opens a loopback TcpListener on a
 * port the system picks. A connection item points at that port, so an open tab shows up as a TCP
 * client of the listener and a closed tab as end of stream on it. A new tab is found by comparing
 * the connection manager's open documents before and after an action. Dialogs are answered by
 * handlers registered with h.Answer before the action that opens them. Tests in the same xUnit
 * collection don't run in parallel.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CloudAdminUI.Dialogs;
using CloudAdminUI.DockControls;
using CommonHelper.Helper;
using DevComponents.AdvTree;
using PlugInRDP;
using PlugInRDP.Controls;
using PlugInRDP.DataObjects;
using PlugInRDP.Dialogs;
using Xunit;
using MenuItem = DevComponents.DotNetBar.BaseItem;

namespace CloudAdmin.Tests
{
    /// <summary>
    /// Connections from the running main window: RDP items open in tabs whose client, the RDP
    /// client stand-in, connects by TCP to a listener on 127.0.0.1; their property pages, the import of
    /// .rdp files, quick connect, screenshots and videos of a tab.
    /// </summary>
    [Collection("DataAccessor")]
    public class ConnectionTests
    {
        /// <summary>The RDP pages and the display page of a connection.</summary>
        static readonly Guid[] RdpPages = { NodeRolePropertyIds.RDP_Connection, NodeRolePropertyIds.BaseDisplay, NodeRolePropertyIds.RDP_Experience, NodeRolePropertyIds.RDP_Resources,
            NodeRolePropertyIds.RDP_Program, RdpPlugIn.NodeRolePropertyId_RDP_SendKeys, NodeRolePropertyIds.RDP_Gateway, RdpPlugIn.NodeRolePropertyId_RDP_LAPS };

        /// <summary>An RDP connection to 127.0.0.1 on the port in the Connections folder.</summary>
        static Guid AddRdp(string name, int port)
        {
            // The item goes under the root item of the connections folder type. Destination and
            // protocol are stored in the general connection properties and the port in the RDP
            // connection page, so a usable item needs both sets.
            Guid id = SyncTestEnvironment.AddItem(name, DataAccessor.GetRootItem(NodeTypeIds.FolderConnections).ItemId, NodeTypeIds.Connection);
            SyncTestEnvironment.SetProperties(id, NodeRolePropertyIds.ConnectionProperties, new ConnectionProperties { Destination = "127.0.0.1", Protocol = ConnectionProtocols.RDP });
            SyncTestEnvironment.SetProperties(id, NodeRolePropertyIds.RDP_Connection, new RDPConnectionProperties { Port = port });
            return id;
        }

        static int Port(TcpListener listener)
        {
            // A listener started on port 0 is given a free port by the system, and LocalEndpoint
            // reports that port once Start has run.
            return ((IPEndPoint)listener.LocalEndpoint).Port;
        }

        /// <summary>Runs the action and returns the one tab it opened.</summary>
        static ConnectionControl NewTab(MainFormHarness h, Action action)
        {
            // The open documents are taken before the action, so Except leaves only the tabs it
            // added. Single then throws if the action added none or more than one.
            var before = ConnectionManagerAccessor.ConnectionManager.ConnectionDocuments;
            h.Run(action);
            return (ConnectionControl)ConnectionManagerAccessor.ConnectionManager.ConnectionDocuments.Except(before).Single();
        }

        /// <summary>A double click on the item in the navigation tree.</summary>
        static ConnectionControl Open(MainFormHarness h, Guid itemId)
        {
            return NewTab(h, () =>
            {
                // The node is selected first, as a user's first click would do.
                // Control.OnDoubleClick is protected, so it is called by reflection to raise the
                // tree's DoubleClick event without mouse input.
                h.Form.NavigationTree.SelectedNode = ProgramUi.Find(h.Form.NavigationTree.Nodes, itemId);
                typeof(Control).GetMethod("OnDoubleClick", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(h.Form.NavigationTree, new object[] { EventArgs.Empty });
            });
        }

        static RdpClientControl Client(ConnectionControl tab)
        {
            // The cast throws InvalidCastException if the tab's client is not an RDP client
            // control.
            return (RdpClientControl)tab.ClientControl;
        }

        static string[] GoToEntries(MainFormHarness h)
        {
            // Returns the texts of the Go To toolbar button's entries. The first test expects one
            // entry per open tab, named after its item.
            return h.Run(() => ProgramUi.Field<MenuItem>(h.Form, "buttonItemToolbarGotoConnection").SubItems.Cast<MenuItem>().Select(cp => cp.Text).ToArray());
        }

        [Fact]
        public void DoubleClickOpensAConnectedRdpTab_ClosingTheTabDisconnects_GoToListsTheOpenTabs()
        {
            // Port 0 lets the system choose a free port, which AddRdp stores in the item.
            TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            try
            {
                Guid srv1 = Guid.Empty;
                // The setup callback records the new item's id in srv1. The lambdas below capture
                // srv1 and use it only after the harness is built.
                using (MainFormHarness h = new MainFormHarness(() => srv1 = AddRdp("srv1", Port(listener))))
                {
                    // True when the item's tree node shows the Connected image in either the 16 or
                    // the 24 pixel size.
                    Func<bool> connectedMark = () => new[] { ImagesAccessor.GetImage16(ImageIds.Connection_Connected), ImagesAccessor.GetImage24(ImageIds.Connection_Connected) }
                        .Contains(ProgramUi.Find(h.Form.NavigationTree.Nodes, srv1).Image);
                    ConnectionControl tab = Open(h, srv1);
                    // Both the client's own state and the tree icon must show the connection.
                    Assert.True(h.WaitUntil(() => Client(tab).RdpControl.IsConnected && connectedMark()));
                    Assert.True(h.Run(() => tab.Visible && tab.DockControl.DockSituation == TD.SandDock.DockSituation.Document));
                    Assert.Equal(new[] { "srv1" }, GoToEntries(h));

                    // The client connected before this accept; the system queues completed
                    // connections on a started listener until they are accepted.
                    using (TcpClient server = listener.AcceptTcpClient())
                    {
                        h.Run(() => tab.DockControl.Close());
                        // With a 5000 ms receive timeout, Read throws an IOException rather than
                        // blocking for good if the client never disconnects.
                        server.ReceiveTimeout = 5000;
                        // Read returns 0 once the peer has closed the connection in order, so
                        // closing the dock window must end the client's TCP connection.
                        Assert.Equal(0, server.GetStream().Read(new byte[1], 0, 1));
                    }
                    // After the close the tab must be gone from the open documents, the Go To list
                    // must be empty and the tree must no longer show the Connected image.
                    Assert.DoesNotContain(tab, ConnectionManagerAccessor.ConnectionManager.ConnectionDocuments);
                    Assert.Empty(GoToEntries(h));
                    Assert.False(h.Run(connectedMark));
                }
            }
            finally
            {
                listener.Stop();
            }
        }

        [Fact]
        public void AnUnreachableHostShowsTheDisconnectMessage_TheReconnectButtonConnectsOnceTheHostListens()
        {
            // A free port is taken from a listener that is stopped at once. Nothing listens on it
            // while the tab first connects, so that connect fails.
            TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = Port(probe);
            probe.Stop();
            Guid srv1 = Guid.Empty;
            using (MainFormHarness h = new MainFormHarness(() =>
            {
                srv1 = AddRdp("srv1", port);
                // the settings' choice for a failed connect: a reconnect button in the tab
                ConfigDataAccessor.ConnectionSettings = new ConnectionSettings { RetryConnectFails = ConnectionSettings.RetryConnectFailedTypes.Button };
            }))
            {
                ConnectionControl tab = Open(h, srv1);
                Button reconnect = null;
                // Controls.Find with searchAllChildren true also searches nested controls. The
                // lambda stores the button in reconnect for the click below.
                Assert.True(h.WaitUntil(() => (reconnect = (Button)tab.Controls.Find("buttonReconnect", true).FirstOrDefault()) != null));
                Assert.Contains("516", h.Run(() => tab.Controls.Find("labelMsg1", true).Single().Text));
                // While the failure message is shown, the RDP control itself is hidden.
                Assert.False(h.Run(() => Client(tab).RdpControl.Visible));

                // A listener now opens on the same port, so the reconnect click has something to
                // reach.
                TcpListener listener = new TcpListener(IPAddress.Loopback, port);
                listener.Start();
                try
                {
                    h.Run(() => reconnect.PerformClick());
                    Assert.True(h.WaitUntil(() => Client(tab).RdpControl.IsConnected));
                    h.Run(() => tab.CloseDocument());
                }
                finally
                {
                    listener.Stop();
                }
            }
        }

        /// <summary>What the page's fields show.</summary>
        static List<string> Shown(Control page)
        {
            // Maps each visible field to a string, in the order MainFormHarness.Controls yields
            // them. A radio button gives Checked and a check box its CheckState, which keeps the
            // Indeterminate state apart. A combo box gives its SelectedIndex and a text box its
            // text; other controls are dropped. A page with a ticked box, the third list entry and
            // port 3389 gives Checked, 2, 3389.
            return MainFormHarness.Controls(page).Where(cp => cp.Visible).Select(cp => cp is RadioButton ? ((RadioButton)cp).Checked.ToString()
                : cp is CheckBox ? ((CheckBox)cp).CheckState.ToString() : cp is ComboBox ? ((ComboBox)cp).SelectedIndex.ToString() : cp is TextBoxBase ? cp.Text : null)
                .Where(cp => cp != null).ToList();
        }

        /// <summary>Changes every field of the page as the user does (in a multi-edit this also ticks the fields'
        /// multi-edit boxes): flips the boxes, picks another option and the next list entry, types into the texts.</summary>
        static void Edit(Control page, params string[] skip)
        {
            // Set once the first unticked radio button is ticked, so at most one option changes
            // per page.
            bool option = false;
            // ToList fixes the field list before the first change, so fields that an edit shows or
            // hides don't alter the walk. Fields named in skip stay untouched.
            foreach (Control field in MainFormHarness.Controls(page).Where(cp => cp.Visible && !skip.Contains(cp.Name)).ToList())
            {
                int number;
                // Check boxes flip. A combo box with at least two entries moves to the next one
                // and wraps: index 2 of 3 becomes 0, and -1 becomes 0. A text box holding a number
                // counts up, 3389 becoming 3390; any other text gets an x appended, so an empty
                // one becomes x.
                if (field is RadioButton && !option && !((RadioButton)field).Checked)
                    option = ((RadioButton)field).Checked = true;
                else if (field is CheckBox && !(field is RadioButton))
                    ((CheckBox)field).Checked = !((CheckBox)field).Checked;
                else if (field is ComboBox && ((ComboBox)field).Items.Count > 1)
                    ((ComboBox)field).SelectedIndex = (((ComboBox)field).SelectedIndex + 1) % ((ComboBox)field).Items.Count;
                else if (field is TextBoxBase)
                    field.Text = int.TryParse(field.Text, out number) ? (number + 1).ToString() : field.Text + "x";
            }
        }

        /// <summary>Selects the items in the navigation tree and chooses Properties in its context menu.</summary>
        static CustomPropertiesDialog OpenProperties(MainFormHarness h, params Guid[] items)
        {
            // The first item becomes the selected node and the rest are added to SelectedNodes, so
            // several items give a multi-selection.
            h.Run(() =>
            {
                h.Form.NavigationTree.SelectedNode = ProgramUi.Find(h.Form.NavigationTree.Nodes, items[0]);
                foreach (Guid item in items.Skip(1))
                    h.Form.NavigationTree.SelectedNodes.Add(ProgramUi.Find(h.Form.NavigationTree.Nodes, item));
                // The menu click is posted with BeginInvoke, so h.Run returns before it runs. If
                // the click showed the dialog modally inside h.Run, that call would not return
                // until the dialog closed.
                h.Form.BeginInvoke((Action)(() => ProgramUi.Click(ProgramUi.Field<MenuItem>(h.Form, "buttonItemContextProperties"))));
            });
            CustomPropertiesDialog dialog = null;
            // Takes the first visible properties dialog among the application's open forms.
            Assert.True(h.WaitUntil(() => (dialog = Application.OpenForms.OfType<CustomPropertiesDialog>().FirstOrDefault(cp => cp.Visible)) != null), "no properties dialog");
            return dialog;
        }

        static string Xml(object value)
        {
            // Serializes the object to XML, so property sets can be compared by value as strings.
            return SerializerFunctions.GetXmlStringForObject(value.GetType(), value);
        }

        [Fact]
        public void EveryRdpPageEditedInThePropertiesDialogIsReadBackFromTheDataFile_AMultiEditAppliesTheTickedFields()
        {
            Guid srv1 = Guid.Empty, srv2 = Guid.Empty, srv3 = Guid.Empty;
            // items with the RDP role and a value stored for each page (as the dialog or the import leave them)
            Func<string, Guid> add = name =>
            {
                Guid id = AddRdp(name, 3389);
                // Besides the properties AddRdp stored, the item gets the RDP role.
                DataAccessor.BaseItemRolesAdd(id, RdpPlugIn.NodeRoleId_RemoteAccessRDP);
                foreach (INodeRoleProperties page in new RdpPlugIn().GetPlugInNodeRoleProperties())
                    SyncTestEnvironment.SetProperties(id, page.RolePropertiesId, Activator.CreateInstance(page.PropertyDataType));
                SyncTestEnvironment.SetProperties(id, NodeRolePropertyIds.BaseDisplay, new DisplayProperties());
                return id;
            };
            // Maps a page id to the field values shown after editing srv1; the reopened dialog
            // must show the same.
            var shown = new Dictionary<Guid, List<string>>();
            // Maps a page id to the XML of that page's properties after the multi-edit; srv2 and
            // srv3 must both store exactly this.
            var edited = new Dictionary<Guid, string>();
            // Text of the drive unticked in the resources dialog, looked up again in the stored
            // drive list.
            string drive = null;
            using (MainFormHarness h = new MainFormHarness(() => { srv1 = add("srv1"); srv2 = add("srv2"); srv3 = add("srv3"); }))
            {
                CustomPropertiesDialog dialog = OpenProperties(h, srv1);
                foreach (Guid id in RdpPages)
                {
                    Control page = ProgramUi.ShowPage<Control>(h, dialog, id);
                    h.Run(() => Edit(page));
                    if (id == NodeRolePropertyIds.RDP_Resources)
                    {
                        // all drives are redirected now: the first one is left out
                        h.Answer<LocalResourcesDialog>(d =>
                        {
                            // This handler is registered before the button click below opens the
                            // dialog. It takes the first child of the first tree node, keeps its
                            // text, unticks it and accepts the dialog.
                            Node first = MainFormHarness.Controls(d).OfType<AdvTree>().Single().Nodes[0].Nodes[0];
                            drive = first.Text;
                            first.Checked = false;
                            d.AcceptButton.PerformClick();
                        });
                        h.Run(() => ((Button)page.Controls.Find("buttonCustomizeLocalResources", true).Single()).PerformClick());
                    }
                    // Read after the resources dialog has closed, so the list includes what that
                    // dialog changed on the page.
                    shown[id] = h.Run(() => Shown(page));
                }
                ProgramUi.Close(h, dialog, true);

                // both items get the fields whose multi-edit box is ticked
                dialog = OpenProperties(h, srv2, srv3);
                foreach (Guid id in RdpPages)
                {
                    Control page = ProgramUi.ShowPage<Control>(h, dialog, id);
                    h.Run(() => Edit(page));
                    // The page's properties are read right after the edit, before the dialog
                    // closes, as the value expected in both items.
                    edited[id] = h.Run(() => Xml(((IPropertiesControl)page).Properties));
                }
                ProgramUi.Close(h, dialog, true);
                // The first window closes, then a new harness opens the same data file with no
                // setup callback, so everything read back comes from what was stored.
                h.Close();

                using (MainFormHarness again = new MainFormHarness(h.DataFile, null, h))
                {
                    dialog = OpenProperties(again, srv1);
                    foreach (Guid id in RdpPages)
                    {
                        Control page = ProgramUi.ShowPage<Control>(again, dialog, id);
                        // The reopened page must show each field as it was left after editing.
                        Assert.Equal(shown[id], again.Run(() => Shown(page)));
                    }
                    ProgramUi.Close(again, dialog, false);
                    // The unticked drive must be stored with Redirect false among the drives of
                    // srv1's resources page.
                    Assert.False(SyncTestEnvironment.GetProperties<RDPLocalResourcesProperties>(srv1, NodeRolePropertyIds.RDP_Resources).RdpDrives.Single(cp => cp.Name == drive).Redirect);
                    // Each page of srv2 and srv3 must hold the same serialized properties that the
                    // multi-edit page held.
                    foreach (Guid id in RdpPages)
                        Assert.All(new[] { srv2, srv3 }, item => Assert.Equal(edited[id], DataAccessor.PropertiesGet(item, NodeTypeIds.Connection, id)));
                }
            }
        }

        static T Stored<T>(Guid itemId, Guid propertiesId)
        {
            return SyncTestEnvironment.GetProperties<T>(itemId, propertiesId);
        }

        [Fact]
        public void ImportOnAConnectionFolderReadsAnRdpFileIntoANewConnectionWithItsProperties()
        {
            Guid folder = Guid.Empty, credential = Guid.Empty;
            using (MainFormHarness h = new MainFormHarness(() =>
            {
                folder = SyncTestEnvironment.AddItem("Imported", DataAccessor.GetRootItem(NodeTypeIds.FolderConnections).ItemId, NodeTypeIds.FolderConnections);
                // The credential's user admin in domain CORP is what the file's username
                // CORP\admin must be matched to.
                credential = SyncTestEnvironment.AddItem("admin", DataAccessor.GetRootItem(NodeTypeIds.FolderCredentials).ItemId, NodeTypeIds.Credential);
                SyncTestEnvironment.SetProperties(credential, NodeRolePropertyIds.CredentialProperties, new CredentialsProperties { Username = "admin", Domain = "CORP" });
            }))
            {
                string file = Path.Combine(h.Dir, "server.rdp");
                // Each line is name:type:value, with s for a string and i for a number; full
                // address:s:rdphost:3390 yields destination rdphost and port 3390. The key
                // madeupkey is unknown to the import and must be reported.
                File.WriteAllLines(file, new[] { "full address:s:rdphost:3390", "username:s:CORP\\admin", "session bpp:i:24", "disable wallpaper:i:1", "redirectclipboard:i:0",
                    "drivestoredirect:s:*", "gatewayhostname:s:gw", "gatewayusagemethod:i:2", "remoteapplicationmode:i:1", "remoteapplicationprogram:s:notepad",
                    "screen mode id:i:1", "desktopwidth:i:1024", "desktopheight:i:768", "madeupkey:i:5" });
                h.Answer<ImportRdpDialog>(d =>
                {
                    d.AddFiles(new[] { file });
                    // posted, so that the warning it shows is answered
                    d.BeginInvoke((Action)d.AcceptButton.PerformClick);
                });
                // The box captioned with the program's full name, the warning the import shows, is
                // answered with OK.
                h.Answer(ProgramName.Fullname, "OK");
                h.Run(() =>
                {
                    h.Form.NavigationTree.SelectedNode = ProgramUi.Find(h.Form.NavigationTree.Nodes, folder);
                    ContextMenuStrip menu = h.Form.NavigationTree.ContextMenuStrip;
                    // The context menu is shown at a point inside the tree so its item texts can
                    // be checked. The ampersands that mark mnemonics are removed before comparing.
                    menu.Show(h.Form.NavigationTree, new System.Drawing.Point(5, 5));
                    // it names the commands as the Edit menu does
                    Assert.Subset(new HashSet<string>(menu.Items.Cast<ToolStripItem>().Select(cp => cp.Text.Replace("&", ""))), new HashSet<string> { "New", "Rename", "Delete", "Cut", "Copy", "Paste", "Properties..." });
                    // The import command is taken from the Edit menu by name and clicked once the
                    // context menu is closed.
                    MenuItem import = ProgramUi.Field<MenuItem>(h.Form, "buttonItemStandardEdit").SubItems.Cast<MenuItem>().Single(cp => cp.Name == "buttonItemImportRdpFiles");
                    menu.Close();
                    ProgramUi.Click(import);
                });
                Assert.True(h.Answered);
                // The unknown key must be reported among the harness's messages.
                Assert.Contains(h.Messages, cp => cp.ToString().Contains("'madeupkey' not in parser list"));

                // The folder must now hold one node, named after the host in full address.
                Assert.Equal(new[] { "rdphost" }, h.Run(() => ProgramUi.Find(h.Form.NavigationTree.Nodes, folder).Nodes.Cast<Node>().Select(cp => cp.Text).ToArray()));
                Guid item = DataAccessor.BaseItemGetChilds(folder).Single().ItemId;
                Assert.Equal("rdphost", Stored<ConnectionProperties>(item, NodeRolePropertyIds.ConnectionProperties).Destination);
                Assert.Equal(3390, Stored<RDPConnectionProperties>(item, NodeRolePropertyIds.RDP_Connection).Port);
                // The username CORP\admin must be matched to the credential with user admin and
                // domain CORP.
                Assert.Equal(credential, Stored<AssignedCredentialsProperties>(item, NodeRolePropertyIds.CredAssignment).CredentialsId);
                RDPExperienceProperties experience = Stored<RDPExperienceProperties>(item, NodeRolePropertyIds.RDP_Experience);
                // session bpp 24 gives the 24-bit colour depth, and disable wallpaper 1 turns the
                // desktop background off.
                Assert.Equal(new object[] { RDPExperienceProperties.RDPColorDepthTypes._24bit, false }, new object[] { experience.ColorDepth, experience.DesktopBackground });
                RDPLocalResourcesProperties resources = Stored<RDPLocalResourcesProperties>(item, NodeRolePropertyIds.RDP_Resources);
                // redirectclipboard 0 turns the clipboard off, and drivestoredirect * sets both
                // LocalDrives and DynamicLocalDrives.
                Assert.Equal(new[] { false, true, true }, new[] { resources.ClipBoard, resources.LocalDrives, resources.DynamicLocalDrives });
                RDPGatewayProperties gateway = Stored<RDPGatewayProperties>(item, NodeRolePropertyIds.RDP_Gateway);
                // gatewayhostname gives the server name, and gatewayusagemethod 2 maps to UseThese
                // with BypassRDG set.
                Assert.Equal(new object[] { "gw", RDPGatewayProperties.RDGatewayUsageTypes.UseThese, true }, new object[] { gateway.Servername, gateway.UsageType, gateway.BypassRDG });
                RDPStartProgramProperties program = Stored<RDPStartProgramProperties>(item, NodeRolePropertyIds.RDP_Program);
                // remoteapplicationmode 1 with remoteapplicationprogram notepad turns on starting
                // that program.
                Assert.Equal(new object[] { true, "notepad" }, new object[] { program.StartProgram, program.ExecutablePath });
                DisplayProperties display = Stored<DisplayProperties>(item, NodeRolePropertyIds.BaseDisplay);
                // screen mode id 1, together with desktopwidth and desktopheight, gives a fixed
                // 1024 by 768 resolution.
                Assert.Equal(new object[] { 1024, 768, ConnectionPlace.FixResolution }, new object[] { display.ResolutionX, display.ResolutionY, display.ConnectionPlace });
            }
        }

        /// <summary>The X server's map state of the window (xwininfo).</summary>
        static string MapState(IntPtr window)
        {
            // The handle's decimal text is passed to xwininfo -id. Standard output is read to the
            // end before WaitForExit, so the child can't block on a full pipe.
            using (Process xwininfo = Process.Start(new ProcessStartInfo("xwininfo", "-id " + window) { UseShellExecute = false, RedirectStandardOutput = true }))
            {
                string info = xwininfo.StandardOutput.ReadToEnd();
                xwininfo.WaitForExit();
                // Captures the word after Map State: in the output.
                return System.Text.RegularExpressions.Regex.Match(info, "Map State: (\\w+)").Groups[1].Value;
            }
        }

        [Fact]
        public void QuickConnectToATypedHostWithRdpOpensATab_TheHistoryKeepsTheHost_TheFullDialogGetsTheHost()
        {
            TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            try
            {
                using (MainFormHarness h = new MainFormHarness())
                {
                    // Ctrl+Q opens the quick connect window.
                    h.Press(Keys.Control | Keys.Q);
                    QuickConnectControl quick = ProgramUi.Field<QuickConnectControl>(h.Form, "m_QuickConnectControl");
                    // the floating window is on the screen: X maps it
                    IntPtr window = h.Run(() => quick.FindForm().Handle);
                    // SpinUntil polls for up to 5000 ms until X reports the window as viewable; on
                    // failure the message carries a fresh reading of the state.
                    Assert.True(SpinWait.SpinUntil(() => MapState(window) == "IsViewable", 5000), "map state " + MapState(window));
                    string host = "127.0.0.1:" + Port(listener);
                    h.Run(() =>
                    {
                        ProgramUi.Field<ComboBox>(quick, "comboBoxServerName").Text = host;
                        // SelectedIndex is set from the enum value, so the protocol list must
                        // follow the order of ConnectionProtocols.
                        ProgramUi.Field<ComboBox>(quick, "comboBoxProtocol").SelectedIndex = (int)ConnectionProtocols.RDP;
                    });
                    // the connection dialog opens on the host and protocol
                    ConnectionProperties shown = null;
                    // Registered before the button click below. Among the second-level page nodes,
                    // the handler picks the one whose tag holds the connection properties id,
                    // reads the properties its control shows and cancels.
                    h.Answer<CustomPropertiesDialog>(d =>
                    {
                        AdvTree pages = ProgramUi.Field<AdvTree>(d, "advTree1");
                        pages.SelectedNode = pages.Nodes.Cast<Node>().SelectMany(cp => cp.Nodes.Cast<Node>()).Single(cp => ((INodeRoleProperties)cp.Tag).RolePropertiesId == NodeRolePropertyIds.ConnectionProperties);
                        shown = (ConnectionProperties)ProgramUi.Field<Control>(d, "panelDetailControl").Controls.OfType<IPropertiesControl>().Single().Properties;
                        ((Button)d.Controls.Find("buttonXCancel", true).Single()).PerformClick();
                    });
                    h.Run(() => ProgramUi.Field<Button>(quick, "buttonUseConnectionDialog").PerformClick());
                    Assert.Equal(new object[] { "127.0.0.1", ConnectionProtocols.RDP }, new object[] { shown.Destination, shown.Protocol });

                    ConnectionControl tab = NewTab(h, () => ProgramUi.Field<Button>(quick, "buttonXConnect").PerformClick());
                    Assert.True(h.WaitUntil(() => Client(tab).RdpControl.IsConnected));
                    // Both the quick connect history in the settings and the host combo box must
                    // list the typed host, port included, first.
                    Assert.Equal(host, ConfigDataAccessor.InternalSettings.QuickConnectItems.First().DisplayText);
                    Assert.Equal(host, h.Run(() => ProgramUi.Field<ComboBox>(quick, "comboBoxServerName").Items[0].ToString()));
                    h.Run(() => tab.CloseDocument());
                }
            }
            finally
            {
                listener.Stop();
            }
        }

        [Fact]
        public void ScreenshotAndVideoOfATabWriteAPngAndAnAviFile()
        {
            TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            try
            {
                Guid srv1 = Guid.Empty;
                using (MainFormHarness h = new MainFormHarness(() => srv1 = AddRdp("srv1", Port(listener))))
                {
                    ConnectionControl tab = Open(h, srv1);
                    Assert.True(h.WaitUntil(() => Client(tab).RdpControl.IsConnected));
                    string png = null;
                    // Registered before the click: the handler keeps the path the save dialog
                    // shows for the screenshot, then closes the dialog.
                    h.Answer<ScreenshotVideoSaveDialog>(d => { png = d.ScreenshotVideoPath; d.Close(); });
                    h.Run(() => ProgramUi.Field<ToolStripButton>(tab, "btnScreenshot").PerformClick());
                    // A PNG file starts with byte 0x89 followed by P, N and G.
                    Assert.Equal(new byte[] { 0x89, (byte)'P', (byte)'N', (byte)'G' }, File.ReadAllBytes(png).Take(4));

                    ToolStripButton record = ProgramUi.Field<ToolStripButton>(tab, "btnRecord");
                    h.Run(() => record.PerformClick());
                    // Recording runs for 300 ms between the two clicks, so there is time for
                    // frames to be written.
                    System.Threading.Thread.Sleep(300);
                    h.Run(() => record.PerformClick());
                    // After the second click exactly one save dialog must be open; its path names
                    // the video file.
                    ScreenshotVideoSaveDialog saved = h.Run(() => Application.OpenForms.OfType<ScreenshotVideoSaveDialog>().Single());
                    h.Run(() => saved.Close());
                    byte[] avi = File.ReadAllBytes(saved.ScreenshotVideoPath);
                    // Bytes 0 to 3 must read RIFF and bytes 8 to 11 must read AVI followed by a
                    // space. Bytes 4 to 7 hold the RIFF size and are skipped.
                    Assert.Equal("RIFF AVI ", System.Text.Encoding.ASCII.GetString(avi, 0, 4) + " " + System.Text.Encoding.ASCII.GetString(avi, 8, 4));
                    // 00dc is the chunk id the AVI writer gives a frame of stream 0 whose codec is
                    // not uncompressed: the stream index as two digits, then dc.
                    Assert.Contains("00dc", System.Text.Encoding.ASCII.GetString(avi));
                    h.Run(() => tab.CloseDocument());
                }
            }
            finally
            {
                listener.Stop();
            }
        }
    }
}
