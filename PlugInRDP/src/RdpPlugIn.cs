using System;
using System.Collections.Generic;
using System.Windows.Forms;
using CloudAdminAPI.Access;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Interfaces;
using DevComponents.DotNetBar;
using PlugInRDP.Controls;
using PlugInRDP.DataObjects;
using PlugInRDP.Dialogs;
using PlugInRDP.Properties;
using UIResources = CloudAdminUI.Properties.Resources;

namespace PlugInRDP
{
    /// <summary>
    /// The RDP plug-in (not named after its namespace, which would hide the namespace from the
    /// plug-in's own "PlugInRDP.Properties" references): the RDP role with its property pages and
    /// image, the RDP client control for connections, the check of the installed RDP client and the
    /// import of .rdp files into a connection folder.
    /// </summary>
    public class RdpPlugIn : IPlugIn,
        IPlugInNodeRoleProperties,
        IPlugInNodeRoles,
        IPlugInImages,
        IPlugInComponentCheck,
        IPlugInConnectionControl,
        IPlugInExtensionMenu
    {
        // Ids of the RDP role, its image and the two pages that the shared id lists do not hold.
        public static readonly Guid NodeRoleId_RemoteAccessRDP = new Guid("A65F8132-8B23-4FEE-ACD7-55F83537F996");
        public static readonly Guid ImageId_NodeRole_RDP = new Guid("11FA6542-7137-4D28-B6E1-C6B2A0B7B255");
        public static readonly Guid NodeRolePropertyId_RDP_LAPS = new Guid("5B4F2BAE-0FEA-4504-BFA9-36898651F26A");
        public static readonly Guid NodeRolePropertyId_RDP_SendKeys = new Guid("A3D9156D-20F8-4441-97A4-9D83EADB0936");

        public string GetPlugInName { get { return Resources.PlugIn_Name; } }

        /// <summary>
        /// The RDP pages of connections and connection folders. The host creates each page from its
        /// full type name and stores the data object under the page's id.
        /// </summary>
        public List<INodeRoleProperties> GetPlugInNodeRoleProperties()
        {
            return new List<INodeRoleProperties>
            {
                RdpPage(NodeRolePropertyIds.RDP_Connection, typeof(ConnectionPropertiesControl), new RDPConnectionProperties(), Resources.NodeRoleProperties_RDP_Connection_Text),
                RdpPage(NodeRolePropertyIds.RDP_Experience, typeof(ExperiencePropertiesControl), new RDPExperienceProperties(), Resources.NodeRoleProperties_RDP_Experience_Text),
                RdpPage(NodeRolePropertyIds.RDP_Resources, typeof(LocalResourcesPropertiesControl), new RDPLocalResourcesProperties(), Resources.NodeRoleProperties_RDP_Resources_Text),
                RdpPage(NodeRolePropertyIds.RDP_Program, typeof(RemoteProgramPropertiesControl), new RDPStartProgramProperties(), Resources.NodeRoleProperties_RDP_Programs_Text),
                RdpPage(NodeRolePropertyId_RDP_SendKeys, typeof(LogonSendKeysPropertiesControl), new RDPLogonProperties(), Resources.NodeRoleProperties_RDP_SendKeys_Text),
                RdpPage(NodeRolePropertyIds.RDP_Gateway, typeof(GatewayPropertiesControl), new RDPGatewayProperties(), Resources.NodeRoleProperties_RDP_Gateway_Text),
                RdpPage(NodeRolePropertyId_RDP_LAPS, typeof(LAPSPropertiesControl), new RDPLAPSProperties(), Resources.NodeRoleProperties_RDP_LAPS_Text)
            };
        }

        private static NodeRoleProperties RdpPage(Guid id, Type control, object dataObject, string text)
        {
            return new NodeRoleProperties
            {
                NodeTypeIdList = new List<Guid> { NodeTypeIds.FolderConnections, NodeTypeIds.Connection },
                RolePropertiesId = id,
                PropertyControlFullname = control.FullName,
                PropertyDataObject = dataObject,
                Text = text,
                NodeRoleId = NodeRoleId_RemoteAccessRDP
            };
        }

        public List<INodeRole> GetPlugInNodeRoles()
        {
            return new List<INodeRole>
            {
                new NodeRole
                {
                    NodeRoleId = NodeRoleId_RemoteAccessRDP,
                    NodeRoleGroupId = NodeRoleGroupIds.RemoteAccess,
                    Text = Resources.NodeRole_RDP_Text,
                    ImageId = ImageId_NodeRole_RDP
                }
            };
        }

        public List<IBaseImage> GetPlugInImages()
        {
            return new List<IBaseImage>
            {
                new BaseImage
                {
                    Icon = Resources.rdp,
                    ImageId = ImageId_NodeRole_RDP
                }
            };
        }

        /// <summary>One entry: the installed RDP client's version and whether it offers network level authentication.</summary>
        public List<ComponentCheckData> ExecuteCheck()
        {
            ComponentCheckData checkData = new ComponentCheckData
            {
                Category = Resources.PlugIn_Name
            };
            try
            {
                string version = RdpClientControl.GetVersion();
                checkData.Result = RdpClientControl.SupportsNLA ? ComponentCheckResult.OK : ComponentCheckResult.Warning;
                checkData.Text = version + ": " + (RdpClientControl.SupportsNLA ? Resources.VersionCorrect_NLASupported : Resources.VersionCorrect_NLANotSupported);
            }
            catch (Exception)
            {
                checkData.Result = ComponentCheckResult.Error;
                checkData.Text = Resources.VersionError;
            }
            return new List<ComponentCheckData> { checkData };
        }

        public IClientControl GetClientControl(ConnectionProtocols protocol)
        {
            // Only RDP gets a control. Every other protocol yields null.
            if (protocol == ConnectionProtocols.RDP) return new RdpClientControl();

            return null;
        }
    
        /// <summary>On a connection folder: the import of .rdp files into it as new connections.</summary>
        public List<ButtonItem> GetExtensionMenuItemsForNode(IBaseItem baseItem, Control owner, IBaseItem linkItem)
        {
            List<ButtonItem> items = new List<ButtonItem>();
            if (baseItem.NodeTypeId != NodeTypeIds.FolderConnections)
                return items;
            ButtonItem import = new ButtonItem("buttonItemImportRdpFiles", UIResources.ImportWizard_Title + ": " + UIResources.ImportWizard_RDPTitle);
            import.Click += (sender, e) =>
            {
                using (ImportRdpDialog dialog = new ImportRdpDialog(baseItem.ItemId))
                {
                    if (dialog.ShowDialog(owner) == DialogResult.OK && DesktopAccessor.DesktopInterface != null)
                        DesktopAccessor.DesktopInterface.RefreshNodeChilds(baseItem);
                }
            };
            items.Add(import);
            return items;
        }
    }
}
