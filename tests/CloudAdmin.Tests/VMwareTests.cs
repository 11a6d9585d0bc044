/*
 * These tests drive the plug-in's folder sync, its consoles, its power actions and its settings
 * pages. The ESX side runs against a VSphereStandIn.VSphereServer, which is given the JSON
 * inventory that the constructor writes to a temporary file. The Hyper-V side reads an XML
 * inventory whose path is set in the SCVMM_INVENTORY environment variable. Window tests build
 * their data in the MainFormHarness setup delegate, open dialogs and pages through ProgramUi, and
 * reach every control through h.Run; tests with no main window first touch m_Env. Dispose resets
 * the static connection manager, stops the server and deletes the inventory file.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Helper;
using CloudAdminCommon.Interfaces;
using CommonHelper.License;
using PlugInVMware;
using PlugInVMware.Controls;
using PlugInVMware.DataObjects;
using PlugInVMware.Helper;
using CloudAdminAPI.Access;
using CloudAdminUI.Dialogs;
using Xunit;

namespace CloudAdmin.Tests
{
    /// <summary>
    /// Folders synced from an ESX/vCenter server (the vSphere stand-in) and from SCVMM
    /// (the PowerShell stand-in), the ESX console and power actions, the settings pages, in the running
    /// program. A page's sync button stops at the licence check that no licence passes here; the test
    /// then runs the step behind it, SyncHelper.SyncVMFolder, with the page's values.
    /// </summary>
    [Collection("DataAccessor")]
    public class VMwareTests : IDisposable
    {
        const string EsxInventory = @"{ 'user': 'administrator@vsphere.local', 'password': 'secret', 'datacenters': [ {
            'name': 'DC1', 'folders': [ { 'name': 'Web' } ], 'hosts': [ { 'name': 'esx01.lab.local', 'vms': [
              { 'name': 'web01', 'folder': 'Web', 'guest_OS': 'WINDOWS_9_SERVER_64', 'guest_full_name': 'Microsoft Windows Server 2019 (64-bit)', 'host_name': 'web01.lab.local',
                'power_state': 'POWERED_ON', 'tools_status': 'CURRENT', 'tools_version': '12352', 'nics': [ { 'mac_address': '00:50:56:01:02:03', 'ip_addresses': [ '10.1.0.11' ] } ] },
              { 'name': 'db01', 'guest_OS': 'RHEL_8_64', 'power_state': 'POWERED_OFF', 'nics': [ { 'mac_address': '00:50:56:01:02:04', 'ip_addresses': [ '10.1.0.12' ] } ] } ] } ] } ] }";

        /// <summary>
        /// XML allows single-quoted attributes, so this text is written as it stands with no quote
        /// replacement. The Hyper-V test expects the console identifier to equal the VM's VMId
        /// attribute, not its ID, and the host to equal HostName. The VM's host is hv01.lab.local,
        /// and the sync places the VM under a host item of that name.
        /// </summary>
        const string ScvmmInventory =
            "<SCVMM ComputerName='scvmm01' UserName='LAB\\admin' Password='secret'>" +
            "  <VMHost ID='6a1d7e3c-0000-4000-8000-000000000001' Name='hv01.lab.local' />" +
            "  <VM ID='0b8f4c2e-0000-4000-8000-000000000011' VMId='9c3e5a7b-0000-4000-8000-000000000021' Name='app01' HostName='hv01.lab.local'" +
            "      HostId='6a1d7e3c-0000-4000-8000-000000000001' HostType='VMHost' Status='Running' Generation='2' OperatingSystem='Windows Server 2019 Datacenter'>" +
            "    <VirtualNetworkAdapters><Adapter MACAddress='00:15:5D:00:01:02' VirtualNetworkAdapterType='Synthetic'><IPv4Addresses><Item>10.0.0.5</Item></IPv4Addresses></Adapter></VirtualNetworkAdapters>" +
            "  </VM>" +
            "</SCVMM>";

        /// <summary>
        /// GetTempFileName creates an empty file and returns its name. xUnit builds a new class
        /// instance for each test, so each test gets its own file, and Dispose deletes it.
        /// </summary>
        readonly string m_Inventory = Path.GetTempFileName();
        /// <summary>
        /// This server serves the inventory above for the whole test. Its Address is the host that
        /// EsxFolder stores and the host that the ESXEnvironment client in the console test
        /// connects to.
        /// </summary>
        readonly VSphereStandIn.VSphereServer m_Esx;
        /// <summary>
        /// This field stays null until m_Env is first read, so window tests never create a second
        /// environment and Dispose skips it through the null-conditional call.
        /// </summary>
        SyncTestEnvironment m_SilentEnv;

        /// <summary>The command line's environment, for the tests without the main window.</summary>
        SyncTestEnvironment m_Env => m_SilentEnv ?? (m_SilentEnv = new SyncTestEnvironment());

        /// <summary>
        /// The file is filled before the server is constructed with its path, so the server is
        /// given a complete inventory.
        /// </summary>
        public VMwareTests()
        {
            // No value in the inventory contains an apostrophe, so replacing every single quote
            // changes only the JSON delimiters.
            File.WriteAllText(m_Inventory, EsxInventory.Replace('\'', '"'));
            m_Esx = new VSphereStandIn.VSphereServer(m_Inventory);
        }

        /// <summary>
        /// Teardown runs in reverse order of the resources' use. The connection manager is reset
        /// first, then the server stops, then its file is removed, and finally the optional
        /// environment is disposed.
        /// </summary>
        public void Dispose()
        {
            // The connection manager is reached through a static accessor, so the RecordingPanel
            // set by the Hyper-V test would otherwise outlive that test. The DataAccessor
            // collection keeps these tests from running in parallel.
            ConnectionManagerAccessor.ConnectionManager.Initialize(null);
            m_Esx.Dispose();
            File.Delete(m_Inventory);
            m_SilentEnv?.Dispose();
        }

        /// <summary>
        /// This helper needs an open data store, so callers run it inside a harness setup delegate
        /// or after touching m_Env. It stores a credential, a folder with the VMware role, and that
        /// folder's ESX sync properties pointing at m_Esx. It returns the folder's id for the tests
        /// to sync and inspect.
        /// </summary>
        Guid EsxFolder(SyncType type, ProtocolMapping protocol)
        {
            EsxSyncProperties props = new EsxSyncProperties { EsxHost = m_Esx.Address, CredId = SyncTestEnvironment.AddCredential("administrator@vsphere.local", "secret"), SyncType = type, ProtocolMapping = protocol };
            Guid folder = ProgramUi.AddFolder(NodeTypeIds.FolderConnections, "ESX", VMwarePlugIn.NodeRoleId_VMware);
            SyncTestEnvironment.SetProperties(folder, NodeRolePropertyIds.VMware_Folder_Sync, props);
            return folder;
        }

        /// <summary>
        /// This runs the sync with no page as its owner control. Any props that are not
        /// EsxSyncProperties are cast to HyperVSyncProperties, so any other type fails here with an
        /// InvalidCastException.
        /// </summary>
        static bool Sync(Guid folder, object props)
        {
            Guid credId = props is EsxSyncProperties ? ((EsxSyncProperties)props).CredId : ((HyperVSyncProperties)props).CredId;
            // The credential id is resolved to a credential object before the call. The bool
            // returned by SyncVMFolder is what the tests assert to be true.
            return SyncHelper.SyncVMFolder(null, DataAccessor.BaseItemGet(folder), StandardItemHelper.GetCredentials(credId), props, null);
        }

        /// <summary>The page's sync button answered Yes: refused at the licence check (StartSyncVMware /
        /// StartSyncHyperV); the step behind it, SyncVMFolder with the page's values, follows.</summary>
        static void PressSync(MainFormHarness h, Control page, string confirmTitle)
        {
            // The answer is registered before the press so that the confirmation box is answered
            // when it shows. h.Answered then proves that the box was really shown.
            h.Answer(confirmTitle, "Yes");
            ProgramUi.PressSync(h, page);
            Assert.True(h.Answered);
        }

        /// <summary>
        /// page.Properties reflects the controls' current, unsaved values. This is why the first
        /// test can change the protocol combo box and sync again without closing the dialog. The
        /// call must run on the UI thread through h.Run.
        /// </summary>
        static bool SyncFromPage(IPropertiesControl page)
        {
            object props = page.Properties;
            Guid credId = props is EsxSyncProperties ? ((EsxSyncProperties)props).CredId : ((HyperVSyncProperties)props).CredId;
            return SyncHelper.SyncVMFolder((Control)page, ((INodeRolePropertiesBaseItemAccess)page).BaseItem, StandardItemHelper.GetCredentials(credId), props, null);
        }

        /// <summary>
        /// This reads the ConnectionProperties that the sync stored under the item's id.
        /// </summary>
        static ConnectionProperties Connection(IBaseItem item)
        {
            return SyncTestEnvironment.GetProperties<ConnectionProperties>(item.ItemId, NodeRolePropertyIds.ConnectionProperties);
        }

        /// <summary>
        /// Find searches the whole subtree, and Single throws if no control, or more than one
        /// control, carries the name. A renamed or duplicated control therefore fails the test
        /// loudly.
        /// </summary>
        static T Find<T>(Control parent, string name) where T : Control
        {
            return (T)parent.Controls.Find(name, true).Single();
        }

        /// <summary>Opens the item's context menu in the navigation tree (its plug-in items are added as it opens) and clicks the item of that name.</summary>
        static void ContextMenuClick(MainFormHarness h, Guid itemId, params string[] path)
        {
            // All steps run on the UI thread in one h.Run. The node is selected first so that the
            // menu opens for that item.
            h.Run(() =>
            {
                h.Form.NavigationTree.SelectedNode = ProgramUi.Find(h.Form.NavigationTree.Nodes, itemId);
                ContextMenuStrip menu = h.Form.NavigationTree.ContextMenuStrip;
                menu.Show(h.Form.NavigationTree, new System.Drawing.Point(5, 5));
                // The walk starts at the buttonItemStandardEdit field. Each name in path picks one
                // child by its Name, so a path of two names reaches a submenu item, and a missing
                // name throws.
                DevComponents.DotNetBar.BaseItem item = ProgramUi.Field<DevComponents.DotNetBar.BaseItem>(h.Form, "buttonItemStandardEdit");
                foreach (string name in path)
                    item = item.SubItems.Cast<DevComponents.DotNetBar.BaseItem>().Single(cp => cp.Name == name);
                // The menu is closed before the click, so the item's handler runs with no menu
                // left open.
                menu.Close();
                ProgramUi.Click(item);
            });
        }

        [Fact]
        public void EsxSyncFromTheFoldersPageMakesHostFoldersAndConnectionsWithAddressAndTheProtocolAsMapped()
        {
            Guid folder = Guid.Empty;
            // folder is assigned inside the setup delegate, so it still holds Guid.Empty until the
            // harness has run that delegate.
            using (MainFormHarness h = new MainFormHarness(() => folder = EsxFolder(SyncType.Host, ProtocolMapping.WindowsOthers)))
            {
                CustomPropertiesDialog dialog = ProgramUi.OpenProperties(h, folder);
                EsxSyncPropertiesControl page = ProgramUi.ShowPage<EsxSyncPropertiesControl>(h, dialog, NodeRolePropertyIds.VMware_Folder_Sync);
                // The confirm title differs per page; ESX uses the program's full name.
                PressSync(h, page, ProgramName.Fullname);
                Assert.True(h.Run(() => SyncFromPage(page)));

                // A host sync puts machines under an item named after the ESX host rather than
                // under datacenter or folder items.
                IBaseItem host = SyncTestEnvironment.Child(folder, "esx01.lab.local");
                ConnectionProperties web01 = Connection(SyncTestEnvironment.Child(host.ItemId, "web01"));
                Assert.Equal("web01.lab.local", web01.Destination);
                Assert.Equal("10.1.0.11", web01.IpAddress);
                Assert.Equal("00:50:56:01:02:03", web01.MACAddress);
                Assert.Equal(ConnectionProtocols.RDP, web01.Protocol);
                IBaseItem db01 = SyncTestEnvironment.Child(host.ItemId, "db01");
                Assert.Equal(ConnectionProtocols.SSH, Connection(db01).Protocol);
                // EsxHostId links each synced machine back to the sync folder, whose properties
                // hold the server and credentials.
                Assert.Equal(folder, SyncTestEnvironment.GetProperties<EsxMachineProperties>(db01.ItemId, NodeRolePropertyIds.VMware_Connection).EsxHostId);

                // the page's other protocol mapping: every machine RDP, on the same items
                h.Run(() => Find<ComboBox>(page, "comboBoxExProtocol").SelectedIndex = Find<ComboBox>(page, "comboBoxExProtocol").FindStringExact("Always RDP"));
                // The second sync, with Always RDP selected, must update the same items. The
                // Single assertion below shows that it added no second host item.
                Assert.True(h.Run(() => SyncFromPage(page)));
                // The dialog closes without saving, so the stored settings keep WindowsOthers
                // while the items show the mapping the page last synced with.
                ProgramUi.Close(h, dialog, false);
                Assert.Equal(ConnectionProtocols.RDP, Connection(SyncTestEnvironment.Child(host.ItemId, "db01")).Protocol);
                Assert.Single(DataAccessor.BaseItemGetChilds(folder));
            }
        }

        [Fact]
        public void EsxVmsAndTemplatesSyncFollowsTheServersFolders()
        {
            // Reading m_Env creates the environment that EsxFolder and the sync need without a
            // main window.
            _ = m_Env;
            Guid folder = EsxFolder(SyncType.VMsAndTemplates, ProtocolMapping.WindowsOthers);
            // GetEsxEnvironmentParameter reads back the stored sync properties, so this sync uses
            // what EsxFolder saved.
            Assert.True(Sync(folder, VMwareActionHelper.GetEsxEnvironmentParameter(folder)));

            // A VMsAndTemplates sync mirrors the server's tree: Datacenters, then DC1, then the
            // server's folders. db01 has no folder and lands directly under DC1, while web01 lands
            // under Web.
            IBaseItem dc = SyncTestEnvironment.Child(SyncTestEnvironment.Child(folder, "Datacenters").ItemId, "DC1");
            Assert.NotNull(SyncTestEnvironment.Child(dc.ItemId, "db01"));
            Assert.Equal("00:50:56:01:02:03", Connection(SyncTestEnvironment.Child(SyncTestEnvironment.Child(dc.ItemId, "Web").ItemId, "web01")).MACAddress);
        }

        [Fact]
        public void HyperVSyncFromTheFoldersPageGivesMachinesWithHostMacIPv4AndTheConsoleTheRdpClientOpens()
        {
            Guid folder = Guid.Empty;
            using (MainFormHarness h = new MainFormHarness(() =>
            {
                Guid credId = SyncTestEnvironment.AddCredential("admin", "secret");
                // This credential carries the domain LAB. Its password is stored through
                // SetClearTextPassword instead of as a plain string.
                SyncTestEnvironment.SetProperties(credId, NodeRolePropertyIds.CredentialProperties, new CredentialsProperties { Username = "admin", Domain = "LAB", Password = prileno.vSIT2.vSecureIT2.SetClearTextPassword("secret") });
                folder = ProgramUi.AddFolder(NodeTypeIds.FolderConnections, "Hyper-V", VMwarePlugIn.NodeRoleId_HyperV);
                SyncTestEnvironment.SetProperties(folder, NodeRolePropertyIds.HyperV_Folder_Sync, new HyperVSyncProperties { HyperVHost = "scvmm01", CredId = credId });
            }))
            {
                // The inventory file sits in the harness directory. The environment variable is
                // set process-wide before the page's sync reads it.
                File.WriteAllText(Path.Combine(h.Dir, "scvmm.xml"), ScvmmInventory);
                Environment.SetEnvironmentVariable("SCVMM_INVENTORY", Path.Combine(h.Dir, "scvmm.xml"));
                CustomPropertiesDialog dialog = ProgramUi.OpenProperties(h, folder);
                HyperVSyncPropertiesControl page = ProgramUi.ShowPage<HyperVSyncPropertiesControl>(h, dialog, NodeRolePropertyIds.HyperV_Folder_Sync);
                PressSync(h, page, "Sample Admin Suite 2020");
                Assert.True(h.Run(() => SyncFromPage(page)));
                ProgramUi.Close(h, dialog, false);

                // The Hyper-V sync groups machines under their host's name, taken from HostName.
                IBaseItem app01 = SyncTestEnvironment.Child(SyncTestEnvironment.Child(folder, "hv01.lab.local").ItemId, "app01");
                Assert.Equal("00:15:5D:00:01:02", Connection(app01).MACAddress);
                Assert.Equal("10.0.0.5", Connection(app01).IpAddress);
                // StartSyncHyperV's last step after the sync: the tree shows the folder's new items
                h.Run(() => h.Form.RefreshNodeChilds(DataAccessor.BaseItemGet(folder)));
                // the main window's part, a tab with the RDP client (PlugInRDP), stands aside: the parameter it gets is kept
                ConnectionParameter opened = null;
                // The connection manager gets a RecordingPanel that stores the ConnectionParameter
                // instead of opening a tab. If no connection is opened, opened stays null and the
                // next assertions fail with a NullReferenceException.
                ConnectionManagerAccessor.ConnectionManager.Initialize(new RecordingPanel(p => opened = p));
                ContextMenuClick(h, app01.ItemId, "buttonItemHyperVConsole");
                Assert.Equal(ConnectionProtocols.RDP, opened.Protocol);
                Assert.Equal("hv01.lab.local", opened.SpecialParameters["HyperV-Host"]);
                // The console identifier is the inventory's VMId, not the VM's ID attribute.
                Assert.Equal("9c3e5a7b-0000-4000-8000-000000000021", opened.SpecialParameters["HyperV-ConsoleIdentifier"]);
                Assert.True(opened.SpecialParameters.ContainsKey("HyperVConsole"));
            }
        }

        [Fact]
        public void EsxConsoleOpensInATabWithTheFoldersCredentialsAndPowerActionsChangeTheMachine()
        {
            Guid folder = Guid.Empty;
            IBaseItem db01 = null;
            using (MainFormHarness h = new MainFormHarness(() =>
            {
                // Setup syncs first so that db01 exists as a connection item before the main
                // window builds its tree.
                folder = EsxFolder(SyncType.Host, ProtocolMapping.WindowsOthers);
                Assert.True(Sync(folder, VMwareActionHelper.GetEsxEnvironmentParameter(folder)));
                db01 = SyncTestEnvironment.Child(SyncTestEnvironment.Child(folder, "esx01.lab.local").ItemId, "db01");
                // the console as the connection's protocol
                ConnectionProperties connection = Connection(db01);
                // The protocol is switched to VMware so that opening db01 shows an
                // EsxConsoleControl instead of the mapped SSH connection.
                connection.Protocol = ConnectionProtocols.VMware;
                SyncTestEnvironment.SetProperties(db01.ItemId, NodeRolePropertyIds.ConnectionProperties, connection);
            }))
            {
                // This is a separate client on the same server with the sync credentials. It lets
                // the test read db01's power state independently of the window.
                prileno.vVE.vVM.ESXEnvironment server = new prileno.vVE.vVM.ESXEnvironment(new prileno.vVE.VirtualEnvironment { ServerAddress = m_Esx.Address, Username = "administrator@vsphere.local", Password = "secret" });

                // console access credentials of the folder that the server refuses
                SyncTestEnvironment.SetProperties(folder, VMwarePlugIn.PropertiesId_EsxAccess, new EsxAccessProperties { UseSyncCreds = false, CredId = SyncTestEnvironment.AddCredential("administrator@vsphere.local", "wrong") });
                // The wrong credential is refused, and the resulting message box is expected to be
                // answered with OK.
                h.Answer(ProgramName.Fullname, "OK");
                EsxConsoleControl console = OpenConsole(h, db01.ItemId);
                Assert.True(h.WaitUntil(() => h.Answered));
                // After the refusal, the console's panel1 stays empty.
                Assert.Empty(h.Run(() => ProgramUi.Field<Control>(console, "panel1").Controls.Cast<Control>().ToList()));

                // With UseSyncCreds, the console falls back to the folder's sync credential, which
                // the server accepts. panel1 then gets content.
                SyncTestEnvironment.SetProperties(folder, VMwarePlugIn.PropertiesId_EsxAccess, new EsxAccessProperties { UseSyncCreds = true });
                console = OpenConsole(h, db01.ItemId);
                Assert.True(h.WaitUntil(() => ProgramUi.Field<Control>(console, "panel1").Controls.Count > 0));
                h.Run(() => ((ToolStripMenuItem)console.AdministrationToolbarMenuItems.Single()).DropDownItems["buttonItemEsxStart"].PerformClick());
                // db01 was POWERED_OFF in the inventory, so PoweredOn proves that the toolbar's
                // start item reached the server.
                Assert.Equal(prileno.vVE.PowerState.PoweredOn, server.GetVirtualMachineOrTemplate(db01.ExternalId, false).PowerStatus);

                // from the connection's context menu in the tree
                ContextMenuClick(h, db01.ItemId, "buttonItemVirtualMachine", "buttonItemEsxPauseVM");
                // The same machine is now paused from the tree's submenu, so the server reports
                // Suspended.
                Assert.Equal(prileno.vVE.PowerState.Suspended, server.GetVirtualMachineOrTemplate(db01.ExternalId, false).PowerStatus);
                // closing the program asks whether to disconnect the open consoles
                h.Answer("Sample Desk Console", "Yes");
                // Closing with a console still open brings up the disconnect prompt that was
                // answered Yes just before.
                h.Close();
                Assert.True(h.Answered);
            }
        }

        /// <summary>A double click on the connection in the tree: its console opens in a tab of the main window.</summary>
        static EsxConsoleControl OpenConsole(MainFormHarness h, Guid itemId)
        {
            // The existing consoles are recorded first, so Except finds only the tab this call
            // opens. Without this, the second open in the console test could return the first tab.
            List<EsxConsoleControl> before = h.Run(() => MainFormHarness.Controls(h.Form).OfType<EsxConsoleControl>().ToList());
            h.Run(() =>
            {
                h.Form.NavigationTree.SelectedNode = ProgramUi.Find(h.Form.NavigationTree.Nodes, itemId);
                // OnDoubleClick is protected on Control, so it is invoked by reflection to raise
                // the tree's DoubleClick as a user would.
                typeof(Control).GetMethod("OnDoubleClick", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(h.Form.NavigationTree, new object[] { EventArgs.Empty });
            });
            EsxConsoleControl console = null;
            // The tab is polled for until it appears. If none appears, the test fails with the
            // message "no console tab".
            Assert.True(h.WaitUntil(() => (console = MainFormHarness.Controls(h.Form).OfType<EsxConsoleControl>().Except(before).FirstOrDefault()) != null), "no console tab");
            return console;
        }

        [Fact]
        public void VMwareSettingsAndEsxAndHyperVSyncPropertiesAreEditedSavedAndReadBack()
        {
            Guid esx = Guid.Empty, hyperV = Guid.Empty;
            using (MainFormHarness h = new MainFormHarness(() =>
            {
                // The ESX folder starts with VMsAndTemplates, so reading back Host later shows the
                // effect of the flat check box.
                esx = EsxFolder(SyncType.VMsAndTemplates, ProtocolMapping.WindowsOthers);
                hyperV = ProgramUi.AddFolder(NodeTypeIds.FolderConnections, "Hyper-V", VMwarePlugIn.NodeRoleId_HyperV);
                // The Hyper-V folder borrows the ESX folder's credential id, so its page has a
                // credential to show.
                SyncTestEnvironment.SetProperties(hyperV, NodeRolePropertyIds.HyperV_Folder_Sync, new HyperVSyncProperties { CredId = VMwareActionHelper.GetEsxEnvironmentParameter(esx).CredId });
            }))
            {
                // Settings in the main menu
                Func<CustomPropertiesDialog> openSettings = () =>
                {
                    // BeginInvoke only queues the click, so h.Run returns without waiting for the
                    // handler that shows the dialog. The dialog is then found by polling below.
                    h.Run(() => h.Form.BeginInvoke((Action)(() => ProgramUi.Click(ProgramUi.Field<DevComponents.DotNetBar.BaseItem>(h.Form, "buttonItemSettings")))));
                    CustomPropertiesDialog found = null;
                    // The first visible CustomPropertiesDialog among the open forms is taken as
                    // the settings dialog.
                    Assert.True(h.WaitUntil(() => (found = Application.OpenForms.OfType<CustomPropertiesDialog>().FirstOrDefault(cp => cp.Visible)) != null));
                    return found;
                };
                CustomPropertiesDialog dialog = openSettings();
                VMwareSettingsControl settings = ProgramUi.ShowPage<VMwareSettingsControl>(h, dialog, NodeRolePropertyIds.UserSettings_VMware);
                h.Run(() =>
                {
                    // Index 1 of the browser list is the entry that saves as
                    // BrowserTypes.Chromium, as the assertion after saving shows.
                    Find<ComboBox>(settings, "comboBoxExBrowser").SelectedIndex = 1;
                    Find<CheckBox>(settings, "checkBoxIgnoreCertificateWarnings").Checked = false;
                });
                // Passing true saves the pages, so VMwareConfigDataAccessor shows the new values
                // at once.
                ProgramUi.Close(h, dialog, true);
                Assert.Equal(BrowserTypes.Chromium, VMwareConfigDataAccessor.VMwareSettings.Browser);
                Assert.False(VMwareConfigDataAccessor.VMwareSettings.IgnoreCertificates);
                dialog = openSettings();
                settings = ProgramUi.ShowPage<VMwareSettingsControl>(h, dialog, NodeRolePropertyIds.UserSettings_VMware);
                // Reopening the dialog proves that the stored setting, not the old control state,
                // fills the combo box.
                Assert.Equal(1, h.Run(() => Find<ComboBox>(settings, "comboBoxExBrowser").SelectedIndex));
                ProgramUi.Close(h, dialog, false);

                dialog = ProgramUi.OpenProperties(h, esx);
                EsxSyncPropertiesControl page = ProgramUi.ShowPage<EsxSyncPropertiesControl>(h, dialog, NodeRolePropertyIds.VMware_Folder_Sync);
                h.Run(() =>
                {
                    // Mapping index 1 saves as SyncMapping.NameIPv4.
                    Find<ComboBox>(page, "comboBoxExMapping").SelectedIndex = 1;
                    Find<CheckBox>(page, "checkBoxFlat").Checked = true;
                });
                ProgramUi.Close(h, dialog, true);
                EsxSyncProperties read = VMwareActionHelper.GetEsxEnvironmentParameter(esx);
                Assert.Equal(m_Esx.Address, read.EsxHost);
                Assert.Equal(SyncMapping.NameIPv4, read.Mapping);
                // a flat sync reads the hosts' machine lists
                Assert.True(read.FlatSync);
                // The flat check box stores SyncType.Host even though the folder was created with
                // VMsAndTemplates.
                Assert.Equal(SyncType.Host, read.SyncType);

                dialog = ProgramUi.OpenProperties(h, hyperV);
                HyperVSyncPropertiesControl hyperVPage = ProgramUi.ShowPage<HyperVSyncPropertiesControl>(h, dialog, NodeRolePropertyIds.HyperV_Folder_Sync);
                h.Run(() =>
                {
                    // Host name and flat flag are saved together and read straight from the stored
                    // properties.
                    Find<TextBox>(hyperVPage, "textBoxHyperVHost").Text = "scvmm02";
                    Find<CheckBox>(hyperVPage, "checkBoxFlat").Checked = true;
                });
                ProgramUi.Close(h, dialog, true);
                HyperVSyncProperties readHyperV = SyncTestEnvironment.GetProperties<HyperVSyncProperties>(hyperV, NodeRolePropertyIds.HyperV_Folder_Sync);
                Assert.Equal("scvmm02", readHyperV.HyperVHost);
                Assert.True(readHyperV.FlatSync);
            }
        }

        [Fact]
        public void SilentSyncStopsAtTheLicenceAndWithoutSyncSettings()
        {
            // m_Env is needed here because no main window opens a data store.
            _ = m_Env;
            Guid folder = EsxFolder(SyncType.Host, ProtocolMapping.WindowsOthers);
            // The "VM" silent sync stops at the licence check with a LicenseException.
            Assert.Throws<LicenseException>(() => PlugInAccessor.SyncSilent(folder, "VM", null));
            // This folder has only ESX sync settings. The "HV" silent sync therefore returns -71
            // instead of throwing.
            Assert.Equal(-71, PlugInAccessor.SyncSilent(folder, "HV", null));
            // Neither silent call created items under the folder.
            Assert.Empty(DataAccessor.BaseItemGetChilds(folder));
        }

        /// <summary>The main window's part in opening a connection: it keeps the parameter and opens no tab.</summary>
        sealed class RecordingPanel : IConnectionPanel
        {
            /// <summary>
            /// This callback receives every parameter passed to AddNewConnectionDocument.
            /// </summary>
            readonly Action<ConnectionParameter> m_Opened;

            public RecordingPanel(Action<ConnectionParameter> opened)
            {
                m_Opened = opened;
            }

            public IConnectionDocument AddNewConnectionDocument(ConnectionParameter connectionParams)
            {
                // The parameter is handed over and null is returned, so the caller gets no
                // document.
                m_Opened(connectionParams);
                return null;
            }

            /// <summary>
            /// External-app calls are accepted and do nothing.
            /// </summary>
            public IExtAppDocument AddNewExtAppDocument() => null;
            public void StartExtApp(IExtAppDocument document, ExtAppParameter extappParams, bool noArgs, Guid credId) { }
            public void RefreshQuickConnect() { }
        }
    }
}
