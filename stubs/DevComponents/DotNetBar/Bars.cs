// Stand-in for DevComponents DotNetBar: bars, dock sites, context menus and the bar manager with its layout strings, on ToolStrip.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;

namespace DevComponents.DotNetBar
{
    public enum eDotNetBarStyle { StyleManagerControlled, Office2007, Office2010, VS2012, Metro }
    public enum eDockSide { Top, Document }
    public enum eGrabHandleStyle { ResizeHandle }

    /// <summary>A toolbar or menu bar showing its Items.</summary>
    public class Bar : ToolStrip, ISupportInitialize
    {
        bool m_MenuBar, m_Shown = true;
        int m_InitCount;

        public Bar() { Items = new SubItemsCollection(this); }

        public new SubItemsCollection Items { get; }
        public bool MenuBar { get => m_MenuBar; set { m_MenuBar = value; RebuildItems(); } }
        public bool AntiAlias { get; set; }
        public bool CanAutoHide { get; set; }
        public bool CanHide { get; set; }
        public int DockLine { get; set; }
        public int DockOffset { get; set; }
        public eDockSide DockSide { get; set; }
        public eGrabHandleStyle GrabHandleStyle { get; set; }
        public bool Stretch { get; set; }
        /// <summary>
        /// Style is only stored, so the bar draws as a plain ToolStrip. DotNetBar draws the bar in
        /// the chosen style.
        /// </summary>
        public eDotNetBarStyle Style { get; set; }

        /// <summary>Whether the bar is meant to show, also while its form is hidden.</summary>
        internal bool Shown => m_Shown;

        protected override void SetVisibleCore(bool value) { m_Shown = value; base.SetVisibleCore(value); }

        public void BeginInit() => m_InitCount++;
        public void EndInit() { if (--m_InitCount == 0) RebuildItems(); }

        /// <summary>Builds the views of the items again and lays the bar out.</summary>
        public void RecalcLayout() { RebuildItems(); PerformLayout(); }

        internal virtual void RebuildItems()
        {
            if (m_InitCount > 0) return;
            SuspendLayout();
            BaseItem.ReleaseViews(base.Items);
            BaseItem.FillItems(base.Items, Items, false);
            // Toolbar buttons show no shortcut; hidden entries let the form's key handling find them.
            if (!m_MenuBar)
                foreach (ButtonItem item in Items.OfType<ButtonItem>().Where(i => i.Shortcuts.Count > 0))
                    base.Items.Add(new ShortcutEntry(item));
            ResumeLayout();
        }

        /// <summary>Runs its toolbar button when one of the button's shortcuts is pressed in the bar's form.</summary>
        sealed class ShortcutEntry : ToolStripMenuItem
        {
            readonly ButtonItem m_Item;

            public ShortcutEntry(ButtonItem item)
            {
                m_Item = item;
                Visible = false;
                ShortcutKeys = ShortcutsCollection.ToKeys(item.Shortcuts[0]);
            }

            protected override bool ProcessCmdKey(ref Message m, Keys keyData)
            {
                Bar bar = Owner as Bar;
                if (bar == null || !bar.Enabled || !m_Item.Visible || !m_Item.Enabled || Control.FromHandle(m.HWnd)?.FindForm() != bar.FindForm()
                    || !m_Item.Shortcuts.ToList().Exists(s => ShortcutsCollection.ToKeys(s) == keyData))
                    return false;
                m_Item.OnItemClick();
                return true;
            }
        }
    }

    /// <summary>Holds the popup menus of its Items and attaches them to controls as their context menu; it shows nothing itself.</summary>
    public class ContextMenuBar : Bar
    {
        readonly Dictionary<Control, ContextMenuStrip> m_Menus = new Dictionary<Control, ContextMenuStrip>();

        public ContextMenuBar() { base.Visible = false; }

        protected override void SetVisibleCore(bool value) => base.SetVisibleCore(false);

        internal override void RebuildItems() { }

        /// <summary>Makes the SubItems of the item the context menu of the control.</summary>
        public void SetContextMenuEx(Control control, BaseItem item)
        {
            if (m_Menus.TryGetValue(control, out ContextMenuStrip old))
            {
                BaseItem oldItem = (BaseItem)old.Tag;
                oldItem.Strips.Remove(old);
                BaseItem.ReleaseViews(old.Items);
                m_Menus.Remove(control);
                if (control.ContextMenuStrip == old) control.ContextMenuStrip = null;
                old.Dispose();
            }
            if (item == null) return;
            ContextMenuStrip strip = new ContextMenuStrip { Tag = item };
            BaseItem.FillItems(strip.Items, item.SubItems, true);
            item.Strips.Add(strip);
            if (item is PopupItem popup)
            {
                strip.Opening += (s, e) =>
                {
                    popup.SourceControl = control;
                    popup.RaisePopupOpen();
                    e.Cancel = strip.Items.Count == 0;
                };
                strip.Closed += (s, e) => popup.RaisePopupFinalized();
            }
            m_Menus[control] = strip;
            control.ContextMenuStrip = strip;
        }
    }

    public class DocumentDockContainer { }

    /// <summary>A docked strip along a side of the form that holds bars: one row for each DockLine, the bars
    /// of a row side by side from their DockOffset.</summary>
    public class DockSite : Control
    {
        public DocumentDockContainer DocumentDockContainer { get; set; }

        protected override void OnControlAdded(ControlEventArgs e)
        {
            if (e.Control is Bar)
                e.Control.Dock = DockStyle.None;
            base.OnControlAdded(e);
        }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            if (!Controls.OfType<Bar>().Any())
            {
                base.OnLayout(levent);
                return;
            }
            int y = 0;
            foreach (IGrouping<int, Bar> line in Controls.OfType<Bar>().Where(b => b.Shown).GroupBy(b => b.DockLine).OrderBy(g => g.Key))
            {
                int x = 0, height = 0;
                foreach (Bar bar in line.OrderBy(b => b.DockOffset))
                {
                    x = Math.Max(x, bar.DockOffset);
                    // Each bar takes its preferred size and Stretch is never applied. In DotNetBar
                    // a stretched bar fills the width of its dock site.
                    bar.Bounds = new Rectangle(new Point(x, y), bar.GetPreferredSize(Size.Empty));
                    x += bar.Width;
                    height = Math.Max(height, bar.Height);
                }
                y += height;
            }
            if (Dock == DockStyle.Top || Dock == DockStyle.Bottom)
                Height = y;
        }
    }

    /// <summary>Knows the dock sites of a form; keeps the bar layout (which bars show, where) and the item
    /// definition (which items show) as strings the program stores and gives back.</summary>
    public class DotNetBarManager : Component
    {
        public DotNetBarManager(IContainer container) { container?.Add(this); }

        public DockSite TopDockSite { get; set; }
        public DockSite BottomDockSite { get; set; }
        public DockSite LeftDockSite { get; set; }
        public DockSite RightDockSite { get; set; }
        public DockSite ToolbarTopDockSite { get; set; }
        public DockSite ToolbarBottomDockSite { get; set; }
        public DockSite ToolbarLeftDockSite { get; set; }
        public DockSite ToolbarRightDockSite { get; set; }
        public Form ParentForm { get; set; }
        public string LicenseKey { get; set; }
        /// <summary>
        /// The manager's Style is only stored here. DotNetBar applies it to the bars it manages.
        /// </summary>
        public eDotNetBarStyle Style { get; set; }

        IEnumerable<DockSite> Sites => new[] { TopDockSite, BottomDockSite, LeftDockSite, RightDockSite, ToolbarTopDockSite, ToolbarBottomDockSite, ToolbarLeftDockSite, ToolbarRightDockSite }.Where(s => s != null);

        IEnumerable<Bar> Bars => Sites.SelectMany(s => s.Controls.OfType<Bar>()).ToList();

        /// <summary>Where each bar is: its dock site, position and visibility.</summary>
        public string LayoutDefinition
        {
            get => new XElement("layout", Bars.Select(b => new XElement("bar",
                new XAttribute("name", b.Name ?? string.Empty), new XAttribute("site", b.Parent?.Name ?? string.Empty),
                new XAttribute("visible", b.Shown), new XAttribute("line", b.DockLine), new XAttribute("offset", b.DockOffset)))).ToString(SaveOptions.DisableFormatting);
            set
            {
                XElement root = Parse(value);
                if (root == null) return;
                List<Bar> bars = Bars.ToList();
                foreach (XElement e in root.Elements("bar"))
                {
                    Bar bar = bars.FirstOrDefault(b => b.Name == (string)e.Attribute("name"));
                    if (bar == null) continue;
                    DockSite site = Sites.FirstOrDefault(s => s.Name == (string)e.Attribute("site"));
                    if (site != null && bar.Parent != site) site.Controls.Add(bar);
                    bar.Visible = (bool?)e.Attribute("visible") ?? true;
                    bar.DockLine = (int?)e.Attribute("line") ?? bar.DockLine;
                    bar.DockOffset = (int?)e.Attribute("offset") ?? bar.DockOffset;
                    bar.Parent?.PerformLayout();
                }
            }
        }

        /// <summary>Which items of each bar are shown.</summary>
        public string Definition
        {
            get => new XElement("definition", Bars.Select(b => new XElement("bar", new XAttribute("name", b.Name ?? string.Empty),
                b.Items.Where(i => i.Name != null).Select(i => new XElement("item", new XAttribute("name", i.Name), new XAttribute("visible", i.Visible)))))).ToString(SaveOptions.DisableFormatting);
            set
            {
                XElement root = Parse(value);
                if (root == null) return;
                List<Bar> bars = Bars.ToList();
                foreach (XElement e in root.Elements("bar"))
                {
                    Bar bar = bars.FirstOrDefault(b => b.Name == (string)e.Attribute("name"));
                    if (bar == null) continue;
                    foreach (XElement i in e.Elements("item"))
                    {
                        BaseItem item = bar.Items[(string)i.Attribute("name")];
                        if (item != null) item.Visible = (bool?)i.Attribute("visible") ?? true;
                    }
                }
            }
        }

        static XElement Parse(string text)
        {
            if (string.IsNullOrEmpty(text)) return null;
            try { return XElement.Parse(text); }
            catch (System.Xml.XmlException) { return null; }
        }
    }
}
