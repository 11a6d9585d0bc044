/*
 * Builds a fixed table of node types once, when the class is first used, and answers lookups by
 * id. Each entry holds its display text, its image id and the relations naming the node types it
 * may hold. The dictionary is filled in the static initializer and never changed afterwards.
 * GetNodeTypes returns a new list each time, but the INodeType objects in it are the shared
 * entries.
 */
using System;
using System.Collections.Generic;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;

namespace CloudAdminCommon.Access
{
    /// <summary>
    /// The kinds of tree items and what each may hold: folders hold their own kind and their
    /// items; a favorites folder holds favorites folders, and links (made by dropping items on
    /// it, not by the New menu). Items, links, sessions and the settings hold nothing.
    /// </summary>
    public static class NodeTypesAccessor
    {
        /// <summary>
        /// Dictionary.Add throws on a repeated id, so a duplicate in CreateNodeTypes makes the
        /// class's type initializer fail on first use.
        /// </summary>
        private static readonly Dictionary<Guid, INodeType> m_NodeTypes = CreateNodeTypes();

        /// <summary>The node type, or null for an unknown id.</summary>
        public static INodeType GetNodeType(Guid nodeTypeId)
        {
            INodeType nodeType;
            // An unknown id gives null rather than a KeyNotFoundException.
            return m_NodeTypes.TryGetValue(nodeTypeId, out nodeType) ? nodeType : null;
        }

        public static List<INodeType> GetNodeTypes()
        {
            // The list follows the dictionary's enumeration order, which Dictionary does not
            // guarantee.
            return new List<INodeType>(m_NodeTypes.Values);
        }

        private static Dictionary<Guid, INodeType> CreateNodeTypes()
        {
            Dictionary<Guid, INodeType> types = new Dictionary<Guid, INodeType>();
            // Each folder type lists itself as a child, so folders nest: a connections folder
            // holds connections folders and connections.
            Add(types, NodeTypeIds.FolderConnections, "Folder", ImagesAccessor.ID_IMAGE_CONNECTIONS_ROOT,
                new NodeRelation(NodeTypeIds.FolderConnections), new NodeRelation(NodeTypeIds.Connection));
            Add(types, NodeTypeIds.Connection, "Connection", ImageIds.Connection);
            Add(types, NodeTypeIds.FolderCredentials, "Folder", ImagesAccessor.ID_IMAGE_CREDENTIALS_ROOT,
                new NodeRelation(NodeTypeIds.FolderCredentials), new NodeRelation(NodeTypeIds.Credential));
            Add(types, NodeTypeIds.Credential, "Credentials", ImagesAccessor.ID_IMAGE_CREDENTIAL);
            Add(types, NodeTypeIds.FolderApplications, "Folder", ImagesAccessor.ID_IMAGE_APPLICATIONS_ROOT,
                new NodeRelation(NodeTypeIds.FolderApplications), new NodeRelation(NodeTypeIds.Application));
            Add(types, NodeTypeIds.Application, "Application", ImagesAccessor.ID_IMAGE_APPLICATION);
            // Only this folder passes the extra true argument, and only on the relations to the
            // two link types.
            Add(types, NodeTypeIds.FolderFavorites, "Favorites folder", ImagesAccessor.ID_IMAGE_FAVORITES_ROOT,
                new NodeRelation(NodeTypeIds.FolderFavorites), new NodeRelation(NodeTypeIds.FavoritesLink, true), new NodeRelation(NodeTypeIds.FolderLink, true));
            Add(types, NodeTypeIds.FavoritesLink, "Favorite", ImagesAccessor.ID_IMAGE_FAVORITES_LINK);
            Add(types, NodeTypeIds.FolderLink, "Folder link", ImagesAccessor.ID_IMAGE_FOLDER_LINK);
            Add(types, NodeTypeIds.Session, "Sessions", ImageIds.Session);
            Add(types, NodeTypeIds.Settings, "Settings", ImagesAccessor.ID_IMAGE_SETTINGS);
            return types;
        }

        /// <summary>
        /// With no relations passed, childs is an empty array, so Childs becomes an empty list,
        /// never null.
        /// </summary>
        private static void Add(Dictionary<Guid, INodeType> types, Guid id, string text, Guid imageId, params NodeRelation[] childs)
        {
            types.Add(id, new NodeType { NodeTypeId = id, Text = text, ImageId = imageId, Childs = new List<INodeRelation>(childs) });
        }
    }
}
