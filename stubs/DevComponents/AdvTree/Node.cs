// Stand-in for DevComponents DotNetBar: AdvTree node model (Node, Cell, collections, columns, event arguments).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using DevComponents.DotNetBar;

namespace DevComponents.AdvTree
{
    /// <summary>A tree node: its first cell holds the node text, further cells fill the columns.</summary>
    public class Node
    {
        bool m_Expanded, m_Visible = true;
        CheckState m_CheckState;
        Image m_Image;
        int m_ImageIndex = -1;

        public Node()
        {
            Cells = new CellCollection(this);
            Cells.Add(new Cell());
            Nodes = new NodeCollection(this, null);
        }

        public CellCollection Cells { get; }
        public NodeCollection Nodes { get; }
        public Node Parent { get; internal set; }
        internal NodeCollection Owner { get; set; }
        public string Name { get; set; }
        public object Tag { get; set; }
        public object DataKey { get; set; }
        public ElementStyle Style { get; set; }
        public Cell SelectedCell { get; internal set; }
        /// <summary>Shown when the mouse rests on the node (set through SuperTooltip).</summary>
        internal string Tooltip { get; set; }
        public bool IsEditing => TreeControl != null && TreeControl.EditingNode == this;
        /// <summary>A click on the check box also passes through the indeterminate state.</summary>
        public bool CheckBoxThreeState { get; set; }
        public bool CheckBoxVisible { get => Cells[0].CheckBoxVisible; set { Cells[0].CheckBoxVisible = value; Changed(); } }

        public string Text { get => Cells[0].Text; set => Cells[0].Text = value; }

        public Image Image { get => m_Image; set { m_Image = value; Changed(); } }
        public int ImageIndex { get => m_ImageIndex; set { m_ImageIndex = value; Changed(); } }

        public bool Expanded
        {
            get => m_Expanded;
            set { if (m_Expanded != value) { m_Expanded = value; Changed(); } }
        }

        public bool Visible { get => m_Visible; set { m_Visible = value; Changed(); } }

        /// <summary>True when the node and all its parents are visible.</summary>
        public bool IsVisible => m_Visible && (Parent == null || Parent.IsVisible);

        public bool Checked { get => CheckState == CheckState.Checked; set => CheckState = value ? CheckState.Checked : CheckState.Unchecked; }

        public CheckState CheckState
        {
            get => m_CheckState;
            set
            {
                if (m_CheckState == value) return;
                m_CheckState = value;
                Changed();
                TreeControl?.RaiseAfterCheck(Cells[0]);
            }
        }

        public bool Selected
        {
            get => TreeControl != null && TreeControl.SelectedNodes.Contains(this);
            set
            {
                AdvTree tree = TreeControl;
                if (tree == null) return;
                if (value) tree.SelectNode(this, eTreeAction.Code, tree.MultiSelect && tree.SelectedNodes.Count > 0);
                else tree.DeselectNode(this);
            }
        }

        public int Index => Owner == null ? -1 : Owner.IndexOf(this);

        internal AdvTree TreeControl
        {
            get
            {
                Node n = this;
                while (n.Parent != null) n = n.Parent;
                return n.Owner?.Tree;
            }
        }

        public string FullPath
        {
            get
            {
                string separator = TreeControl?.PathSeparator ?? "\\";
                return Parent == null ? Text : Parent.FullPath + separator + Text;
            }
        }

        public Node PrevNode => Index > 0 ? Owner[Index - 1] : null;

        /// <summary>The node shown in the row above this one, if any.</summary>
        public Node PrevVisibleNode => Neighbour(-1);
        /// <summary>The node shown in the row below this one, if any.</summary>
        public Node NextVisibleNode => Neighbour(1);

        Node Neighbour(int step)
        {
            List<Node> rows = TreeControl?.Rows;
            if (rows == null) return null;
            int i = rows.IndexOf(this);
            if (i < 0) return null;
            i += step;
            return i >= 0 && i < rows.Count ? rows[i] : null;
        }

        public void Expand() => Expanded = true;

        public void ExpandAll()
        {
            foreach (Node n in Nodes) { n.Expanded = true; n.ExpandAll(); }
        }

        public void CollapseAll()
        {
            Expanded = false;
            foreach (Node n in Nodes) n.CollapseAll();
        }

        public void Remove() => Owner?.Remove(this);

        public void EnsureVisible()
        {
            for (Node p = Parent; p != null; p = p.Parent) p.Expanded = true;
            TreeControl?.ScrollIntoView(this);
        }

        public void BeginEdit() => BeginEdit(0);
        public void BeginEdit(int cellIndex) => TreeControl?.BeginCellEdit(this, cellIndex);

        /// <summary>A copy of the node with its cells and all child nodes.</summary>
        public Node DeepCopy()
        {
            Node copy = Copy();
            foreach (Node child in Nodes) copy.Nodes.Add(child.DeepCopy());
            return copy;
        }

        /// <summary>
        /// In this stub Copy is private, and each copied cell keeps only its Text, Name and
        /// CheckBoxVisible. DotNetBar's Node.Copy is public.
        /// </summary>
        Node Copy()
        {
            Node copy = new Node { Name = Name, Tag = Tag, DataKey = DataKey, Style = Style, m_Image = m_Image, m_ImageIndex = m_ImageIndex, m_Expanded = m_Expanded, m_Visible = m_Visible, m_CheckState = m_CheckState };
            copy.Cells.Clear();
            foreach (Cell c in Cells.ToList()) copy.Cells.Add(new Cell(c.Text) { Name = c.Name, CheckBoxVisible = c.CheckBoxVisible });
            return copy;
        }

        internal void Changed() => TreeControl?.NodesChanged();

        public override string ToString() => Text;
    }

    /// <summary>Child nodes of a node or of the tree; a collection without owner (SelectedNodes) only lists nodes.</summary>
    public class NodeCollection : IEnumerable<Node>
    {
        readonly List<Node> m_List = new List<Node>();
        internal Node ParentNode { get; }
        internal AdvTree Tree { get; }
        bool Owning => ParentNode != null || Tree != null;

        public NodeCollection() { }
        internal NodeCollection(Node parent, AdvTree tree) { ParentNode = parent; Tree = tree; }

        public int Count => m_List.Count;
        public Node this[int index] => m_List[index];

        public int Add(Node node) { Insert(m_List.Count, node); return m_List.Count - 1; }

        public void Insert(int index, Node node)
        {
            if (Owning && node.Owner != null)
            {
                // A node moved inside the same tree keeps its selection.
                if (node.Owner == this && IndexOf(node) < index) index--;
                node.Owner.Remove(node, node.Owner.OwnerTree != OwnerTree);
            }
            if (Owning)
            {
                node.Owner = this;
                node.Parent = ParentNode;
            }
            m_List.Insert(index, node);
            Changed();
        }

        internal void Remove(Node node) => Remove(node, true);

        void Remove(Node node, bool leavesTree)
        {
            if (!m_List.Remove(node)) return;
            if (Owning)
            {
                AdvTree tree = OwnerTree;
                node.Owner = null;
                node.Parent = null;
                if (leavesTree) tree?.NodeRemoved(node);
            }
            Changed();
        }

        public void RemoveAt(int index) => Remove(m_List[index]);

        public void Clear()
        {
            foreach (Node n in m_List.ToArray()) Remove(n);
        }

        internal bool Contains(Node node) => m_List.Contains(node);
        internal int IndexOf(Node node) => m_List.IndexOf(node);

        AdvTree OwnerTree => Tree ?? ParentNode?.TreeControl;
        void Changed() { if (Owning) OwnerTree?.NodesChanged(); }

        public IEnumerator<Node> GetEnumerator() => m_List.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => m_List.GetEnumerator();
    }

    public class Cell
    {
        string m_Text = string.Empty;

        public Cell() { }
        public Cell(string text) { m_Text = text ?? string.Empty; }

        public string Name { get; set; }
        public Node Parent { get; internal set; }
        internal bool CheckBoxVisible { get; set; }
        public ElementStyle StyleMouseOver { get; set; }
        public string Text { get => m_Text; set { m_Text = value ?? string.Empty; Parent?.Changed(); } }
        public override string ToString() => Text;
    }

    public class CellCollection
    {
        readonly List<Cell> m_List = new List<Cell>();
        readonly Node m_Node;
        internal CellCollection(Node node) { m_Node = node; }

        internal int Count => m_List.Count;
        public Cell this[int index] => m_List[index];
        public Cell this[string name] => m_List.Find(c => c.Name == name);

        public int Add(Cell cell) { cell.Parent = m_Node; m_List.Add(cell); m_Node.Changed(); return m_List.Count - 1; }
        internal void Clear() => m_List.Clear();
        internal int IndexOf(Cell cell) => m_List.IndexOf(cell);
        internal List<Cell> ToList() => new List<Cell>(m_List);
    }

    public class ColumnWidth
    {
        public int Absolute { get; set; } = 150;
        /// <summary>Percent of the tree width; used instead of Absolute when above 0.</summary>
        public int Relative { get; set; }
    }

    public class ColumnHeader
    {
        public string Name { get; set; }
        public string Text { get; set; }
        public ColumnWidth Width { get; } = new ColumnWidth();
    }

    public class ColumnHeaderCollection
    {
        readonly List<ColumnHeader> m_List = new List<ColumnHeader>();
        readonly AdvTree m_Tree;
        internal ColumnHeaderCollection(AdvTree tree) { m_Tree = tree; }
        internal int Count => m_List.Count;
        internal ColumnHeader this[int index] => m_List[index];
        public int Add(ColumnHeader column) { m_List.Add(column); m_Tree.NodesChanged(); return m_List.Count - 1; }
    }

    public class NodeConnector
    {
        public Color LineColor { get; set; } = SystemColors.ControlDark;
    }

    public enum eTreeAction { Code, Mouse, Keyboard }

    public class AdvTreeNodeEventArgs : EventArgs
    {
        internal AdvTreeNodeEventArgs(eTreeAction action, Node node) { Action = action; Node = node; }
        public eTreeAction Action { get; }
        public Node Node { get; }
    }

    public class AdvTreeNodeCancelEventArgs : AdvTreeNodeEventArgs
    {
        internal AdvTreeNodeCancelEventArgs(eTreeAction action, Node node) : base(action, node) { }
        public bool Cancel { get; set; }
    }

    public class AdvTreeCellEventArgs : EventArgs
    {
        internal AdvTreeCellEventArgs(Cell cell) { Cell = cell; }
        public Cell Cell { get; }
    }

    public class CellEditEventArgs : EventArgs
    {
        internal CellEditEventArgs(Cell cell, string newText) { Cell = cell; NewText = newText; }
        public Cell Cell { get; }
        public string NewText { get; set; }
        public bool Cancel { get; set; }
    }

    public class TreeDragDropEventArgs : EventArgs
    {
        internal TreeDragDropEventArgs(Node[] nodes, Node newParent, bool isCopy)
        {
            Nodes = nodes; NewParentNode = newParent; IsCopy = isCopy;
        }
        public Node[] Nodes { get; }
        public Node NewParentNode { get; }
        public bool IsCopy { get; set; }
    }

    public class TreeDragFeedbackEventArgs : EventArgs
    {
        internal TreeDragFeedbackEventArgs(Node parentNode, Node dragNode, DragDropEffects effect)
        {
            ParentNode = parentNode; DragNode = dragNode; Effect = effect;
        }
        public Node ParentNode { get; }
        public Node DragNode { get; }
        public bool AllowDrop { get; set; } = true;
        public DragDropEffects Effect { get; set; }
    }

    public delegate void AdvTreeNodeEventHandler(object sender, AdvTreeNodeEventArgs e);
    public delegate void AdvTreeNodeCancelEventHandler(object sender, AdvTreeNodeCancelEventArgs e);
    public delegate void AdvTreeCellEventHandler(object sender, AdvTreeCellEventArgs e);
    public delegate void CellEditEventHandler(object sender, CellEditEventArgs e);
    public delegate void TreeDragDropEventHandler(object sender, TreeDragDropEventArgs e);
    public delegate void TreeDragFeedbackEventHandler(object sender, TreeDragFeedbackEventArgs e);
}

namespace DevComponents.AdvTree
{
    static class NodeCollectionExtensions
    {
        internal static List<Node> ToList(this NodeCollection nodes) => new List<Node>(nodes);
        internal static Node[] ToArray(this NodeCollection nodes) => new List<Node>(nodes).ToArray();
    }
}
