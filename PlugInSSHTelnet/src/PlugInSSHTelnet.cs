/*
 * Adds SSH and Telnet connections to the host application by answering its queries for property
 * pages, roles, images, client controls and context-menu items. These answers are linked by shared
 * identifiers: each property page names the role it belongs to, and each role names its image, so
 * the ids must stay consistent across the methods. Every call builds fresh objects. The menu code
 * reads the connection tree through DataAccessor and StandardItemHelper each time it is asked.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Helper;
using CloudAdminCommon.Interfaces;
using DevComponents.DotNetBar;
using PlugInSSHTelnet.Controls;
using PlugInSSHTelnet.DataObjects;
using PlugInSSHTelnet.Helper;
using PlugInSSHTelnet.Properties;

namespace PlugInSSHTelnet
{
    /// <summary>
    /// SSH and Telnet connections through PuTTY: their roles, property pages, images and client
    /// control, and the tree menu that restarts or shuts down Linux hosts over SSH.
    /// </summary>
    public class PlugInSSHTelnet : IPlugIn,
        IPlugInNodeRoleProperties,
        IPlugInNodeRoles,
        IPlugInImages,
        IPlugInConnectionControl,
        IPlugInExtensionMenu
    {
        public string GetPlugInName { get { return Resources.PlugIn_Name; } }

        public List<INodeRoleProperties> GetPlugInNodeRoleProperties()
        {
            return new List<INodeRoleProperties>
            {
                new NodeRoleProperties
                {
                    // The pages apply to connection folders as well as to single connections.
                    // PropertyDataObject supplies the default values, here a new
                    // SSHConnectionProperties with port "22". PropertyControlFullname is a plain
                    // string, so renaming or moving the control class does not update it.
                    NodeTypeIdList = new List<Guid> { NodeTypeIds.FolderConnections, NodeTypeIds.Connection },
                    RolePropertiesId = SshTelnetIds.Properties_SSH_Connection,
                    PropertyControlFullname = "PlugInSSHTelnet.Controls.SSHConnectionPropertiesControl",
                    PropertyDataObject = new SSHConnectionProperties(),
                    Text = Resources.NodeRoleProperties_SSH_Connection_Text,
                    NodeRoleId = SshTelnetIds.NodeRole_SSH
                },
                new NodeRoleProperties
                {
                    NodeTypeIdList = new List<Guid> { NodeTypeIds.FolderConnections, NodeTypeIds.Connection },
                    RolePropertiesId = SshTelnetIds.Properties_Telnet_Connection,
                    PropertyControlFullname = "PlugInSSHTelnet.Controls.TelnetConnectionPropertiesControl",
                    PropertyDataObject = new TelnetConnectionProperties(),
                    Text = Resources.NodeRoleProperties_Telnet_Connection_Text,
                    NodeRoleId = SshTelnetIds.NodeRole_Telnet
                }
            };
        }

        public List<INodeRole> GetPlugInNodeRoles()
        {
            return new List<INodeRole>
            {
                new NodeRole
                {
                    // These role ids must match the NodeRoleId values of the property pages, and
                    // each ImageId must match an image returned by GetPlugInImages.
                    NodeRoleId = SshTelnetIds.NodeRole_SSH,
                    NodeRoleGroupId = NodeRoleGroupIds.RemoteAccess,
                    Text = Resources.NodeRole_SSH_Text,
                    ImageId = SshTelnetIds.Image_SSH
                },
                new NodeRole
                {
                    NodeRoleId = SshTelnetIds.NodeRole_Telnet,
                    NodeRoleGroupId = NodeRoleGroupIds.RemoteAccess,
                    Text = Resources.NodeRole_Telnet_Text,
                    ImageId = SshTelnetIds.Image_Telnet
                }
            };
        }

        public List<IBaseImage> GetPlugInImages()
        {
            return new List<IBaseImage>
            {
                new BaseImage { Icon = Resources.ssh, ImageId = SshTelnetIds.Image_SSH },
                new BaseImage { Icon = Resources.telnet, ImageId = SshTelnetIds.Image_Telnet }
            };
        }

        public IClientControl GetClientControl(ConnectionProtocols protocol)
        {
            // Any other protocol yields null.
            if (protocol == ConnectionProtocols.SSH || protocol == ConnectionProtocols.Telnet)
                return new PuttyClientControl(protocol);
            return null;
        }

        /// <summary>
        /// "Manage SSH server" with restart and shutdown, for an SSH connection (or the selected
        /// ones, when several tree nodes are selected) and for a folder holding SSH connections.
        /// </summary>
        public List<ButtonItem> GetExtensionMenuItemsForNode(IBaseItem baseItem, Control control, IBaseItem linkItem)
        {
            List<ButtonItem> items = new List<ButtonItem>();
            List<Guid> ids;
            // Only a folder node sets this flag, which is passed on unchanged to the shutdown and
            // restart helper.
            bool allInFolders = baseItem.NodeTypeId == NodeTypeIds.FolderConnections;
            if (allInFolders)
                ids = GetSshConnections(baseItem.ItemId);
            else if (baseItem.NodeTypeId == NodeTypeIds.Connection && IsSsh(baseItem.ItemId))
            {
                ids = new List<Guid> { baseItem.ItemId };
                DevComponents.AdvTree.AdvTree tree = control as DevComponents.AdvTree.AdvTree;
                // When several tree nodes are selected, the list is replaced by the selected SSH
                // connections. Nodes whose Tag is not a Guid, or whose connection is not SSH, are
                // dropped. The right-clicked node counts only if it is part of the selection.
                if (tree != null && tree.SelectedNodes.Count > 1)
                    ids = tree.SelectedNodes.Cast<DevComponents.AdvTree.Node>().Where(n => n.Tag is Guid && IsSsh((Guid)n.Tag)).Select(n => (Guid)n.Tag).ToList();
            }
            else
                return items;
            // No menu is added when nothing qualifies, for example a folder whose subtree holds
            // only Telnet connections, or a selection without any SSH connection.
            if (ids.Count == 0)
                return items;

            ButtonItem restart = new ButtonItem("buttonItemLinuxRestart", Resources.MenuItem_LinuxRestart);
            // Both lambdas capture the id list built here, so a click acts on the nodes as they
            // were when the menu was built; the last argument picks restart (true) or shutdown
            // (false).
            restart.Click += (sender, e) => LinuxShutdownRestartHelper.OnShutdownOrRestartServerLinux(ids, allInFolders, true);
            ButtonItem shutdown = new ButtonItem("buttonItemLinuxShutdown", Resources.MenuItem_LinuxShutdown);
            shutdown.Click += (sender, e) => LinuxShutdownRestartHelper.OnShutdownOrRestartServerLinux(ids, allInFolders, false);
            ButtonItem administration = new ButtonItem("buttonItemLinuxAdministration", Resources.MenuItem_LinuxAdministration);
            administration.Image = Resources.Ssh16;
            administration.SubItems.Add(restart);
            administration.SubItems.Add(shutdown);
            items.Add(administration);
            return items;
        }

        private static bool IsSsh(Guid itemId)
        {
            ConnectionParameter connection = StandardItemHelper.GetConnection(itemId);
            // An item for which no connection data is found counts as not SSH.
            return connection != null && connection.Protocol == ConnectionProtocols.SSH;
        }

        /// <summary>The SSH connections in the folder and its subfolders.</summary>
        private static List<Guid> GetSshConnections(Guid folderId)
        {
            List<Guid> ids = new List<Guid>();
            // The walk is depth-first: connections of a subfolder are added at that folder's place
            // among its siblings, and children that are neither folders nor connections are
            // ignored.
            foreach (IBaseItem child in DataAccessor.BaseItemGetChilds(folderId))
            {
                if (child.NodeTypeId == NodeTypeIds.FolderConnections)
                    ids.AddRange(GetSshConnections(child.ItemId));
                else if (child.NodeTypeId == NodeTypeIds.Connection && IsSsh(child.ItemId))
                    ids.Add(child.ItemId);
            }
            return ids;
        }
    }
}
