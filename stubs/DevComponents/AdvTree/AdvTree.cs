// Stand-in for DevComponents DotNetBar: AdvTree, a drawn multi-column tree with selection, cell editing and drag-and-drop.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevComponents.DotNetBar;

namespace DevComponents.AdvTree
{
    public class AdvTree : ScrollableControl, ISupportInitialize
    {
        const int Indent = 16;
        List<Node> m_Rows;
        Node m_Anchor, m_MouseDownNode, m_DragNode, m_HoverNode;
        ToolTip m_ToolTip;
        Point m_MouseDownPoint;
        TextBox m_EditBox;
        Cell m_EditCell;
        int m_UpdateCount;
        bool m_ScrollSizeDirty;

        public AdvTree()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.Selectable | ControlStyles.UserPaint, true);
            BackColor = SystemColors.Window;
            AutoScroll = true;
            Nodes = new NodeCollection(null, this);
            SelectedNodes = new NodeCollection();
            Columns = new ColumnHeaderCollection(this);
        }

        public new NodeCollection Nodes { get; }
        public NodeCollection SelectedNodes { get; }
        public ColumnHeaderCollection Columns { get; }
        public bool MultiSelect { get; set; }
        public bool CellEdit { get; set; }
        public ImageList ImageList { get; set; }
        public string PathSeparator { get; set; } = "\\";
        public bool DragDropEnabled { get; set; } = true;
        public bool DragDropNodeCopyEnabled { get; set; } = true;
        /// <summary>
        /// Only LineColor is read, and only to draw the expand boxes. No connector lines between
        /// nodes are drawn, as DotNetBar does when a connector is set.
        /// </summary>
        public NodeConnector NodesConnector { get; set; }
        /// <summary>
        /// NodeStyle, Styles and BackgroundStyle are kept but never read. Rows paint on the plain
        /// BackColor, and only a node's own Style.TextColor changes its text colour, unlike
        /// DotNetBar, which draws the tree and its nodes with these styles.
        /// </summary>
        public ElementStyle NodeStyle { get; set; }
        public ElementStyleCollection Styles { get; } = new ElementStyleCollection();
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        /// <summary>
        /// Stored only; nothing here checks the license key.
        /// </summary>
        public string LicenseKey { get; set; }
        /// <summary>
        /// AntiAlias has no effect: all text goes through TextRenderer and no smoothing mode is
        /// set.
        /// </summary>
        public bool AntiAlias { get; set; }
        /// <summary>
        /// Stored only. OnKeyDown has no type-to-search, so this timeout, which in DotNetBar bounds
        /// the typed search buffer, changes nothing.
        /// </summary>
        public int SearchBufferExpireTimeout { get; set; }

        public event AdvTreeNodeCancelEventHandler BeforeNodeSelect;
        public event AdvTreeNodeEventHandler AfterNodeSelect;
        public event EventHandler SelectionChanged;
        public event EventHandler SelectedIndexChanged;
        /// <summary>A node was clicked (used by ComboTree to take the choice).</summary>
        internal event AdvTreeNodeEventHandler NodeClick;
        public event AdvTreeCellEventHandler AfterCheck;
        public event CellEditEventHandler BeforeCellEdit;
        public event CellEditEventHandler CellEditEnding;
        public event CellEditEventHandler AfterCellEdit;
        public event CellEditEventHandler AfterCellEditComplete;
        public event AdvTreeNodeCancelEventHandler BeforeNodeDragStart;
        public event TreeDragFeedbackEventHandler NodeDragFeedback;
        public event TreeDragDropEventHandler BeforeNodeDrop;
        public event TreeDragDropEventHandler AfterNodeDrop;

        public Node SelectedNode
        {
            get => SelectedNodes.Count > 0 ? SelectedNodes[0] : null;
            set { if (value == null) ClearSelection(eTreeAction.Code); else SelectNode(value, eTreeAction.Code, false); }
        }

        internal Node EditingNode => m_EditCell?.Parent;

        public void BeginInit() => m_UpdateCount++;
        public void EndInit() { m_UpdateCount--; NodesChanged(); }

        /// <summary>The nodes shown as rows, top to bottom: visible nodes whose parents are expanded.</summary>
        internal List<Node> Rows
        {
            get
            {
                if (m_Rows == null)
                {
                    m_Rows = new List<Node>();
                    AddRows(Nodes);
                }
                return m_Rows;
            }
        }

        void AddRows(NodeCollection nodes)
        {
            foreach (Node n in nodes)
            {
                if (!n.Visible) continue;
                m_Rows.Add(n);
                if (n.Expanded) AddRows(n.Nodes);
            }
        }

        internal void NodesChanged()
        {
            m_Rows = null;
            m_ScrollSizeDirty = true;
            if (m_UpdateCount == 0) Invalidate();
        }

        internal void NodeRemoved(Node node)
        {
            bool changed = false;
            foreach (Node selected in SelectedNodes.ToList())
                if (IsSelfOrDescendant(selected, node)) { SelectedNodes.Remove(selected); changed = true; }
            if (m_EditCell != null && IsSelfOrDescendant(m_EditCell.Parent, node)) EndCellEdit(false);
            if (changed) RaiseSelectionChanged(eTreeAction.Code);
        }

        static bool IsSelfOrDescendant(Node node, Node ancestor)
        {
            for (Node n = node; n != null; n = n.Parent) if (n == ancestor) return true;
            return false;
        }

        #region Selection

        internal void SelectNode(Node node, eTreeAction action, bool add)
        {
            if (SelectedNodes.Count == 1 && SelectedNodes[0] == node && !add) return;
            AdvTreeNodeCancelEventArgs before = new AdvTreeNodeCancelEventArgs(action, node);
            BeforeNodeSelect?.Invoke(this, before);
            if (before.Cancel) return;
            if (!add) SelectedNodes.Clear();
            if (!SelectedNodes.Contains(node)) SelectedNodes.Insert(add ? SelectedNodes.Count : 0, node);
            if (node.SelectedCell == null) node.SelectedCell = node.Cells[0];
            m_Anchor = node;
            ScrollIntoView(node);
            RaiseSelectionChanged(action);
        }

        internal void DeselectNode(Node node)
        {
            if (!SelectedNodes.Contains(node)) return;
            SelectedNodes.Remove(node);
            RaiseSelectionChanged(eTreeAction.Code);
        }

        void ClearSelection(eTreeAction action)
        {
            if (SelectedNodes.Count == 0) return;
            SelectedNodes.Clear();
            RaiseSelectionChanged(action);
        }

        void RaiseSelectionChanged(eTreeAction action)
        {
            Invalidate();
            AfterNodeSelect?.Invoke(this, new AdvTreeNodeEventArgs(action, SelectedNode));
            SelectedIndexChanged?.Invoke(this, EventArgs.Empty);
            SelectionChanged?.Invoke(this, EventArgs.Empty);
        }

        void SelectRange(Node to, eTreeAction action)
        {
            int a = Rows.IndexOf(m_Anchor ?? to), b = Rows.IndexOf(to);
            if (a < 0) a = b;
            AdvTreeNodeCancelEventArgs before = new AdvTreeNodeCancelEventArgs(action, to);
            BeforeNodeSelect?.Invoke(this, before);
            if (before.Cancel) return;
            SelectedNodes.Clear();
            for (int i = Math.Min(a, b); i <= Math.Max(a, b); i++) SelectedNodes.Add(Rows[i]);
            RaiseSelectionChanged(action);
        }

        internal void RaiseAfterCheck(Cell cell)
        {
            Invalidate();
            AfterCheck?.Invoke(this, new AdvTreeCellEventArgs(cell));
        }

        #endregion

        #region Layout and painting

        int RowHeight
        {
            get
            {
                int h = Font.Height + 4;
                if (ImageList != null) h = Math.Max(h, ImageList.ImageSize.Height + 2);
                return Math.Max(h, 18);
            }
        }

        int HeaderHeight => Columns.Count > 0 ? RowHeight + 2 : 0;

        int ColumnWidth(int i)
        {
            if (Columns.Count == 0) return Math.Max(ClientSize.Width, 100);
            ColumnHeader c = Columns[i];
            return c.Width.Relative > 0 ? ClientSize.Width * c.Width.Relative / 100 : c.Width.Absolute;
        }

        int ColumnLeft(int i)
        {
            int x = 0;
            for (int k = 0; k < i; k++) x += ColumnWidth(k);
            return x;
        }

        void UpdateScrollSize()
        {
            int width = Columns.Count > 0 ? ColumnLeft(Columns.Count) : 0;
            AutoScrollMinSize = new Size(width, HeaderHeight + Rows.Count * RowHeight);
        }

        int Level(Node node)
        {
            int level = 0;
            for (Node p = node.Parent; p != null; p = p.Parent) level++;
            return level;
        }

        static bool HasVisibleChildren(Node node)
        {
            foreach (Node n in node.Nodes) if (n.Visible) return true;
            return false;
        }

        Rectangle RowBounds(int row) => new Rectangle(AutoScrollPosition.X, HeaderHeight + AutoScrollPosition.Y + row * RowHeight, Math.Max(ClientSize.Width, AutoScrollMinSize.Width), RowHeight);

        Image NodeImage(Node node)
        {
            if (node.Image != null) return node.Image;
            if (ImageList != null && node.ImageIndex >= 0 && node.ImageIndex < ImageList.Images.Count) return ImageList.Images[node.ImageIndex];
            return null;
        }

        /// <summary>Positions in a row: expand glyph, check box, image and first cell text.</summary>
        void RowParts(Node node, Rectangle row, out Rectangle glyph, out Rectangle check, out Rectangle image, out Rectangle text)
        {
            int x = row.X + Level(node) * Indent + 2;
            glyph = new Rectangle(x, row.Y, Indent, row.Height);
            x += Indent;
            check = Rectangle.Empty;
            if (node.CheckBoxVisible) { check = new Rectangle(x, row.Y + (row.Height - 13) / 2, 13, 13); x += 16; }
            Image img = NodeImage(node);
            image = Rectangle.Empty;
            if (img != null) { image = new Rectangle(x, row.Y + (row.Height - img.Height) / 2, img.Width, img.Height); x += img.Width + 3; }
            int right = row.X + ColumnWidth(0);
            text = new Rectangle(x, row.Y, Math.Max(right - x, 20), row.Height);
        }

        Rectangle CellBounds(Node node, int cellIndex, Rectangle row)
        {
            if (cellIndex == 0)
            {
                RowParts(node, row, out _, out _, out _, out Rectangle text);
                return text;
            }
            return new Rectangle(row.X + ColumnLeft(cellIndex), row.Y, ColumnWidth(cellIndex), row.Height);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (m_ScrollSizeDirty) { m_ScrollSizeDirty = false; UpdateScrollSize(); }
            Graphics g = e.Graphics;
            List<Node> rows = Rows;
            int first = Math.Max(0, -AutoScrollPosition.Y / RowHeight);
            using (Pen linePen = new Pen(NodesConnector?.LineColor ?? SystemColors.ControlDark))
            {
                for (int i = first; i < rows.Count; i++)
                {
                    Rectangle row = RowBounds(i);
                    if (row.Y > ClientSize.Height) break;
                    PaintRow(g, rows[i], row, linePen);
                }
            }
            if (Columns.Count > 0)
            {
                Rectangle header = new Rectangle(0, 0, ClientSize.Width, HeaderHeight);
                g.FillRectangle(SystemBrushes.Control, header);
                for (int i = 0; i < Columns.Count; i++)
                {
                    Rectangle r = new Rectangle(AutoScrollPosition.X + ColumnLeft(i), 0, ColumnWidth(i), HeaderHeight);
                    g.DrawRectangle(SystemPens.ControlDark, r.X, r.Y, r.Width - 1, r.Height - 1);
                    TextRenderer.DrawText(g, Columns[i].Text, Font, Rectangle.Inflate(r, -3, 0), SystemColors.ControlText, TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
                }
            }
        }

        void PaintRow(Graphics g, Node node, Rectangle row, Pen linePen)
        {
            bool selected = SelectedNodes.Contains(node);
            RowParts(node, row, out Rectangle glyph, out Rectangle check, out Rectangle image, out Rectangle text);
            if (selected)
                g.FillRectangle(Focused ? SystemBrushes.Highlight : SystemBrushes.ControlLight, new Rectangle(text.X, row.Y, row.Right - text.X, row.Height));
            if (HasVisibleChildren(node))
            {
                Rectangle box = new Rectangle(glyph.X + 3, glyph.Y + (glyph.Height - 9) / 2, 8, 8);
                g.DrawRectangle(linePen, box);
                g.DrawLine(linePen, box.X + 2, box.Y + 4, box.Right - 2, box.Y + 4);
                if (!node.Expanded) g.DrawLine(linePen, box.X + 4, box.Y + 2, box.X + 4, box.Bottom - 2);
            }
            if (!check.IsEmpty)
                ControlPaint.DrawCheckBox(g, check, node.CheckState == CheckState.Checked ? ButtonState.Checked : node.CheckState == CheckState.Indeterminate ? ButtonState.Checked | ButtonState.Inactive : ButtonState.Normal);
            Image img = NodeImage(node);
            if (img != null) g.DrawImage(img, image.Location);
            Color fore = selected && Focused ? SystemColors.HighlightText : (node.Style?.TextColor is Color c && !c.IsEmpty ? c : ForeColor);
            int cells = Columns.Count > 0 ? Math.Min(Columns.Count, node.Cells.Count) : 1;
            for (int i = 0; i < cells; i++)
            {
                if (m_EditCell == node.Cells[i]) continue;
                TextRenderer.DrawText(g, node.Cells[i].Text, Font, CellBounds(node, i, row), fore, TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis | TextFormatFlags.SingleLine | TextFormatFlags.NoPrefix);
            }
        }

        internal void ScrollIntoView(Node node)
        {
            int i = Rows.IndexOf(node);
            if (i < 0 || !IsHandleCreated) return;
            if (m_ScrollSizeDirty) { m_ScrollSizeDirty = false; UpdateScrollSize(); }
            Rectangle row = RowBounds(i);
            int y = -AutoScrollPosition.Y;
            if (row.Y < HeaderHeight) y -= HeaderHeight - row.Y;
            else if (row.Bottom > ClientSize.Height) y += row.Bottom - ClientSize.Height;
            AutoScrollPosition = new Point(-AutoScrollPosition.X, y);
            Invalidate();
        }

        #endregion

        #region Hit testing

        int RowAt(int y)
        {
            if (y < HeaderHeight) return -1;
            int row = (y - HeaderHeight - AutoScrollPosition.Y) / RowHeight;
            return row >= 0 && row < Rows.Count ? row : -1;
        }

        public Node GetNodeAt(Point p) => GetNodeAt(p.Y);
        Node GetNodeAt(int y) { int row = RowAt(y); return row < 0 ? null : Rows[row]; }

        int CellIndexAt(Node node, int x)
        {
            for (int i = Math.Min(Columns.Count, node.Cells.Count) - 1; i > 0; i--)
                if (x >= AutoScrollPosition.X + ColumnLeft(i)) return i;
            return 0;
        }

        #endregion

        #region Mouse and keyboard

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            Focus();
            if (m_EditCell != null) EndCellEdit(true);
            int rowIndex = RowAt(e.Y);
            m_MouseDownNode = null;
            if (rowIndex < 0) return;
            Node node = Rows[rowIndex];
            RowParts(node, RowBounds(rowIndex), out Rectangle glyph, out Rectangle check, out _, out _);
            if (e.Button == MouseButtons.Left && glyph.Contains(e.Location) && HasVisibleChildren(node))
            {
                node.Expanded = !node.Expanded;
                return;
            }
            if (e.Button == MouseButtons.Left && !check.IsEmpty && check.Contains(e.Location))
            {
                ToggleCheck(node);
                return;
            }
            node.SelectedCell = node.Cells[CellIndexAt(node, e.X)];
            m_MouseDownNode = node;
            m_MouseDownPoint = e.Location;
            bool ctrl = (ModifierKeys & Keys.Control) != 0, shift = (ModifierKeys & Keys.Shift) != 0;
            if (MultiSelect && ctrl && e.Button == MouseButtons.Left)
            {
                if (SelectedNodes.Contains(node)) DeselectNode(node);
                else SelectNode(node, eTreeAction.Mouse, true);
            }
            else if (MultiSelect && shift && e.Button == MouseButtons.Left)
                SelectRange(node, eTreeAction.Mouse);
            else if (!(SelectedNodes.Contains(node) && SelectedNodes.Count > 1))
                SelectNode(node, eTreeAction.Mouse, false);
            Invalidate();
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            Node hover = GetNodeAt(e.Y);
            if (hover != m_HoverNode)
            {
                m_HoverNode = hover;
                if (m_ToolTip == null) m_ToolTip = new ToolTip();
                m_ToolTip.SetToolTip(this, hover?.Tooltip);
            }
            if (m_MouseDownNode == null || e.Button != MouseButtons.Left || !DragDropEnabled) return;
            Size drag = SystemInformation.DragSize;
            if (Math.Abs(e.X - m_MouseDownPoint.X) < drag.Width && Math.Abs(e.Y - m_MouseDownPoint.Y) < drag.Height) return;
            Node node = m_MouseDownNode;
            m_MouseDownNode = null;
            AdvTreeNodeCancelEventArgs start = new AdvTreeNodeCancelEventArgs(eTreeAction.Mouse, node);
            BeforeNodeDragStart?.Invoke(this, start);
            if (start.Cancel) return;
            m_DragNode = node;
            try { DoDragDrop(node, DragDropEffects.Move | DragDropEffects.Copy | DragDropEffects.Link); }
            finally { m_DragNode = null; }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            Node node = m_MouseDownNode;
            m_MouseDownNode = null;
            if (node == null) return;
            if ((ModifierKeys & (Keys.Control | Keys.Shift)) == 0 && SelectedNodes.Count > 1 && SelectedNodes.Contains(node))
                SelectNode(node, eTreeAction.Mouse, false);
            NodeClick?.Invoke(this, new AdvTreeNodeEventArgs(eTreeAction.Mouse, node));
        }

        protected override bool IsInputKey(Keys keyData)
        {
            switch (keyData & Keys.KeyCode)
            {
                case Keys.Up: case Keys.Down: case Keys.Left: case Keys.Right: case Keys.Home: case Keys.End: return true;
            }
            return base.IsInputKey(keyData);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Handled) return;
            Node node = SelectedNode;
            List<Node> rows = Rows;
            int i = node == null ? -1 : rows.IndexOf(node);
            Node target = null;
            switch (e.KeyCode)
            {
                case Keys.Up: target = i > 0 ? rows[i - 1] : null; break;
                case Keys.Down: target = i + 1 < rows.Count ? rows[i + 1] : null; break;
                case Keys.Home: target = rows.Count > 0 ? rows[0] : null; break;
                case Keys.End: target = rows.Count > 0 ? rows[rows.Count - 1] : null; break;
                case Keys.Left:
                    if (node == null) break;
                    if (node.Expanded && HasVisibleChildren(node)) node.Expanded = false; else target = node.Parent;
                    break;
                case Keys.Right:
                    if (node == null || !HasVisibleChildren(node)) break;
                    if (!node.Expanded) node.Expanded = true; else target = Rows[i + 1];
                    break;
                case Keys.Space:
                    if (node != null && node.CheckBoxVisible) ToggleCheck(node);
                    break;
                case Keys.F2:
                    if (node != null && CellEdit) node.BeginEdit(node.Cells.IndexOf(node.SelectedCell ?? node.Cells[0]));
                    break;
            }
            if (target != null)
            {
                if (MultiSelect && e.Shift) SelectRange(target, eTreeAction.Keyboard);
                else SelectNode(target, eTreeAction.Keyboard, false);
                e.Handled = true;
            }
        }

        protected override void OnResize(EventArgs e) { m_ScrollSizeDirty = true; base.OnResize(e); }

        protected override void OnGotFocus(EventArgs e) { base.OnGotFocus(e); Invalidate(); }
        protected override void OnLostFocus(EventArgs e) { base.OnLostFocus(e); Invalidate(); }

        #endregion

        static void ToggleCheck(Node node)
        {
            if (node.CheckState == CheckState.Unchecked) node.CheckState = CheckState.Checked;
            else if (node.CheckState == CheckState.Checked && node.CheckBoxThreeState) node.CheckState = CheckState.Indeterminate;
            else node.CheckState = CheckState.Unchecked;
        }

        #region Cell editing

        internal void BeginCellEdit(Node node, int cellIndex)
        {
            if (cellIndex < 0 || cellIndex >= node.Cells.Count) return;
            if (m_EditCell != null) EndCellEdit(true);
            Cell cell = node.Cells[cellIndex];
            CellEditEventArgs before = new CellEditEventArgs(cell, cell.Text);
            BeforeCellEdit?.Invoke(this, before);
            if (before.Cancel) return;
            node.EnsureVisible();
            int row = Rows.IndexOf(node);
            if (row < 0) return;
            node.SelectedCell = cell;
            m_EditCell = cell;
            if (m_EditBox == null)
            {
                m_EditBox = new TextBox { BorderStyle = BorderStyle.FixedSingle, Visible = false };
                m_EditBox.KeyDown += EditBox_KeyDown;
                m_EditBox.Leave += (s, e) => { if (m_EditCell != null) EndCellEdit(true); };
                Controls.Add(m_EditBox);
            }
            m_EditBox.Font = Font;
            Rectangle bounds = CellBounds(node, cellIndex, RowBounds(row));
            m_EditBox.Bounds = new Rectangle(bounds.X, bounds.Y, Math.Max(bounds.Width, 60), bounds.Height);
            m_EditBox.Text = cell.Text;
            m_EditBox.Visible = true;
            m_EditBox.Focus();
            m_EditBox.SelectAll();
            Invalidate();
        }

        void EditBox_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter) { e.Handled = e.SuppressKeyPress = true; EndCellEdit(true); Focus(); }
            else if (e.KeyCode == Keys.Escape) { e.Handled = e.SuppressKeyPress = true; EndCellEdit(false); Focus(); }
        }

        /// <summary>Ends the edit: CellEditEnding and AfterCellEdit may cancel it, else the cell takes the new text.</summary>
        void EndCellEdit(bool commit)
        {
            Cell cell = m_EditCell;
            if (cell == null) return;
            m_EditCell = null;
            string newText = m_EditBox.Text;
            m_EditBox.Visible = false;
            CellEditEventArgs args = new CellEditEventArgs(cell, newText);
            if (commit)
            {
                CellEditEnding?.Invoke(this, args);
                if (!args.Cancel) AfterCellEdit?.Invoke(this, args);
                if (!args.Cancel) cell.Text = args.NewText;
            }
            AfterCellEditComplete?.Invoke(this, args);
            Invalidate();
        }

        #endregion

        #region Drag and drop

        Node DraggedNode(DragEventArgs e) => m_DragNode ?? (e.Data.GetDataPresent(typeof(Node)) ? (Node)e.Data.GetData(typeof(Node)) : null);

        Node[] DraggedNodes(Node dragNode)
        {
            if (MultiSelect && SelectedNodes.Contains(dragNode) && SelectedNodes.Count > 1) return SelectedNodes.ToArray();
            return new[] { dragNode };
        }

        bool CopyRequested(DragEventArgs e) => DragDropNodeCopyEnabled && (e.KeyState & 8) != 0;

        protected override void OnDragOver(DragEventArgs e)
        {
            base.OnDragOver(e);
            Node dragNode = DraggedNode(e);
            if (dragNode == null || dragNode.TreeControl != this) return;
            Node target = GetNodeAt(PointToClient(new Point(e.X, e.Y)));
            e.Effect = DragDropEffects.None;
            if (target == null) return;
            foreach (Node n in DraggedNodes(dragNode)) if (IsSelfOrDescendant(target, n)) return;
            TreeDragFeedbackEventArgs feedback = new TreeDragFeedbackEventArgs(target, dragNode, CopyRequested(e) ? DragDropEffects.Copy : DragDropEffects.Move);
            NodeDragFeedback?.Invoke(this, feedback);
            if (feedback.AllowDrop) e.Effect = feedback.Effect & e.AllowedEffect;
        }

        protected override void OnDragDrop(DragEventArgs e)
        {
            Node dragNode = DraggedNode(e);
            Node target = GetNodeAt(PointToClient(new Point(e.X, e.Y)));
            if (dragNode != null && target != null && dragNode.TreeControl == this && e.Effect != DragDropEffects.None)
            {
                Node[] nodes = DraggedNodes(dragNode);
                TreeDragDropEventArgs args = new TreeDragDropEventArgs(nodes, target, CopyRequested(e) || e.Effect == DragDropEffects.Copy);
                BeforeNodeDrop?.Invoke(this, args);
                // Dropped nodes always become the last children of the node under the pointer.
                // Inserting before or after a node, which DotNetBar's drag and drop offers, is not
                // done here.
                foreach (Node n in nodes)
                    target.Nodes.Add(args.IsCopy ? n.DeepCopy() : n);
                target.Expanded = true;
                AfterNodeDrop?.Invoke(this, args);
            }
            base.OnDragDrop(e);
        }

        #endregion

        protected override void Dispose(bool disposing)
        {
            if (disposing) m_ToolTip?.Dispose();
            base.Dispose(disposing);
        }
    }
}
