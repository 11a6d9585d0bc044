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
using Xunit;

namespace CloudAdmin.Tests
{
    /// <summary>
    /// Issue 14: folders synced from an ESX/vCenter server (the vSphere stand-in) and from SCVMM
    /// (the PowerShell stand-in), the ESX console and power actions, the settings pages. The syncs
    /// run through SyncHelper.SyncVMFolder, the step behind the licence check that no licence passes here.
    /// </summary>
    [Collection("DataAccessor")]
    public class VMwareTests : IDisposable
    {
        const string EsxInventory = @"{ 'user': 'administrator@vsphere.local', 'password': 'secret', 'datacenters': [ {
            'name': 'DC1', 'folders': [ { 'name': 'Web' } ], 'hosts': [ { 'name': 'esx01.lab.local', 'vms': [
              { 'name': 'web01', 'folder': 'Web', 'guest_OS': 'WINDOWS_9_SERVER_64', 'guest_full_name': 'Microsoft Windows Server 2019 (64-bit)', 'host_name': 'web01.lab.local',
                'power_state': 'POWERED_ON', 'tools_status': 'CURRENT', 'tools_version': '12352', 'nics': [ { 'mac_address': '00:50:56:01:02:03', 'ip_addresses': [ '10.1.0.11' ] } ] },
              { 'name': 'db01', 'guest_OS': 'RHEL_8_64', 'power_state': 'POWERED_OFF', 'nics': [ { 'mac_address': '00:50:56:01:02:04', 'ip_addresses': [ '10.1.0.12' ] } ] } ] } ] } ] }";

        const string ScvmmInventory =
            "<SCVMM ComputerName='scvmm01' UserName='LAB\\admin' Password='secret'>" +
            "  <VMHost ID='6a1d7e3c-0000-4000-8000-000000000001' Name='hv01.lab.local' />" +
            "  <VM ID='0b8f4c2e-0000-4000-8000-000000000011' VMId='9c3e5a7b-0000-4000-8000-000000000021' Name='app01' HostName='hv01.lab.local'" +
            "      HostId='6a1d7e3c-0000-4000-8000-000000000001' HostType='VMHost' Status='Running' Generation='2' OperatingSystem='Windows Server 2019 Datacenter'>" +
            "    <VirtualNetworkAdapters><Adapter MACAddress='00:15:5D:00:01:02' VirtualNetworkAdapterType='Synthetic'><IPv4Addresses><Item>10.0.0.5</Item></IPv4Addresses></Adapter></VirtualNetworkAdapters>" +
            "  </VM>" +
            "</SCVMM>";

        readonly SyncTestEnvironment m_Env = new SyncTestEnvironment();
        readonly VSphereStandIn.VSphereServer m_Esx;

        public VMwareTests()
        {
            File.WriteAllText(Path.Combine(m_Env.Dir, "esx.json"), EsxInventory.Replace('\'', '"'));
            m_Esx = new VSphereStandIn.VSphereServer(Path.Combine(m_Env.Dir, "esx.json"));
        }

        public void Dispose()
        {
            ConnectionManagerAccessor.ConnectionManager.Initialize(null);
            m_Esx.Dispose();
            m_Env.Dispose();
        }

        Guid EsxFolder(SyncType type, ProtocolMapping protocol)
        {
            EsxSyncProperties props = new EsxSyncProperties { EsxHost = m_Esx.Address, CredId = SyncTestEnvironment.AddCredential("administrator@vsphere.local", "secret"), SyncType = type, ProtocolMapping = protocol };
            return SyncTestEnvironment.AddFolder(NodeTypeIds.FolderConnections, "ESX", NodeRolePropertyIds.VMware_Folder_Sync, props);
        }

        static bool Sync(Guid folder, object props)
        {
            Guid credId = props is EsxSyncProperties ? ((EsxSyncProperties)props).CredId : ((HyperVSyncProperties)props).CredId;
            return SyncHelper.SyncVMFolder(null, DataAccessor.BaseItemGet(folder), StandardItemHelper.GetCredentials(credId), props, null);
        }

        static ConnectionProperties Connection(IBaseItem item)
        {
            return SyncTestEnvironment.GetProperties<ConnectionProperties>(item.ItemId, NodeRolePropertyIds.ConnectionProperties);
        }

        static void Click(DevComponents.DotNetBar.BaseItem item)
        {
            typeof(DevComponents.DotNetBar.BaseItem).GetMethod("OnItemClick", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(item, null);
        }

        [Fact]
        public void EsxHostSyncMakesHostFoldersAndConnectionsWithAddressAndTheProtocolAsMapped()
        {
            Guid folder = EsxFolder(SyncType.Host, ProtocolMapping.WindowsOthers);
            EsxSyncProperties props = VMwareActionHelper.GetEsxEnvironmentParameter(folder);
            Assert.True(Sync(folder, props));

            IBaseItem host = SyncTestEnvironment.Child(folder, "esx01.lab.local");
            ConnectionProperties web01 = Connection(SyncTestEnvironment.Child(host.ItemId, "web01"));
            Assert.Equal("web01.lab.local", web01.Destination);
            Assert.Equal("10.1.0.11", web01.IpAddress);
            Assert.Equal("00:50:56:01:02:03", web01.MACAddress);
            Assert.Equal(ConnectionProtocols.RDP, web01.Protocol);
            IBaseItem db01 = SyncTestEnvironment.Child(host.ItemId, "db01");
            Assert.Equal(ConnectionProtocols.SSH, Connection(db01).Protocol);
            Assert.Equal(folder, SyncTestEnvironment.GetProperties<EsxMachineProperties>(db01.ItemId, NodeRolePropertyIds.VMware_Connection).EsxHostId);

            // the other protocol mapping: every machine RDP, on the same items
            props.ProtocolMapping = ProtocolMapping.HostOS;
            Assert.True(Sync(folder, props));
            Assert.Equal(ConnectionProtocols.RDP, Connection(SyncTestEnvironment.Child(host.ItemId, "db01")).Protocol);
            Assert.Single(DataAccessor.BaseItemGetChilds(folder));
        }

        [Fact]
        public void EsxVmsAndTemplatesSyncFollowsTheServersFolders()
        {
            Guid folder = EsxFolder(SyncType.VMsAndTemplates, ProtocolMapping.WindowsOthers);
            Assert.True(Sync(folder, VMwareActionHelper.GetEsxEnvironmentParameter(folder)));

            IBaseItem dc = SyncTestEnvironment.Child(SyncTestEnvironment.Child(folder, "Datacenters").ItemId, "DC1");
            Assert.NotNull(SyncTestEnvironment.Child(dc.ItemId, "db01"));
            Assert.Equal("00:50:56:01:02:03", Connection(SyncTestEnvironment.Child(SyncTestEnvironment.Child(dc.ItemId, "Web").ItemId, "web01")).MACAddress);
        }

        [Fact]
        public void HyperVSyncAsSetOnItsPageGivesMachinesWithHostMacIPv4AndTheConsoleTheRdpClientOpens()
        {
            File.WriteAllText(Path.Combine(m_Env.Dir, "scvmm.xml"), ScvmmInventory);
            Environment.SetEnvironmentVariable("SCVMM_INVENTORY", Path.Combine(m_Env.Dir, "scvmm.xml"));
            Guid credId = SyncTestEnvironment.AddCredential("admin", "secret");
            SyncTestEnvironment.SetProperties(credId, NodeRolePropertyIds.CredentialProperties, new CredentialsProperties { Username = "admin", Domain = "LAB", Password = prileno.vSIT2.vSecureIT2.SetClearTextPassword("secret") });
            Guid folder = SyncTestEnvironment.AddItem("Hyper-V", DataAccessor.GetRootItem(NodeTypeIds.FolderConnections).ItemId, NodeTypeIds.FolderConnections);
            HyperVSyncPropertiesControl page = new HyperVSyncPropertiesControl { BaseItem = DataAccessor.BaseItemGet(folder), Properties = new HyperVSyncProperties { HyperVHost = "scvmm01", CredId = credId } };
            HyperVSyncProperties props = (HyperVSyncProperties)page.Properties;
            Assert.True(Sync(folder, props));

            IBaseItem app01 = SyncTestEnvironment.Child(SyncTestEnvironment.Child(folder, "hv01.lab.local").ItemId, "app01");
            Assert.Equal("00:15:5D:00:01:02", Connection(app01).MACAddress);
            Assert.Equal("10.0.0.5", Connection(app01).IpAddress);
            ConnectionParameter opened = null;
            ConnectionManagerAccessor.ConnectionManager.Initialize(new RecordingPanel(p => opened = p));
            Click(new VMwarePlugIn().GetExtensionMenuItemsForNode(app01, null, null).Single());
            Assert.Equal(ConnectionProtocols.RDP, opened.Protocol);
            Assert.Equal("hv01.lab.local", opened.SpecialParameters["HyperV-Host"]);
            Assert.Equal("9c3e5a7b-0000-4000-8000-000000000021", opened.SpecialParameters["HyperV-ConsoleIdentifier"]);
            Assert.True(opened.SpecialParameters.ContainsKey("HyperVConsole"));
        }

        [Fact]
        public void EsxConsoleConnectsWithTheFoldersCredentialsAndPowerActionsChangeTheMachine()
        {
            Guid folder = EsxFolder(SyncType.Host, ProtocolMapping.WindowsOthers);
            Assert.True(Sync(folder, VMwareActionHelper.GetEsxEnvironmentParameter(folder)));
            IBaseItem db01 = SyncTestEnvironment.Child(SyncTestEnvironment.Child(folder, "esx01.lab.local").ItemId, "db01");
            prileno.vVE.vVM.ESXEnvironment server = new prileno.vVE.vVM.ESXEnvironment(new prileno.vVE.VirtualEnvironment { ServerAddress = m_Esx.Address, Username = "administrator@vsphere.local", Password = "secret" });

            // console access credentials of the folder that the server refuses
            EsxAccessCredsPropertiesControl access = new EsxAccessCredsPropertiesControl { Properties = new EsxAccessProperties { UseSyncCreds = false, CredId = SyncTestEnvironment.AddCredential("administrator@vsphere.local", "wrong") } };
            SyncTestEnvironment.SetProperties(folder, VMwarePlugIn.PropertiesId_EsxAccess, access.Properties);
            Assert.False(new EsxConsoleControl().Connect(StandardItemHelper.GetConnection(db01.ItemId), null));

            SyncTestEnvironment.SetProperties(folder, VMwarePlugIn.PropertiesId_EsxAccess, new EsxAccessProperties { UseSyncCreds = true });
            EsxConsoleControl console = (EsxConsoleControl)PlugInAccessor.GetConnectionControl(ConnectionProtocols.VMware);
            Assert.True(console.Connect(StandardItemHelper.GetConnection(db01.ItemId), null));
            ((ToolStripMenuItem)console.AdministrationToolbarMenuItems.Single()).DropDownItems["buttonItemEsxStart"].PerformClick();
            Assert.Equal(prileno.vVE.PowerState.PoweredOn, server.GetVirtualMachineOrTemplate(db01.ExternalId, false).PowerStatus);

            // from the connection's menu in the tree
            DevComponents.DotNetBar.ButtonItem machine = new VMwarePlugIn().GetExtensionMenuItemsForNode(db01, null, null).Single();
            Click(machine.SubItems.Cast<DevComponents.DotNetBar.BaseItem>().Single(i => i.Name == "buttonItemEsxPauseVM"));
            Assert.Equal(prileno.vVE.PowerState.Suspended, server.GetVirtualMachineOrTemplate(db01.ExternalId, false).PowerStatus);
        }

        [Fact]
        public void VMwareSettingsAndEsxSyncPropertiesAreEditedSavedAndReadBack()
        {
            VMwareSettingsControl settings = new VMwareSettingsControl { Properties = new VMwareSettings { Browser = BrowserTypes.GeckoFx } };
            ((ComboBox)settings.Controls.Find("comboBoxExBrowser", true).Single()).SelectedIndex = 1;
            ((CheckBox)settings.Controls.Find("checkBoxIgnoreCertificateWarnings", true).Single()).Checked = false;
            VMwareConfigDataAccessor.VMwareSettings = (VMwareSettings)settings.Properties;
            Assert.Equal(BrowserTypes.Chromium, VMwareConfigDataAccessor.VMwareSettings.Browser);
            Assert.False(VMwareConfigDataAccessor.VMwareSettings.IgnoreCertificates);

            Guid folder = EsxFolder(SyncType.VMsAndTemplates, ProtocolMapping.WindowsOthers);
            EsxSyncPropertiesControl page = new EsxSyncPropertiesControl { BaseItem = DataAccessor.BaseItemGet(folder), Properties = VMwareActionHelper.GetEsxEnvironmentParameter(folder) };
            ((ComboBox)page.Controls.Find("comboBoxExMapping", true).Single()).SelectedIndex = 1;
            ((CheckBox)page.Controls.Find("checkBoxFlat", true).Single()).Checked = true;
            SyncTestEnvironment.SetProperties(folder, NodeRolePropertyIds.VMware_Folder_Sync, page.Properties);

            EsxSyncProperties read = VMwareActionHelper.GetEsxEnvironmentParameter(folder);
            Assert.Equal(m_Esx.Address, read.EsxHost);
            Assert.Equal(SyncMapping.NameIPv4, read.Mapping);
            // a flat sync reads the hosts' machine lists
            Assert.True(read.FlatSync);
            Assert.Equal(SyncType.Host, read.SyncType);
        }

        [Fact]
        public void SilentSyncStopsAtTheLicenceAndWithoutSyncSettings()
        {
            Guid folder = EsxFolder(SyncType.Host, ProtocolMapping.WindowsOthers);
            Assert.Throws<LicenseException>(() => PlugInAccessor.SyncSilent(folder, "VM", null));
            Assert.Equal(-71, PlugInAccessor.SyncSilent(folder, "HV", null));
            Assert.Empty(DataAccessor.BaseItemGetChilds(folder));
        }

        /// <summary>The main window's part in opening a connection: it keeps the parameter and opens no tab.</summary>
        sealed class RecordingPanel : IConnectionPanel
        {
            readonly Action<ConnectionParameter> m_Opened;

            public RecordingPanel(Action<ConnectionParameter> opened)
            {
                m_Opened = opened;
            }

            public IConnectionDocument AddNewConnectionDocument(ConnectionParameter connectionParams)
            {
                m_Opened(connectionParams);
                return null;
            }

            public IExtAppDocument AddNewExtAppDocument() => null;
            public void StartExtApp(IExtAppDocument document, ExtAppParameter extappParams, bool noArgs, Guid credId) { }
            public void RefreshQuickConnect() { }
        }
    }
}
