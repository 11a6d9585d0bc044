/*
 * Registers VNC with the host. It adds one role in the remote access group with its own image, one
 * property set of VNCConnectionProperties on connection folders and connections, and
 * VncClientControl as the client for the VNC protocol. The ids tie these pieces together: the role
 * points to the image through ImageId, and the property set points to the role through NodeRoleId.
 */
using System;
using System.Collections.Generic;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Interfaces;
using PlugInVNC.Controls;
using PlugInVNC.DataObjects;
using PlugInVNC.Properties;

namespace PlugInVNC
{
    /// <summary>
    /// VNC connections: the role, its property page and image, and the viewer as client control.
    /// </summary>
    public class PlugInVNC : IPlugIn,
        IPlugInNodeRoleProperties,
        IPlugInNodeRoles,
        IPlugInImages,
        IPlugInConnectionControl
    {
        /// <summary>Ids of the VNC role, its property set and image; no other part names them.</summary>
        public static readonly Guid NodeRole_VNC = new Guid("60678258-97EA-4149-81CE-9CA6647AC58C");
        public static readonly Guid Properties_VNC_Connection = new Guid("99357AFD-1032-43D2-83A2-78C22CFDA63A");
        public static readonly Guid Image_VNC = new Guid("E9A0BDEE-3F84-4B2E-970A-AEAE665BD884");

        public string GetPlugInName { get { return Resources.PlugIn_Name; } }

        public List<INodeRoleProperties> GetPlugInNodeRoleProperties()
        {
            return new List<INodeRoleProperties>
            {
                new NodeRoleProperties
                {
                    // The same page and data object apply to connection folders and to single
                    // connections, so VNC settings can be set on either.
                    NodeTypeIdList = new List<Guid> { NodeTypeIds.FolderConnections, NodeTypeIds.Connection },
                    RolePropertiesId = Properties_VNC_Connection,
                    PropertyControlFullname = "PlugInVNC.Controls.ConnectionPropertiesControl",
                    PropertyDataObject = new VNCConnectionProperties(),
                    Text = Resources.NodeRoleProperties_VNC_Connection_Text,
                    NodeRoleId = NodeRole_VNC
                }
            };
        }

        public List<INodeRole> GetPlugInNodeRoles()
        {
            return new List<INodeRole>
            {
                new NodeRole
                {
                    // The role is grouped with the other remote access roles, and its ImageId must
                    // match the id GetPlugInImages gives the icon.
                    NodeRoleId = NodeRole_VNC,
                    NodeRoleGroupId = NodeRoleGroupIds.RemoteAccess,
                    Text = Resources.NodeRole_VNC_Text,
                    ImageId = Image_VNC
                }
            };
        }

        /// <summary>
        /// The icon is registered under Image_VNC so that the role's ImageId resolves to it.
        /// </summary>
        public List<IBaseImage> GetPlugInImages()
        {
            return new List<IBaseImage> { new BaseImage { Icon = CloudAdminResources.Icons.vnc, ImageId = Image_VNC } };
        }

        /// <summary>
        /// Returns a new viewer control for each VNC connection and null for any other protocol.
        /// </summary>
        public IClientControl GetClientControl(ConnectionProtocols protocol)
        {
            if (protocol == ConnectionProtocols.VNC)
                return new VncClientControl();
            return null;
        }
    }
}
