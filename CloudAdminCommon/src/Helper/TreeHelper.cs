using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using DevComponents.AdvTree;

namespace CloudAdminCommon.Helper
{
    /// <summary>Lookups in a navigation tree, whose nodes carry the item id in Tag.</summary>
    public static class TreeHelper
    {
        /// <summary>The first node (depth first) whose Tag is the id; null when there is none.</summary>
        public static Node GetNodeById(NodeCollection nodes, Guid id)
        {
            foreach (Node node in nodes)
            {
                if (node.Tag is Guid && (Guid)node.Tag == id)
                    return node;
                Node found = GetNodeById(node.Nodes, id);
                if (found != null)
                    return found;
            }
            return null;
        }

        /// <summary>Selects the item's node and scrolls it into view.</summary>
        public static void SelectNodeById(AdvTree tree, Guid id)
        {
            Node node = GetNodeById(tree.Nodes, id);
            if (node == null)
                return;
            tree.SelectedNode = node;
            node.EnsureVisible();
        }

        /// <summary>Adds the nodes of the listed ids to nodeList, in the tree's order.</summary>
        public static void GetNodeCollectionFromIdList(NodeCollection nodes, ref NodeCollection nodeList, List<Guid> ids)
        {
            if (nodeList == null)
                nodeList = new NodeCollection();
            foreach (Node node in nodes)
            {
                if (node.Tag is Guid && ids != null && ids.Contains((Guid)node.Tag))
                    nodeList.Add(node);
                GetNodeCollectionFromIdList(node.Nodes, ref nodeList, ids);
            }
        }

        /// <summary>Adds the ids of the node and all nodes below it to the list.</summary>
        public static List<Guid> GetNodeChildIds(Node node, List<Guid> ids)
        {
            if (ids == null)
                ids = new List<Guid>();
            if (node.Tag is Guid && !ids.Contains((Guid)node.Tag))
                ids.Add((Guid)node.Tag);
            foreach (Node child in node.Nodes)
                GetNodeChildIds(child, ids);
            return ids;
        }

        /// <summary>
        /// The items below the node (not the node's own), of the node type or of every type for
        /// Guid.Empty, added to the list.
        /// </summary>
        public static List<IBaseItem> GetNodeChildBaseItemsByType(Node node, List<IBaseItem> items, Guid nodeTypeId)
        {
            if (items == null)
                items = new List<IBaseItem>();
            foreach (Node child in node.Nodes)
            {
                if (child.Tag is Guid && !TreeBuilder.m_LinkedItems.ContainsKey((Guid)child.Tag))
                {
                    IBaseItem item = DataAccessor.BaseItemGet((Guid)child.Tag);
                    if (item != null && (nodeTypeId == Guid.Empty || item.NodeTypeId == nodeTypeId))
                        items.Add(item);
                }
                GetNodeChildBaseItemsByType(child, items, nodeTypeId);
            }
            return items;
        }

        /// <summary>
        /// Filters the node and its descendants by the search text (sets Visible) and tells whether
        /// the node stays visible: a node shows when the text is empty, when it matches, when an
        /// ancestor matched or when a descendant shows. A match is a case-insensitive part of the
        /// name, with extendedSearch also of the description, with useRegex a regular expression.
        /// Excluded folders and everything below them are hidden.
        /// </summary>
        public static bool CheckNodeVisibleBySearch(Node node, string searchText, bool extendedSearch, bool useRegex, ViewProperties view, List<Node> excludeFolders, bool includeFolder, bool parentMatches)
        {
            if (excludeFolders != null && excludeFolders.Contains(node))
            {
                node.Visible = false;
                return false;
            }
            bool matches = parentMatches || string.IsNullOrEmpty(searchText) || Matches(node, searchText, extendedSearch, useRegex);
            bool childVisible = false;
            foreach (Node child in node.Nodes)
            {
                child.Visible = CheckNodeVisibleBySearch(child, searchText, extendedSearch, useRegex, view, excludeFolders, false, matches && !string.IsNullOrEmpty(searchText));
                childVisible |= child.Visible;
            }
            return matches || childVisible;
        }

        private static bool Matches(Node node, string searchText, bool extendedSearch, bool useRegex)
        {
            List<string> texts = new List<string> { node.Text };
            if (extendedSearch && node.Tag is Guid)
            {
                IBaseItem item = DataAccessor.BaseItemGet((Guid)node.Tag);
                if (item != null && !string.IsNullOrEmpty(item.Description))
                    texts.Add(item.Description);
            }
            foreach (string text in texts)
            {
                if (string.IsNullOrEmpty(text))
                    continue;
                if (useRegex)
                {
                    try
                    {
                        if (Regex.IsMatch(text, searchText, RegexOptions.IgnoreCase))
                            return true;
                    }
                    catch (ArgumentException)
                    {
                        return false;
                    }
                }
                else if (text.IndexOf(searchText, StringComparison.CurrentCultureIgnoreCase) >= 0)
                    return true;
            }
            return false;
        }
    }
}
