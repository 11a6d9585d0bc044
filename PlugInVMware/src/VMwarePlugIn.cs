using System;
using System.Collections.Generic;
using System.Windows.Forms;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Helper;
using CloudAdminCommon.Interfaces;
using CommonHelper.Helper;
using DevComponents.DotNetBar;
using PlugInVMware.DataObjects;
using PlugInVMware.Helper;

namespace PlugInVMware
{
    /// <summary>
    /// Plug-in that syncs connection folders from an ESX/vCenter server (role "VMware": sync and
    /// console access pages) or a Hyper-V/SCVMM server (role "Hyper-V"), keeps with each synced
    /// connection the folder it came from, offers the VMware console settings, runs the syncs from
    /// the command line (type "VM" or "HV": one folder or, with an empty id, all) and adds the
    /// power actions of a VMware machine and the Hyper-V console to a synced connection's menu.
    /// </summary>
    public class VMwarePlugIn : IPlugIn, IPlugInNodeRoles, IPlugInNodeRoleProperties, IPlugInSyncSilent, IPlugInExtensionMenu, IPlugInConnectionControl
    {
        public static readonly Guid NodeRoleId_VMware = new Guid("3C8E51A7-9D24-4B6F-A1E0-75F2C49D8B13");
        public static readonly Guid NodeRoleId_HyperV = new Guid("B6A2F09D-4E71-4C38-8D5B-1F93E07A2C64");
        /// <summary>The connection source group, the same as that of the CSV and Active Directory sync: one source per folder.</summary>
        public static readonly Guid NodeRoleGroupId_ConnectionSource = new Guid("9E3C7A15-48B2-4F6D-8C09-B1A5D27E4F38");
        /// <summary>The console access credentials (EsxAccessProperties) of an ESX sync folder.</summary>
        public static readonly Guid PropertiesId_EsxAccess = new Guid("D7193E4B-62A8-4F05-B9C1-8E4A3D6F0257");

        public string GetPlugInName => Properties.Resources.PlugIn_Name;

        public List<INodeRole> GetPlugInNodeRoles()
        {
            return new List<INodeRole>
            {
                new NodeRole { NodeRoleId = NodeRoleId_VMware, NodeRoleGroupId = NodeRoleGroupId_ConnectionSource, Text = Properties.Resources.NodeRole_VMware },
                new NodeRole { NodeRoleId = NodeRoleId_HyperV, NodeRoleGroupId = NodeRoleGroupId_ConnectionSource, Text = Properties.Resources.NodeRole_HyperV }
            };
        }

        public List<INodeRoleProperties> GetPlugInNodeRoleProperties()
        {
            return new List<INodeRoleProperties>
            {
                FolderPage(NodeRolePropertyIds.VMware_Folder_Sync, NodeRoleId_VMware, Properties.Resources.NodeRoleProperty_EsxSync, "PlugInVMware.Controls.EsxSyncPropertiesControl", new EsxSyncProperties()),
                FolderPage(PropertiesId_EsxAccess, NodeRoleId_VMware, Properties.Resources.NodeRoleProperty_EsxAccess, "PlugInVMware.Controls.EsxAccessCredsPropertiesControl", new EsxAccessProperties()),
                FolderPage(NodeRolePropertyIds.HyperV_Folder_Sync, NodeRoleId_HyperV, Properties.Resources.NodeRoleProperty_HyperVSync, "PlugInVMware.Controls.HyperVSyncPropertiesControl", new HyperVSyncProperties()),
                // What the sync keeps with each connection: data without a page.
                new NodeRoleProperties { NodeTypeId = NodeTypeIds.Connection, RolePropertiesId = NodeRolePropertyIds.VMware_Connection, NodeRoleId = NodeRoleIds.General, PropertyDataObject = new EsxMachineProperties(), AllowedUsageType = PropertiesAllowedUsageTypes.None },
                new NodeRoleProperties { NodeTypeId = NodeTypeIds.Connection, RolePropertiesId = NodeRolePropertyIds.HyperV_Connection, NodeRoleId = NodeRoleIds.General, PropertyDataObject = new HyperVMachineProperties(), AllowedUsageType = PropertiesAllowedUsageTypes.None },
                new NodeRoleProperties
                {
                    NodeTypeId = NodeTypeIds.Settings,
                    RolePropertiesId = NodeRolePropertyIds.UserSettings_VMware,
                    Text = Properties.Resources.NodeRoleProperty_VMwareSettings,
                    NodeRoleId = NodeRoleIds.UserSettings,
                    PropertyControlFullname = "PlugInVMware.Controls.VMwareSettingsControl",
                    PropertyDataObject = new VMwareSettings(),
                    AllowedUsageType = PropertiesAllowedUsageTypes.All,
                    ShowAlways = true
                }
            };
        }

        private static NodeRoleProperties FolderPage(Guid propertiesId, Guid nodeRoleId, string text, string control, object data)
        {
            return new NodeRoleProperties
            {
                NodeTypeId = NodeTypeIds.FolderConnections,
                RolePropertiesId = propertiesId,
                Text = text,
                NodeRoleId = nodeRoleId,
                PropertyControlFullname = control,
                PropertyDataObject = data,
                AllowedUsageType = PropertiesAllowedUsageTypes.None,
                DoNotShowOnRootNode = true
            };
        }

        /// <summary>The console of a machine synced from an ESX server.</summary>
        public IClientControl GetClientControl(ConnectionProtocols protocol)
        {
            return protocol == ConnectionProtocols.VMware ? new Controls.EsxConsoleControl() : null;
        }

        public bool SupportSyncType(string type)
        {
            return type == "VM" || type == "HV";
        }

        /// <summary>1 when synced (with an empty id: always), -71 when the folder has no such sync, -100 when the sync failed.</summary>
        public int SyncSilent(string type, Guid id, Dictionary<string, string> commands)
        {
            Guid propertiesId = type == "VM" ? NodeRolePropertyIds.VMware_Folder_Sync : NodeRolePropertyIds.HyperV_Folder_Sync;
            if (id == Guid.Empty)
            {
                foreach (IPropertiesItemData prop in DataAccessor.PropertiesGetAllByType(propertiesId))
                    SyncSilent(type, prop.ItemId, commands);
                return 1;
            }

            string xml = DataAccessor.PropertiesGet(id, NodeTypeIds.FolderConnections, propertiesId);
            if (string.IsNullOrEmpty(xml))
                return -71;
            IBaseItem folder = DataAccessor.BaseItemGet(id);
            bool synced = type == "VM"
                ? SyncHelper.StartSyncVMware(null, folder, (EsxSyncProperties)SerializerFunctions.GetObjectFromXmlString(typeof(EsxSyncProperties), xml), true)
                : SyncHelper.StartSyncHyperV(null, folder, (HyperVSyncProperties)SerializerFunctions.GetObjectFromXmlString(typeof(HyperVSyncProperties), xml), true);
            return synced ? 1 : -100;
        }

        /// <summary>
        /// A connection synced from an ESX/vCenter server gets the power actions of its machine; one
        /// synced from Hyper-V gets its console (RDP to the host with the machine's console id).
        /// </summary>
        public List<ButtonItem> GetExtensionMenuItemsForNode(IBaseItem baseItem, Control owner, IBaseItem linkItem)
        {
            List<ButtonItem> items = new List<ButtonItem>();
            if (baseItem.NodeTypeId != NodeTypeIds.Connection)
                return items;

            EsxMachineProperties esx = (EsxMachineProperties)SerializerFunctions.GetObjectFromXmlString(typeof(EsxMachineProperties), DataAccessor.PropertiesGet(baseItem.ItemId, NodeTypeIds.Connection, NodeRolePropertyIds.VMware_Connection));
            if (esx != null && esx.EsxHostId != Guid.Empty)
            {
                ButtonItem machine = new ButtonItem("buttonItemVirtualMachine", Properties.Resources.MenuItem_VirtualMachine);
                machine.Image = Properties.Resources.VMware16;
                machine.SubItems.Add(PowerItem(baseItem.ItemId, EsxActionTypes.StartVM, Properties.Resources.MenuItem_EsxStart));
                machine.SubItems.Add(PowerItem(baseItem.ItemId, EsxActionTypes.StopVM, Properties.Resources.MenuItem_EsxStop));
                machine.SubItems.Add(PowerItem(baseItem.ItemId, EsxActionTypes.PauseVM, Properties.Resources.MenuItem_EsxPause));
                machine.SubItems.Add(PowerItem(baseItem.ItemId, EsxActionTypes.ResetVM, Properties.Resources.MenuItem_EsxReset));
                machine.SubItems.Add(PowerItem(baseItem.ItemId, EsxActionTypes.RebootVM, Properties.Resources.MenuItem_EsxReboot));
                machine.SubItems.Add(PowerItem(baseItem.ItemId, EsxActionTypes.ShutdownVM, Properties.Resources.MenuItem_EsxShutdown));
                items.Add(machine);
            }

            HyperVMachineProperties hyperV = (HyperVMachineProperties)SerializerFunctions.GetObjectFromXmlString(typeof(HyperVMachineProperties), DataAccessor.PropertiesGet(baseItem.ItemId, NodeTypeIds.Connection, NodeRolePropertyIds.HyperV_Connection));
            if (hyperV != null && hyperV.HyperVHostId != Guid.Empty)
            {
                ButtonItem console = new ButtonItem("buttonItemHyperVConsole", Properties.Resources.MenuItem_HyperVConsole);
                console.Click += (sender, e) => ConnectHyperVConsole(baseItem.ItemId, hyperV);
                items.Add(console);
            }
            return items;
        }

        private static ButtonItem PowerItem(Guid itemId, EsxActionTypes action, string text)
        {
            ButtonItem item = new ButtonItem("buttonItemEsx" + action, text);
            item.Click += (sender, e) => VMwareActionHelper.EsxStartAction(new List<Guid> { itemId }, action);
            return item;
        }

        /// <summary>The RDP client shows the machine's console through its Hyper-V host (see its "HyperV*" special parameters).</summary>
        private static void ConnectHyperVConsole(Guid itemId, HyperVMachineProperties props)
        {
            ConnectionParameter parameter = StandardItemHelper.GetConnection(itemId);
            parameter.Protocol = parameter.ConnectionProperties.Protocol = ConnectionProtocols.RDP;
            parameter.SpecialParameters = new Dictionary<string, object> { { "HyperVConsole", true }, { "HyperV-ConsoleIdentifier", props.ConsoleIdentifier } };
            if (!string.IsNullOrEmpty(props.HyperVRealHost))
                parameter.SpecialParameters.Add("HyperV-Host", props.HyperVRealHost);
            ConnectionManagerAccessor.ConnectionManager.Connect(parameter);
        }
    }
}
