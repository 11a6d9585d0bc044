// Stand-in for DevComponents DotNetBar: the DotNetBar.Controls editors on their Windows Forms counterparts.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevComponents.AdvTree;

namespace DevComponents.DotNetBar.Controls
{
    public class CheckBoxX : CheckBox
    {
        /// <summary>
        /// BackgroundStyle is never read in this stub, so the box looks like a plain CheckBox.
        /// DotNetBar paints the background from it.
        /// </summary>
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public eDotNetBarStyle Style { get; set; }
    }

    public class TextBoxX : TextBox
    {
        string m_Watermark;

        public ElementStyle Border { get; } = new ElementStyle();

        /// <summary>Grey hint shown while the box is empty and has no focus.</summary>
        public string WatermarkText { get => m_Watermark; set { m_Watermark = value; Invalidate(); } }

        const int WM_PAINT = 0x000F;

        protected override void WndProc(ref Message m)
        {
            base.WndProc(ref m);
            if (m.Msg == WM_PAINT && !string.IsNullOrEmpty(m_Watermark) && TextLength == 0 && !Focused)
                using (Graphics g = CreateGraphics())
                    TextRenderer.DrawText(g, m_Watermark, Font, ClientRectangle, SystemColors.GrayText, TextFormatFlags.Left | TextFormatFlags.Top);
        }

        protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); Invalidate(); }
        protected override void OnGotFocus(EventArgs e) { base.OnGotFocus(e); Invalidate(); }
        protected override void OnLostFocus(EventArgs e) { base.OnLostFocus(e); Invalidate(); }
    }

    /// <summary>A combo box that draws its items itself when DrawMode is owner-drawn and nobody else does.</summary>
    public class ComboBoxEx : ComboBox
    {
        public eDotNetBarStyle Style { get; set; }

        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            base.OnDrawItem(e);
            e.DrawBackground();
            if (e.Index >= 0)
                TextRenderer.DrawText(e.Graphics, GetItemText(Items[e.Index]), e.Font ?? Font, e.Bounds, (e.State & DrawItemState.Selected) != 0 ? SystemColors.HighlightText : ForeColor, TextFormatFlags.VerticalCenter | TextFormatFlags.Left | TextFormatFlags.NoPrefix);
            e.DrawFocusRectangle();
        }
    }

    public class ListViewEx : ListView
    {
        public ElementStyle Border { get; } = new ElementStyle();
    }

    public class DataGridViewX : DataGridView
    {
        /// <summary>
        /// HighlightSelectedColumnHeaders is only stored here, so column headers look as in a plain
        /// DataGridView. DotNetBar highlights the headers of selected columns.
        /// </summary>
        public bool HighlightSelectedColumnHeaders { get; set; }
    }

    /// <summary>Settings of one of the buttons inside a ComboTree.</summary>
    public class InputButtonSettings
    {
        readonly Action m_Changed;
        bool m_Visible;
        internal InputButtonSettings(Action changed, bool visible) { m_Changed = changed; m_Visible = visible; }
        public int DisplayPosition { get; set; }
        public eShortcut Shortcut { get; set; }
        public bool Visible { get => m_Visible; set { m_Visible = value; m_Changed(); } }
    }

    /// <summary>A combo box whose drop-down is a tree; the chosen node is SelectedNode.</summary>
    public class ComboTree : Control, IMessageFilter
    {
        readonly AdvTree.AdvTree m_Tree = new AdvTree.AdvTree { DragDropEnabled = false };
        readonly Label m_Text = new Label { Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleLeft, AutoEllipsis = true };
        readonly ButtonX m_DropDownButton = new ButtonX { Dock = DockStyle.Right, Width = 20, Text = "▾", TabStop = false, FlatStyle = FlatStyle.Flat };
        readonly ButtonX m_ClearButton = new ButtonX { Dock = DockStyle.Right, Width = 20, Text = "×", TabStop = false, FlatStyle = FlatStyle.Flat, Visible = false };
        /// <summary>The borderless window that holds the tree while the drop-down is open.</summary>
        Form m_DropDown;
        Node m_SelectedNode;

        public ComboTree()
        {
            SetStyle(ControlStyles.Selectable, true);
            BackColor = SystemColors.Window;
            // room for the border OnPaint draws around the text and buttons
            Padding = new Padding(1);
            Height = 21;
            ButtonClear = new InputButtonSettings(() => m_ClearButton.Visible = ButtonClear.Visible, false);
            // ButtonCustom has no button behind it in this stub, so setting its Visible shows
            // nothing. In DotNetBar it shows a custom button beside the text.
            ButtonCustom = new InputButtonSettings(() => { }, false);
            ButtonDropDown = new InputButtonSettings(() => m_DropDownButton.Visible = ButtonDropDown.Visible, true);
            Controls.Add(m_Text);
            Controls.Add(m_ClearButton);
            Controls.Add(m_DropDownButton);
            m_DropDownButton.Click += (s, e) => ShowDropDown();
            m_Text.Click += (s, e) => ShowDropDown();
            m_ClearButton.Click += (s, e) => Clear();
            m_Tree.NodeClick += (s, e) => { if (TrySelect(e.Node, eTreeAction.Mouse)) m_DropDown?.Hide(); };
            m_Tree.KeyDown += (s, e) =>
            {
                if (e.KeyCode == Keys.Enter && m_Tree.SelectedNode != null && TrySelect(m_Tree.SelectedNode, eTreeAction.Keyboard)) m_DropDown?.Hide();
                else if (e.KeyCode == Keys.Escape) m_DropDown?.Hide();
            };
        }

        /// <summary>The nodes offered in the drop-down.</summary>
        public NodeCollection Nodes => m_Tree.Nodes;
        public InputButtonSettings ButtonClear { get; }
        public InputButtonSettings ButtonCustom { get; }
        public InputButtonSettings ButtonDropDown { get; }
        public int DropDownHeight { get; set; } = 200;
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public eDotNetBarStyle Style { get; set; }
        /// <summary>
        /// The licence key is only stored. DotNetBar checks it; this stub never reads it.
        /// </summary>
        public string LicenseKey { get; set; }

        public event AdvTreeNodeCancelEventHandler SelectionChanging;
        public event EventHandler PopupShowing;
        public event CancelEventHandler ButtonClearClick;

        public Node SelectedNode
        {
            get => m_SelectedNode;
            set
            {
                if (m_SelectedNode == value) return;
                m_SelectedNode = value;
                m_Tree.SelectedNode = value;
                m_Text.Text = value?.Text ?? string.Empty;
            }
        }

        /// <summary>Position of the selected node among all nodes, parents before children; -1 when none.</summary>
        public int SelectedIndex
        {
            get => m_SelectedNode == null ? -1 : AllNodes().IndexOf(m_SelectedNode);
            set
            {
                var all = AllNodes();
                SelectedNode = value >= 0 && value < all.Count ? all[value] : null;
            }
        }

        public override string Text { get => m_Text.Text; set => m_Text.Text = value; }

        System.Collections.Generic.List<Node> AllNodes()
        {
            var list = new System.Collections.Generic.List<Node>();
            void Add(NodeCollection nodes) { foreach (Node n in nodes) { list.Add(n); Add(n.Nodes); } }
            Add(Nodes);
            return list;
        }

        bool TrySelect(Node node, eTreeAction action)
        {
            AdvTreeNodeCancelEventArgs e = new AdvTreeNodeCancelEventArgs(action, node);
            SelectionChanging?.Invoke(this, e);
            if (e.Cancel) return false;
            SelectedNode = node;
            return true;
        }

        void Clear()
        {
            CancelEventArgs e = new CancelEventArgs();
            ButtonClearClick?.Invoke(this, e);
            if (!e.Cancel) SelectedNode = null;
        }

        /// <summary>Opens the tree below the control.</summary>
        void ShowDropDown()
        {
            if (!Enabled) return;
            if (m_DropDown != null && m_DropDown.Visible) { m_DropDown.Hide(); return; }
            PopupShowing?.Invoke(this, EventArgs.Empty);
            if (m_DropDown == null)
            {
                m_Tree.Dock = DockStyle.Fill;
                m_DropDown = new Form { FormBorderStyle = FormBorderStyle.None, ShowInTaskbar = false, StartPosition = FormStartPosition.Manual, Padding = new Padding(1), BackColor = SystemColors.ControlDark };
                m_DropDown.Controls.Add(m_Tree);
                m_DropDown.VisibleChanged += (s, e) => { if (m_DropDown.Visible) Application.AddMessageFilter(this); else Application.RemoveMessageFilter(this); };
            }
            m_DropDown.Bounds = new Rectangle(PointToScreen(new Point(0, Height)), new Size(Width, DropDownHeight));
            m_DropDown.Show(FindForm());
            m_Tree.Focus();
        }

        /// <summary>A mouse press outside the open drop-down and the combo closes the drop-down.</summary>
        bool IMessageFilter.PreFilterMessage(ref Message m)
        {
            const int WM_LBUTTONDOWN = 0x201, WM_RBUTTONDOWN = 0x204, WM_NCLBUTTONDOWN = 0xA1;
            if ((m.Msg == WM_LBUTTONDOWN || m.Msg == WM_RBUTTONDOWN || m.Msg == WM_NCLBUTTONDOWN)
                && !m_DropDown.Bounds.Contains(Cursor.Position) && !RectangleToScreen(ClientRectangle).Contains(Cursor.Position))
                m_DropDown.Hide();
            return false;
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Handled) return;
            if (e.KeyCode == Keys.Down && e.Alt || e.KeyCode == Keys.F4) ShowDropDown();
            else if (ButtonClear.Visible && e.KeyData == ShortcutsCollection.ToKeys(ButtonClear.Shortcut)) Clear();
        }

        protected override bool IsInputKey(Keys keyData) => (keyData & Keys.KeyCode) == Keys.Down || base.IsInputKey(keyData);

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) { Application.RemoveMessageFilter(this); m_DropDown?.Dispose(); m_Tree.Dispose(); }
            base.Dispose(disposing);
        }
    }
}
