using System;
using System.Collections.Generic;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using DevComponents.AdvTree;
using DevComponents.DotNetBar.Controls;

namespace CloudAdminCommon.Helper
{
    /// <summary>Fills a drop-down tree with the credentials: an empty entry (Guid.Empty) first, then the credential folders and credentials (Tag = item id).</summary>
    public static class ComboTreeHelper
    {
        public static void FillWithCredentials(ComboTree comboTree)
        {
            FillWithCredentials(comboTree, false);
        }

        /// <summary>expandAll opens every folder.</summary>
        public static void FillWithCredentials(ComboTree comboTree, bool expandAll)
        {
            comboTree.Nodes.Clear();
            comboTree.Nodes.Add(new Node { Text = string.Empty, Tag = Guid.Empty, DataKey = Guid.Empty });
            IBaseItem root = DataAccessor.GetRootItem(NodeTypeIds.FolderCredentials);
            if (root != null)
                AddChilds(comboTree.Nodes, root.ItemId, expandAll);
        }

        /// <summary>Selects the entry of the item, or the empty entry when it is not listed.</summary>
        public static void SetItem(ComboTree comboTree, Guid itemId)
        {
            Node node = TreeHelper.GetNodeById(comboTree.Nodes, itemId);
            comboTree.SelectedNode = node ?? (comboTree.Nodes.Count > 0 ? comboTree.Nodes[0] : null);
        }

        private static void AddChilds(NodeCollection nodes, Guid parentId, bool expandAll)
        {
            List<IBaseItem> childs = DataAccessor.BaseItemGetChilds(parentId);
            childs.Sort();
            foreach (IBaseItem child in childs)
            {
                if (child.NodeTypeId != NodeTypeIds.FolderCredentials && child.NodeTypeId != NodeTypeIds.Credential)
                    continue;
                Node node = new Node { Text = child.Text, Tag = child.ItemId, DataKey = child.ImageId, Image = ImagesAccessor.GetImage16(child.ImageId), Expanded = expandAll };
                nodes.Add(node);
                if (child.NodeTypeId == NodeTypeIds.FolderCredentials)
                    AddChilds(node.Nodes, child.ItemId, expandAll);
            }
        }
    }

    public static class DotNetBarHelper
    {
        /// <summary>Selects the entry of the item in the drop-down tree (the empty entry for an unknown id).</summary>
        public static void SelectItemInComboTree(Guid itemId, ComboTree comboTree)
        {
            ComboTreeHelper.SetItem(comboTree, itemId);
        }
    }
}
