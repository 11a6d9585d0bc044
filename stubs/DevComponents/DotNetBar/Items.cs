// Stand-in for DevComponents DotNetBar: menu and toolbar items (BaseItem, ButtonItem, Command ...) shown through ToolStrip items.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    /// <summary>An item of a bar or menu. Each place that shows it holds a ToolStripItem view that follows its state.</summary>
    public abstract class BaseItem : Component
    {
        string m_Text, m_Tooltip;
        bool m_Enabled = true, m_Visible = true, m_BeginGroup;
        internal readonly List<ToolStripItem> Views = new List<ToolStripItem>();

        protected BaseItem() { SubItems = new SubItemsCollection(this); }

        public string Name { get; set; }
        public object Tag { get; set; }
        public SubItemsCollection SubItems { get; }
        internal BaseItem Parent { get; set; }
        Bar m_OwnerBar;
        /// <summary>The bar that holds the item or one of its parents.</summary>
        internal Bar OwnerBar { get => m_OwnerBar ?? Parent?.OwnerBar; set => m_OwnerBar = value; }
        /// <summary>Context menus that show the SubItems of this item.</summary>
        internal readonly List<ToolStrip> Strips = new List<ToolStrip>();

        public virtual string Text { get => m_Text; set { m_Text = value; UpdateViews(); } }
        public virtual bool Enabled { get => m_Enabled; set { m_Enabled = value; UpdateViews(); } }
        public bool Visible { get => m_Visible; set { m_Visible = value; UpdateViews(); } }
        public bool BeginGroup { get => m_BeginGroup; set { m_BeginGroup = value; RebuildParentViews(); } }
        public string Tooltip { get => m_Tooltip; set { m_Tooltip = value; UpdateViews(); } }

        public event EventHandler Click;

        /// <summary>Copies the common values, the Click handlers and copies of the sub items.</summary>
        internal virtual void CopyTo(BaseItem copy)
        {
            copy.Tag = Tag; copy.m_Enabled = m_Enabled; copy.m_Visible = m_Visible; copy.m_BeginGroup = m_BeginGroup; copy.m_Tooltip = m_Tooltip;
            copy.Click = Click;
            foreach (BaseItem sub in SubItems)
                if (sub is ButtonItem button) copy.SubItems.Add(button.Clone());
        }

        /// <summary>Runs what choosing the item does.</summary>
        internal virtual void OnItemClick() => Click?.Invoke(this, EventArgs.Empty);

        /// <summary>Makes a new view for a menu (true) or a toolbar (false).</summary>
        internal abstract ToolStripItem CreateView(bool inMenu);

        internal ToolStripItem NewView(bool inMenu)
        {
            ToolStripItem view = CreateView(inMenu);
            view.Tag = this;
            Views.Add(view);
            ApplyTo(view);
            if (view is ToolStripDropDownItem dropDown) FillDropDown(dropDown);
            return view;
        }

        /// <summary>True when the item opens a popup: it has sub items or fills them when it opens.</summary>
        internal virtual bool OpensPopup => SubItems.Count > 0;

        void FillDropDown(ToolStripDropDownItem dropDown)
        {
            ReleaseViews(dropDown.DropDownItems);
            FillItems(dropDown.DropDownItems, SubItems, true);
            // An item filled in PopupOpen starts empty; the placeholder lets its popup open.
            if (dropDown.DropDownItems.Count == 0 && OpensPopup)
                dropDown.DropDownItems.Add(new ToolStripMenuItem("(empty)") { Enabled = false });
        }

        internal virtual void ApplyTo(ToolStripItem view)
        {
            view.Text = m_Text;
            view.Enabled = m_Enabled;
            view.Visible = m_Visible;
            view.ToolTipText = m_Tooltip;
            view.Name = Name;
        }

        internal void UpdateViews() { foreach (ToolStripItem view in Views) ApplyTo(view); }

        /// <summary>Rebuilds the child views after SubItems changed.</summary>
        internal void RebuildViews()
        {
            foreach (ToolStrip strip in Strips)
            {
                ReleaseViews(strip.Items);
                FillItems(strip.Items, SubItems, true);
            }
            foreach (ToolStripItem view in Views.ToArray())
                if (view is ToolStripDropDownItem dropDown) FillDropDown(dropDown);
            // A toolbar button that now opens a popup needs a drop-down view.
            if (OpensPopup && Views.Exists(v => !(v is ToolStripDropDownItem))) RebuildParentViews();
        }

        internal void RebuildParentViews()
        {
            if (Parent != null) Parent.RebuildViews();
            else OwnerBar?.RebuildItems();
        }

        /// <summary>Fills a ToolStrip item list with views of the items, with a separator before each BeginGroup item.</summary>
        internal static void FillItems(ToolStripItemCollection target, SubItemsCollection items, bool inMenu)
        {
            foreach (BaseItem item in items)
            {
                if (item.BeginGroup && target.Count > 0) target.Add(new ToolStripSeparator());
                target.Add(item.NewView(inMenu));
            }
        }

        internal static void ReleaseViews(ToolStripItemCollection views)
        {
            foreach (ToolStripItem view in new ArrayList(views))
            {
                if (view is ToolStripDropDownItem dropDown) ReleaseViews(dropDown.DropDownItems);
                (view.Tag as BaseItem)?.Views.Remove(view);
            }
            views.Clear();
        }

        public override string ToString() => Text;
    }

    public class SubItemsCollection : IEnumerable<BaseItem>
    {
        readonly List<BaseItem> m_List = new List<BaseItem>();
        readonly BaseItem m_Owner;
        readonly Bar m_Bar;

        internal SubItemsCollection(BaseItem owner) { m_Owner = owner; }
        internal SubItemsCollection(Bar bar) { m_Bar = bar; }

        public int Count => m_List.Count;
        public BaseItem this[int index] => m_List[index];
        internal BaseItem this[string name] => m_List.Find(i => i.Name == name);

        public int Add(BaseItem item) { Insert(m_List.Count, item); return m_List.Count - 1; }

        public void AddRange(BaseItem[] items)
        {
            foreach (BaseItem item in items) { Attach(item); m_List.Add(item); }
            Changed();
        }

        public void Insert(int index, BaseItem item) { Attach(item); m_List.Insert(index, item); Changed(); }

        public void Remove(BaseItem item) { if (m_List.Remove(item)) { item.Parent = null; Changed(); } }
        public void Remove(string name) { BaseItem item = this[name]; if (item != null) Remove(item); }

        public void Clear()
        {
            foreach (BaseItem item in m_List) item.Parent = null;
            m_List.Clear();
            Changed();
        }


        void Attach(BaseItem item)
        {
            item.Parent = m_Owner;
            item.OwnerBar = m_Bar;
        }

        void Changed()
        {
            if (m_Bar != null) m_Bar.RebuildItems();
            else m_Owner.RebuildViews();
        }

        public IEnumerator<BaseItem> GetEnumerator() => m_List.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => m_List.GetEnumerator();
    }

    public class PopupOpenEventArgs : EventArgs
    {
    }

    public delegate void PopupOpenEventHandler(object sender, PopupOpenEventArgs e);

    /// <summary>An item that can open its SubItems as a popup menu.</summary>
    public abstract class PopupItem : BaseItem
    {
        ContextMenuStrip m_Popup;

        public bool AutoExpandOnClick { get; set; }
        /// <summary>The control a context menu was opened for.</summary>
        public Control SourceControl { get; internal set; }
        internal bool Expanded
        {
            get => m_Popup != null && m_Popup.Visible;
            set { if (value) Popup(Control.MousePosition); else ClosePopup(); }
        }

        PopupOpenEventHandler m_PopupOpen;

        public event PopupOpenEventHandler PopupOpen
        {
            add { m_PopupOpen += value; RebuildViews(); }
            remove { m_PopupOpen -= value; }
        }

        public event EventHandler PopupFinalized;

        internal override bool OpensPopup => base.OpensPopup || m_PopupOpen != null;

        internal override void CopyTo(BaseItem copy)
        {
            base.CopyTo(copy);
            PopupItem popup = (PopupItem)copy;
            popup.m_PopupOpen = m_PopupOpen;
            popup.PopupFinalized = PopupFinalized;
        }

        internal void RaisePopupOpen() => m_PopupOpen?.Invoke(this, new PopupOpenEventArgs());

        internal void RaisePopupFinalized() => PopupFinalized?.Invoke(this, EventArgs.Empty);

        /// <summary>Shows the SubItems as a popup menu at a screen point.</summary>
        public void Popup(Point screenLocation)
        {
            RaisePopupOpen();
            ClosePopup();
            m_Popup = new ContextMenuStrip();
            FillItems(m_Popup.Items, SubItems, true);
            m_Popup.Closed += (s, e) => RaisePopupFinalized();
            m_Popup.Closed += (s, e) => ReleaseViews(((ToolStrip)s).Items);
            m_Popup.Show(screenLocation);
        }

        internal void ClosePopup() { if (m_Popup != null && m_Popup.Visible) m_Popup.Close(); }

        internal void AttachPopupEvents(ToolStripDropDownItem view)
        {
            view.DropDownOpening += (s, e) => RaisePopupOpen();
            view.DropDownClosed += (s, e) => RaisePopupFinalized();
        }
    }

    /// <summary>
    /// The stub gives this enum only ImageAndText. The real eButtonStyle also has Default and
    /// text-only styles.
    /// </summary>
    public enum eButtonStyle { ImageAndText }

    /// <summary>
    /// The stub gives this enum only the shortcuts listed here. The real eShortcut covers many more
    /// key combinations.
    /// </summary>
    public enum eShortcut
    {
        AltEnter, CtrlE, CtrlEnter, CtrlF, CtrlF9, CtrlG, CtrlH, CtrlI, CtrlK, CtrlL, CtrlM, CtrlN, CtrlO, CtrlQ, CtrlR,
        CtrlU, CtrlY, Del, F2, F4, F5, F6, F11
    }

    public class ShortcutsCollection
    {
        readonly List<eShortcut> m_List = new List<eShortcut>();
        readonly Action m_Changed;
        internal ShortcutsCollection(Action changed) { m_Changed = changed; }
        internal int Count => m_List.Count;
        internal eShortcut this[int index] => m_List[index];
        internal List<eShortcut> ToList() => new List<eShortcut>(m_List);
        public int Add(eShortcut shortcut) { m_List.Add(shortcut); m_Changed?.Invoke(); return m_List.Count - 1; }
        public void Clear() { m_List.Clear(); m_Changed?.Invoke(); }
        public bool Contains(eShortcut shortcut) => m_List.Contains(shortcut);

        internal static Keys ToKeys(eShortcut shortcut)
        {
            switch (shortcut)
            {
                case eShortcut.Del: return Keys.Delete;
                case eShortcut.AltEnter: return Keys.Alt | Keys.Enter;
            }
            string name = shortcut.ToString();
            if (name.StartsWith("Ctrl")) return Keys.Control | (Keys)Enum.Parse(typeof(Keys), name.Substring(4));
            return (Keys)Enum.Parse(typeof(Keys), name);
        }
    }

    public class ButtonItem : PopupItem
    {
        Image m_Image, m_ImageSmall;
        eButtonStyle m_ButtonStyle;
        bool m_ButtonStyleSet;
        Icon m_Icon;
        bool m_Checked;
        Command m_Command;

        public ButtonItem() { Shortcuts = new ShortcutsCollection(UpdateViews); }
        public ButtonItem(string name, string text) : this() { Name = name; Text = text; }

        public Image Image { get => m_Image; set { m_Image = value; UpdateViews(); } }
        /// <summary>Shown when Image is not set.</summary>
        public Image ImageSmall { get => m_ImageSmall; set { m_ImageSmall = value; UpdateViews(); } }
        public Icon Icon { get => m_Icon; set { m_Icon = value; UpdateViews(); } }
        public bool Checked { get => m_Checked; set { m_Checked = value; UpdateViews(); } }
        public bool AutoCheckOnClick { get; set; }
        public eButtonStyle ButtonStyle { get => m_ButtonStyle; set { m_ButtonStyle = value; m_ButtonStyleSet = true; UpdateViews(); } }
        public ShortcutsCollection Shortcuts { get; }
        /// <summary>
        /// The stub stores this value but never reads it, so item text always shows as plain text.
        /// The real ButtonItem formats its text from markup tags when this is true.
        /// </summary>
        public bool EnableMarkup { get; set; }

        /// <summary>The command run when the item is chosen; the item follows its text, image, enabled and checked state.</summary>
        public Command Command
        {
            get => m_Command;
            set
            {
                if (m_Command != null) { m_Command.Changed -= UpdateViews; m_Command.TextSet -= TakeText; }
                m_Command = value;
                if (m_Command != null) { m_Command.Changed += UpdateViews; m_Command.TextSet += TakeText; }
                UpdateViews();
            }
        }

        public override string Text { get => base.Text ?? m_Command?.Text; set => base.Text = value; }
        public override bool Enabled { get => base.Enabled && (m_Command == null || m_Command.Enabled); set => base.Enabled = value; }


        /// <summary>The command's new text replaces the item's (the item's own text set later stands until the next).</summary>
        void TakeText(string text) => base.Text = text;

        /// <summary>Shows the current state again.</summary>
        public void Refresh() => UpdateViews();

        /// <summary>A copy with the same values, handlers and copies of the sub items.</summary>
        public ButtonItem Clone()
        {
            ButtonItem copy = new ButtonItem(Name, base.Text)
            {
                Image = m_Image, ImageSmall = m_ImageSmall, Icon = m_Icon, Checked = m_Checked, AutoCheckOnClick = AutoCheckOnClick,
                m_ButtonStyle = m_ButtonStyle, m_ButtonStyleSet = m_ButtonStyleSet, Command = m_Command, AutoExpandOnClick = AutoExpandOnClick, EnableMarkup = EnableMarkup
            };
            CopyTo(copy);
            foreach (eShortcut shortcut in Shortcuts.ToList()) copy.Shortcuts.Add(shortcut);
            return copy;
        }

        internal override void OnItemClick()
        {
            if (!Enabled) return;
            if (AutoCheckOnClick) Checked = !Checked;
            base.OnItemClick();
            m_Command?.Execute(this);
        }

        internal override ToolStripItem CreateView(bool inMenu)
        {
            ToolStripItem view;
            if (inMenu || (OwnerBar != null && OwnerBar.MenuBar))
                view = new ToolStripMenuItem();
            else if (OpensPopup && AutoExpandOnClick)
                view = new ToolStripDropDownButton();
            else if (OpensPopup)
            {
                // The button part runs the item, the arrow opens its popup.
                ToolStripSplitButton split = new ToolStripSplitButton();
                split.ButtonClick += (s, e) => OnItemClick();
                view = split;
            }
            else
                view = new ToolStripButton();
            if (view is ToolStripDropDownItem dropDown) AttachPopupEvents(dropDown);
            if (!(view is ToolStripSplitButton))
                view.Click += (s, e) => { if (!OpensPopup || AutoCheckOnClick || Command != null) OnItemClick(); };
            return view;
        }

        internal override void ApplyTo(ToolStripItem view)
        {
            base.ApplyTo(view);
            view.Text = Text;
            view.Enabled = Enabled;
            view.Image = m_Image ?? m_ImageSmall ?? m_Command?.Image ?? m_Icon?.ToBitmap();
            view.DisplayStyle = view is ToolStripMenuItem || m_ButtonStyleSet || view.Image == null ? ToolStripItemDisplayStyle.ImageAndText : ToolStripItemDisplayStyle.Image;
            bool isChecked = m_Checked || (m_Command != null && m_Command.Checked);
            if (view is ToolStripMenuItem menuItem)
            {
                menuItem.Checked = isChecked;
                Keys keys = Shortcuts.Count > 0 ? ShortcutsCollection.ToKeys(Shortcuts[0]) : Keys.None;
                try { menuItem.ShortcutKeys = keys; } catch (InvalidEnumArgumentException) { menuItem.ShortcutKeyDisplayString = Shortcuts[0].ToString(); }
            }
            else if (view is ToolStripButton button)
                button.Checked = isChecked;
            if (m_Command != null && !m_Command.Visible) view.Visible = false;
        }
    }

    public class LabelItem : BaseItem
    {
        internal override ToolStripItem CreateView(bool inMenu) => new ToolStripLabel();
    }

    /// <summary>A text box in a bar; the text typed in is kept in Text.</summary>
    public class TextBoxItem : BaseItem
    {
        public int TextBoxWidth { get; set; } = 64;
        /// <summary>
        /// The stub stores this value but never uses it, and no watermark is drawn. The real
        /// TextBoxItem colours its watermark text with it.
        /// </summary>
        public Color WatermarkColor { get; set; }

        internal override ToolStripItem CreateView(bool inMenu)
        {
            ToolStripTextBox box = new ToolStripTextBox();
            box.TextChanged += (s, e) =>
            {
                if (box.Text == base.Text) return;
                base.Text = box.Text;
            };
            return box;
        }

        internal override void ApplyTo(ToolStripItem view)
        {
            if (view.Text != (Text ?? string.Empty)) view.Text = Text;
            view.Enabled = Enabled;
            view.Visible = Visible;
            view.ToolTipText = Tooltip;
            ((ToolStripTextBox)view).Size = new Size(TextBoxWidth, view.Height);
        }
    }

    /// <summary>The drop-down at the end of a bar that lets the user show or hide the bar's items.</summary>
    public class CustomizeItem : BaseItem
    {
        internal override ToolStripItem CreateView(bool inMenu)
        {
            ToolStripDropDownButton view = new ToolStripDropDownButton { Text = "»", DisplayStyle = ToolStripItemDisplayStyle.Text, Alignment = ToolStripItemAlignment.Right };
            view.DropDownItems.Add(new ToolStripMenuItem());
            view.DropDownOpening += (s, e) =>
            {
                view.DropDownItems.Clear();
                if (OwnerBar == null) return;
                foreach (BaseItem item in OwnerBar.Items)
                {
                    if (item == this) continue;
                    BaseItem target = item;
                    ToolStripMenuItem entry = new ToolStripMenuItem(item.Text ?? item.Name) { Checked = item.Visible, CheckOnClick = true };
                    entry.CheckedChanged += (s2, e2) => target.Visible = entry.Checked;
                    view.DropDownItems.Add(entry);
                }
            };
            return view;
        }

        internal override void ApplyTo(ToolStripItem view)
        {
            view.Enabled = Enabled;
            view.Visible = Visible;
            view.ToolTipText = Tooltip;
        }
    }

    /// <summary>An action shared by several items: Executed runs when any of them is chosen.</summary>
    public class Command : Component
    {
        string m_Text;
        Image m_Image;
        bool m_Enabled = true, m_Checked, m_Visible = true;

        /// <summary>Raised when a value the items follow changes.</summary>
        internal event Action Changed;
        /// <summary>Raised when Text is set: the items take it.</summary>
        internal event Action<string> TextSet;

        public Command(IContainer container) { container?.Add(this); }

        public string Name { get; set; }
        public string Text { get => m_Text; set { m_Text = value; TextSet?.Invoke(value); Changed?.Invoke(); } }
        public Image Image { get => m_Image; set { m_Image = value; Changed?.Invoke(); } }
        public bool Enabled { get => m_Enabled; set { m_Enabled = value; Changed?.Invoke(); } }
        public bool Checked { get => m_Checked; set { m_Checked = value; Changed?.Invoke(); } }
        public bool Visible { get => m_Visible; set { m_Visible = value; Changed?.Invoke(); } }

        public event EventHandler Executed;

        internal void Execute(object sender)
        {
            if (m_Enabled) Executed?.Invoke(sender, EventArgs.Empty);
        }
    }
}
