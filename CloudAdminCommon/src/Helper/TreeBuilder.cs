using System;
using System.Collections.Generic;
using System.Text;
using CloudAdminAPI.Access;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CommonHelper.Helper;
using DevComponents.AdvTree;
using DevComponents.DotNetBar;

namespace CloudAdminCommon.Helper
{
    /// <summary>
    /// Builds the navigation tree from the items: a node per item (Tag the item id, DataKey the
    /// image id shown, the item knows its node), children ordered by sequence and name, or by
    /// name below a folder that sorts. A favorite shows the name and image of the item it points
    /// to. A folder link shows the linked folder's content as copies, whose nodes get ids of
    /// their own, kept in m_LinkedItems (node id to item id).
    /// </summary>
    public static class TreeBuilder
    {
        public static Dictionary<Guid, Guid> m_LinkedItems = new Dictionary<Guid, Guid>();
        private static readonly Dictionary<Guid, Node> m_LinkedNodes = new Dictionary<Guid, Node>();
        // An item knows its node in the navigation tree; other trees showing it (layouts/views) leave that alone.
        private static bool m_AssignNodes = true;

        /// <summary>Ids of the nodes to open while building (null: only the top level opens).</summary>
        public static List<Guid> ExpandedNodes { get; set; }

        /// <summary>The node to select after building the top level.</summary>
        public static Guid SelectedNodeId { get; set; }

        /// <summary>The ids of the open nodes, added to the list.</summary>
        public static List<Guid> ExpandedNodesGet(NodeCollection nodes, List<Guid> expanded = null)
        {
            if (expanded == null)
                expanded = new List<Guid>();
            foreach (Node node in nodes)
            {
                if (node.Expanded && node.Tag is Guid && !expanded.Contains((Guid)node.Tag))
                    expanded.Add((Guid)node.Tag);
                ExpandedNodesGet(node.Nodes, expanded);
            }
            return expanded;
        }

        /// <summary>
        /// Adds a node (with its subtree) per item, below parentNode or at the tree's top; linked
        /// creates the nodes as copies with ids of their own. At the top, SelectedNodeId is selected.
        /// </summary>
        public static void CreateRootNodes(List<IBaseItem> items, AdvTree tree, Node parentNode, int imageSize, bool linked)
        {
            NodeCollection nodes = parentNode == null ? tree.Nodes : parentNode.Nodes;
            m_AssignNodes = tree == null || DesktopAccessor.DesktopInterface == null || tree == DesktopAccessor.DesktopInterface.NavigationTree;
            foreach (IBaseItem item in items)
            {
                Node node = CreateNode(item, imageSize, linked, 0);
                if (parentNode == null && ExpandedNodes == null)
                    node.Expanded = true;
                nodes.Add(node);
            }
            m_AssignNodes = true;
            if (parentNode == null && SelectedNodeId != Guid.Empty)
            {
                Node selected = TreeHelper.GetNodeById(tree.Nodes, SelectedNodeId);
                if (selected != null)
                {
                    tree.SelectedNode = selected;
                    selected.EnsureVisible();
                }
            }
        }

        /// <summary>A node for the item with its subtree; the item knows the node, the tooltip is set.</summary>
        public static Node CreateNodeFromBaseItem(IBaseItem baseItem, SuperTooltip superTooltip, int imageSize)
        {
            Node node = CreateNode(baseItem, imageSize, false, 0);
            SetTooltip(node, baseItem, superTooltip);
            return node;
        }

        /// <summary>Shows the item's current name and image on its node.</summary>
        public static void RefreshNode(IBaseItem baseItem, SuperTooltip superTooltip)
        {
            Node node = baseItem == null ? null : baseItem.GetAssignedNode();
            if (node == null)
                return;
            SetNodeView(node, baseItem, ImageSizeOf(node));
            SetTooltip(node, baseItem, superTooltip);
        }

        /// <summary>Refreshes the favorites pointing to the item and the copies of it below folder links.</summary>
        public static void CheckLinkedObjectsForRefresh(IBaseItem baseItem, SuperTooltip superTooltip, int imageSize)
        {
            foreach (IBaseItem link in DataAccessor.SearchFavoritesItem(baseItem.ItemId))
            {
                Node node = link.GetAssignedNode();
                if (node != null)
                    SetNodeView(node, link, imageSize);
            }
            foreach (KeyValuePair<Guid, Guid> linked in m_LinkedItems)
            {
                Node node;
                if (linked.Value == baseItem.ItemId && m_LinkedNodes.TryGetValue(linked.Key, out node))
                    SetNodeView(node, baseItem, imageSize);
            }
        }

        /// <summary>Rebuilds the children of the item's node (every node showing it), keeping which ones are open.</summary>
        public static void RefreshNodeChilds(NodeCollection nodes, IBaseItem baseItem, SuperTooltip superTooltip, int imageSize)
        {
            if (baseItem == null)
                return;
            List<Guid> expandedBefore = ExpandedNodes;
            foreach (Node node in FindNodes(nodes, baseItem.ItemId, new List<Node>()))
            {
                ExpandedNodes = ExpandedNodesGet(node.Nodes);
                bool linked = node.Tag is Guid && m_LinkedItems.ContainsKey((Guid)node.Tag);
                node.Nodes.Clear();
                IBaseItem shown = linked ? baseItem : DataAccessor.BaseItemGet(baseItem.ItemId) ?? baseItem;
                if (!linked)
                    shown.SetAssignedNode(node);
                SetNodeView(node, shown, imageSize);
                SetTooltip(node, shown, superTooltip);
                AddChildNodes(node, shown, imageSize, linked, 0);
            }
            ExpandedNodes = expandedBefore;
        }

        /// <summary>Sets the tooltip of every node below (run in the background after building the tree).</summary>
        public static void CreateTooltips(NodeCollection nodes, SuperTooltip superTooltip)
        {
            foreach (Node node in nodes)
            {
                if (node.Tag is Guid)
                {
                    Guid id = (Guid)node.Tag;
                    if (m_LinkedItems.ContainsKey(id))
                        id = m_LinkedItems[id];
                    IBaseItem item = DataAccessor.BaseItemGet(id);
                    if (item != null)
                        SetTooltip(node, item, superTooltip);
                }
                CreateTooltips(node.Nodes, superTooltip);
            }
        }

        /// <summary>The tooltip text of an item: its description, for a connection also the host.</summary>
        public static string GetToolTipText(IBaseItem item)
        {
            StringBuilder text = new StringBuilder();
            if (item.NodeTypeId == NodeTypeIds.Connection)
            {
                ConnectionProperties props = (ConnectionProperties)SerializerFunctions.GetObjectFromXmlString(typeof(ConnectionProperties),
                    DataAccessor.PropertiesGet(item.ItemId, item.NodeTypeId, NodeRolePropertyIds.ConnectionProperties));
                if (props != null && !string.IsNullOrEmpty(props.Destination))
                    text.AppendLine(props.Destination);
            }
            if (!string.IsNullOrEmpty(item.Description))
                text.Append(item.Description);
            return text.ToString().Trim();
        }

        private static void SetTooltip(Node node, IBaseItem item, SuperTooltip superTooltip)
        {
            if (superTooltip == null)
                return;
            string text = GetToolTipText(item);
            if (text.Length > 0)
                superTooltip.SetSuperTooltip(node, new SuperTooltipInfo(item.Text, string.Empty, text, null, null, eTooltipColor.Yellow));
        }

        private static Node CreateNode(IBaseItem item, int imageSize, bool linked, int depth)
        {
            Node node = new Node();
            if (linked)
            {
                Guid nodeId = Guid.NewGuid();
                m_LinkedItems[nodeId] = item.ItemId;
                m_LinkedNodes[nodeId] = node;
                node.Tag = nodeId;
            }
            else
            {
                node.Tag = item.ItemId;
                if (m_AssignNodes)
                    item.SetAssignedNode(node);
            }
            SetNodeView(node, item, imageSize);
            if (ExpandedNodes != null && ExpandedNodes.Contains((Guid)node.Tag))
                node.Expanded = true;
            AddChildNodes(node, item, imageSize, linked, depth);
            return node;
        }

        private static void AddChildNodes(Node node, IBaseItem item, int imageSize, bool linked, int depth)
        {
            // A folder link shows the linked folder's content; the depth stops links that lead in a circle.
            Guid contentId = item.ItemId;
            if (item.NodeTypeId == NodeTypeIds.FolderLink)
            {
                IBaseItem target = LinkTarget(item);
                if (target == null || depth > 16)
                    return;
                contentId = target.ItemId;
                linked = true;
                depth++;
            }
            else if (item.NodeTypeId == NodeTypeIds.FavoritesLink)
                return;
            foreach (IBaseItem child in GetSortedChilds(contentId))
                node.Nodes.Add(CreateNode(child, imageSize, linked, depth));
        }

        private static List<IBaseItem> GetSortedChilds(Guid itemId)
        {
            List<IBaseItem> childs = DataAccessor.BaseItemGetChilds(itemId);
            IBaseItem parent = DataAccessor.BaseItemGet(itemId);
            if (parent != null && parent.Sort)
                childs.Sort((a, b) => string.Compare(a.Text, b.Text, StringComparison.CurrentCultureIgnoreCase));
            else
                childs.Sort((a, b) => ((IComparable)a).CompareTo(b));
            return childs;
        }

        /// <summary>A favorite or folder link shows its target's name and image; without a target it shows as deleted.</summary>
        private static void SetNodeView(Node node, IBaseItem item, int imageSize)
        {
            IBaseItem shown = item;
            Guid imageId = item.ImageId;
            if (item.NodeTypeId == NodeTypeIds.FavoritesLink || item.NodeTypeId == NodeTypeIds.FolderLink)
            {
                IBaseItem target = LinkTarget(item);
                shown = target ?? item;
                imageId = target == null ? ImageIds.Deleted : item.NodeTypeId == NodeTypeIds.FolderLink ? ImagesAccessor.ID_IMAGE_FOLDER_LINK : target.ImageId;
            }
            if (imageId == Guid.Empty || ImagesAccessor.GetImage16(imageId) == null)
            {
                INodeType nodeType = NodeTypesAccessor.GetNodeType(shown.NodeTypeId);
                if (nodeType != null && (imageId == Guid.Empty || ImagesAccessor.GetImage16(nodeType.ImageId) != null))
                    imageId = nodeType.ImageId;
            }
            node.Text = string.IsNullOrEmpty(item.Text) || item.NodeTypeId == NodeTypeIds.FavoritesLink ? shown.Text : item.Text;
            node.DataKey = imageId;
            node.Image = imageSize == 24 ? ImagesAccessor.GetImage24(imageId) : ImagesAccessor.GetImage16(imageId);
        }

        private static IBaseItem LinkTarget(IBaseItem link)
        {
            Guid targetId;
            return Guid.TryParse(link.ExternalId, out targetId) ? DataAccessor.BaseItemGet(targetId) : null;
        }

        private static int ImageSizeOf(Node node)
        {
            return node.Image != null && node.Image.Width >= 24 ? 24 : 16;
        }

        private static List<Node> FindNodes(NodeCollection nodes, Guid itemId, List<Node> found)
        {
            foreach (Node node in nodes)
            {
                if (node.Tag is Guid)
                {
                    Guid id = (Guid)node.Tag;
                    if (id == itemId || (m_LinkedItems.ContainsKey(id) && m_LinkedItems[id] == itemId))
                        found.Add(node);
                }
                FindNodes(node.Nodes, itemId, found);
            }
            return found;
        }
    }

    /// <summary>A tooltip built for a tree node.</summary>
    public class ToolTipArguments
    {
        public IBaseItem BaseItem { get; set; }
        public string ToolTipText { get; set; }
    }
}
