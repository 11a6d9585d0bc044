using System;
using System.Collections.Generic;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Roles;

namespace CloudAdminCommon.Access
{
    /// <summary>
    /// The roles: the program's own (General: the item's own pages, shown under the node type's
    /// name; UserSettings: the settings pages) and those the plug-ins bring.
    /// </summary>
    public static class NodeRolesAccessor
    {
        private static readonly List<INodeRole> m_NodeRoles = new List<INodeRole>
        {
            new NodeRole { NodeRoleId = NodeRoleIds.General, Text = string.Empty, NotForQuickConnect = true },
            new NodeRole { NodeRoleId = NodeRoleIds.UserSettings, Text = "User settings", NotForQuickConnect = true }
        };

        /// <summary>The role, or null for an unknown id.</summary>
        public static INodeRole GetNodeRole(Guid nodeRoleId)
        {
            lock (m_NodeRoles)
                return m_NodeRoles.Find(cp => cp.NodeRoleId == nodeRoleId);
        }

        public static List<INodeRole> GetNodeRoles()
        {
            lock (m_NodeRoles)
                return new List<INodeRole>(m_NodeRoles);
        }

        /// <summary>Adds roles of a plug-in; a role id already known keeps its first definition.</summary>
        public static void AddNodeRoles(List<INodeRole> roles)
        {
            if (roles == null)
                return;
            lock (m_NodeRoles)
            {
                foreach (INodeRole role in roles)
                {
                    if (role != null && !m_NodeRoles.Exists(cp => cp.NodeRoleId == role.NodeRoleId))
                        m_NodeRoles.Add(role);
                }
            }
        }
    }

    /// <summary>
    /// The property pages per node type: the program's own pages of the General role (name and
    /// description, roles, security, and the data of connections, credentials, applications and
    /// folders) and those the plug-ins bring. Every call gives new page descriptions with pages
    /// of their own, so a closed dialog's pages are never shown again.
    /// </summary>
    public static class NodeRolePropertiesAccessor
    {
        private static readonly List<INodeRoleProperties> m_NodeRoleProperties = CreateOwnProperties();

        /// <summary>The pages of the node type, in the order they were registered.</summary>
        public static List<INodeRoleProperties> GetNodeTypeProperties(Guid nodeTypeId)
        {
            List<INodeRoleProperties> result = new List<INodeRoleProperties>();
            lock (m_NodeRoleProperties)
            {
                foreach (INodeRoleProperties role in m_NodeRoleProperties)
                {
                    if (role.NodeTypeIdList != null && role.NodeTypeIdList.Contains(nodeTypeId))
                        result.Add((INodeRoleProperties)role.Clone());
                }
            }
            return result;
        }

        /// <summary>The pages of one role for the node type.</summary>
        public static IEnumerable<INodeRoleProperties> GetNodeRoleProperties(Guid nodeTypeId, Guid nodeRoleId)
        {
            return GetNodeTypeProperties(nodeTypeId).FindAll(cp => cp.NodeRoleId == nodeRoleId);
        }

        /// <summary>The type of the data stored under the property id, or null.</summary>
        public static Type GetPropertyDataType(Guid rolePropertiesId)
        {
            lock (m_NodeRoleProperties)
            {
                INodeRoleProperties role = m_NodeRoleProperties.Find(cp => cp.RolePropertiesId == rolePropertiesId);
                return role == null ? null : role.PropertyDataType;
            }
        }

        /// <summary>The item, roles and security pages: their data is no property set of the item.</summary>
        public static bool IsDialogManaged(Guid rolePropertiesId)
        {
            return rolePropertiesId == NodeRolePropertyIds.BaseProperties || rolePropertiesId == NodeRolePropertyIds.BaseRoles || rolePropertiesId == NodeRolePropertyIds.BaseSecurity;
        }

        /// <summary>Adds the pages of a plug-in (or of another part of the program).</summary>
        public static void AddNodeRoleProperties(List<INodeRoleProperties> properties)
        {
            if (properties == null)
                return;
            lock (m_NodeRoleProperties)
            {
                foreach (INodeRoleProperties role in properties)
                {
                    if (role != null)
                        m_NodeRoleProperties.Add(role);
                }
            }
        }

        private static List<INodeRoleProperties> CreateOwnProperties()
        {
            Guid[] stored = { NodeTypeIds.FolderConnections, NodeTypeIds.Connection, NodeTypeIds.FolderCredentials, NodeTypeIds.Credential, NodeTypeIds.FolderApplications, NodeTypeIds.Application };
            List<Guid> all = new List<Guid>(stored) { NodeTypeIds.FolderFavorites, NodeTypeIds.FavoritesLink, NodeTypeIds.FolderLink, NodeTypeIds.Settings };
            List<INodeRoleProperties> list = new List<INodeRoleProperties>
            {
                Page(NodeRolePropertyIds.BaseProperties, "General", typeof(BaseProperties), new BaseItem(), PropertiesAllowedUsageTypes.No, all),
                Page(NodeRolePropertyIds.BaseRoles, "Roles", typeof(BaseRoles), new List<Guid>(), PropertiesAllowedUsageTypes.DefaultInherited,
                    new List<Guid> { NodeTypeIds.FolderConnections, NodeTypeIds.Connection, NodeTypeIds.FolderCredentials, NodeTypeIds.Settings }),
                Page(NodeRolePropertyIds.BaseSecurity, "Security", typeof(BaseSecurity), new List<CloudAdminAPI.Security.SecurityGroupAssignments>(), PropertiesAllowedUsageTypes.DefaultInherited, new List<Guid>(stored)),
                Page(NodeRolePropertyIds.ConnectionProperties, "Connection", typeof(GenericPropertiesControl), new ConnectionProperties(), PropertiesAllowedUsageTypes.No,
                    new List<Guid> { NodeTypeIds.Connection }),
                Page(NodeRolePropertyIds.BaseDisplay, "Display", typeof(GenericPropertiesControl), new DisplayProperties(), PropertiesAllowedUsageTypes.All,
                    new List<Guid> { NodeTypeIds.FolderConnections, NodeTypeIds.Connection }),
                Page(NodeRolePropertyIds.CredAssignment, "Credentials", typeof(GenericPropertiesControl), new AssignedCredentialsProperties(), PropertiesAllowedUsageTypes.All,
                    new List<Guid> { NodeTypeIds.FolderConnections, NodeTypeIds.Connection, NodeTypeIds.FolderApplications, NodeTypeIds.Application }),
                Page(NodeRolePropertyIds.FolderConnection, "New connections", typeof(GenericPropertiesControl), new FolderConnectionProperties(), PropertiesAllowedUsageTypes.No,
                    new List<Guid> { NodeTypeIds.FolderConnections }),
                Page(NodeRolePropertyIds.CredentialProperties, "Credentials", typeof(GenericPropertiesControl), new CredentialsProperties(), PropertiesAllowedUsageTypes.No,
                    new List<Guid> { NodeTypeIds.Credential }),
                Page(NodeRolePropertyIds.ExtAppProperties, "Application", typeof(GenericPropertiesControl), new ExtAppProperties(), PropertiesAllowedUsageTypes.No,
                    new List<Guid> { NodeTypeIds.Application })
            };
            list.AddRange(ConfigDataAccessor.SettingsPages());
            return list;
        }

        internal static NodeRoleProperties Page(Guid id, string text, Type control, object data, PropertiesAllowedUsageTypes usage, List<Guid> nodeTypes)
        {
            return new NodeRoleProperties
            {
                RolePropertiesId = id,
                NodeRoleId = NodeRoleIds.General,
                NodeTypeIdList = nodeTypes,
                Text = text,
                PropertyControlFullname = control.FullName,
                PropertyDataObject = data,
                AllowedUsageType = usage,
                ShowAlways = true
            };
        }
    }
}
