// Stand-in for TD.SandDock: the dock manager, with tab-strip panels on the sides and centre of its container and a layout string of the open windows.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using TD.SandDock.Rendering;

namespace TD.SandDock
{
    public class SandDockManager : Component
    {
        private readonly List<DockControl> m_DockControls = new List<DockControl>();
        private readonly List<DockControl> m_RecentlyUsed = new List<DockControl>();
        private readonly Dictionary<ContainerDockLocation, DockContainer> m_Containers = new Dictionary<ContainerDockLocation, DockContainer>();
        private DockControl m_ActiveControl;

        /// <summary>Takes the licence key and does nothing with it.</summary>
        public static void ActivateProduct(string licenseKey)
        {
        }

        public event EventHandler<DockControlEventArgs> DockControlActivated;
        public event EventHandler<DockControlEventArgs> DockControlAdded;
        public event DockControlClosingEventHandler DockControlClosing;
        public event EventHandler<ShowControlContextMenuEventArgs> ShowControlContextMenu;
        /// <summary>Asks for a window named in a layout that the manager does not know.</summary>
        public event EventHandler<ResolveDockControlEventArgs> ResolveDockControl;

        /// <summary>The control the dock panels are added to; the owner form when not set.</summary>
        public Control DockSystemContainer { get; set; }
        public Form OwnerForm { get; set; }
        public RendererBase Renderer { get; set; }
        public bool IntegralClose { get; set; }
        public bool SelectTabsOnDrag { get; set; }
        /// <summary>Whether the layout string also names the windows open as documents.</summary>
        public bool SerializeTabbedDocuments { get; set; }

        /// <summary>The centre container of the documents; null until the first document opens.</summary>
        public DockContainer DocumentContainer =>
            m_Containers.TryGetValue(ContainerDockLocation.Center, out var container) ? container : null;

        /// <summary>The selected document tab, or null when no document is open.</summary>
        public DockControl ActiveTabbedDocument => DocumentContainer?.LayoutSystemOfTabs.SelectedControl;

        /// <summary>The open windows, in the order they were given to the manager.</summary>
        public DockControl[] GetDockControls()
        {
            return m_DockControls.Where(d => d.IsOpen).ToArray();
        }

        public DockControl FindMostRecentlyUsedWindow()
        {
            return m_RecentlyUsed.FirstOrDefault(d => d.IsOpen);
        }

        /// <summary>
        /// An XML string naming each open window by Guid with its place: side or centre tab strip
        /// (in tab order) or floating bounds, and whether its tab is the selected one.
        /// </summary>
        public string GetLayout()
        {
            var tabbed = m_Containers.Values.SelectMany(c => c.LayoutSystemOfTabs.Controls);
            var floating = m_DockControls.Where(d => d.DockSituation == DockSituation.Floating);
            var root = new XElement("layout");
            foreach (var dockControl in tabbed.Concat(floating))
            {
                if (!dockControl.PersistState) continue;
                if (!SerializeTabbedDocuments && dockControl.DockSituation == DockSituation.Document) continue;
                root.Add(new XElement("window",
                    new XAttribute("guid", dockControl.Guid),
                    new XAttribute("situation", dockControl.DockSituation),
                    new XAttribute("location", dockControl.DockLocation),
                    new XAttribute("x", dockControl.FloatingLocation.X),
                    new XAttribute("y", dockControl.FloatingLocation.Y),
                    new XAttribute("width", dockControl.FloatingSize.Width),
                    new XAttribute("height", dockControl.FloatingSize.Height),
                    new XAttribute("selected", dockControl.LayoutSystem == null || dockControl.LayoutSystem.SelectedControl == dockControl)));
            }
            return root.ToString();
        }

        /// <summary>
        /// Reopens the windows a layout string names, each where it was. A window is looked up among
        /// the manager's windows by Guid, else asked for through ResolveDockControl; one that
        /// nobody supplies is skipped. Windows the string does not name stay as they are.
        /// </summary>
        public void SetLayout(string layout)
        {
            var selected = new List<DockControl>();
            foreach (var window in XElement.Parse(layout).Elements("window"))
            {
                var guid = new Guid((string)window.Attribute("guid"));
                var dockControl = m_DockControls.FirstOrDefault(d => d.Guid == guid);
                if (dockControl == null)
                {
                    var e = new ResolveDockControlEventArgs(guid);
                    ResolveDockControl?.Invoke(this, e);
                    dockControl = e.DockControl;
                }
                if (dockControl == null || dockControl.IsDisposed) continue;

                dockControl.Manager = this;
                dockControl.FloatingLocation = new System.Drawing.Point((int)window.Attribute("x"), (int)window.Attribute("y"));
                dockControl.FloatingSize = new System.Drawing.Size((int)window.Attribute("width"), (int)window.Attribute("height"));
                var situation = (DockSituation)Enum.Parse(typeof(DockSituation), (string)window.Attribute("situation"));
                if (situation == DockSituation.Floating)
                    dockControl.OpenFloating(WindowOpenMethod.OnScreenActivate);
                else
                    dockControl.OpenDocked((ContainerDockLocation)Enum.Parse(typeof(ContainerDockLocation), (string)window.Attribute("location")), WindowOpenMethod.OnScreenActivate);
                if ((bool)window.Attribute("selected")) selected.Add(dockControl);
            }
            foreach (var dockControl in selected)
            {
                dockControl.Activate();
            }
        }

        internal void Register(DockControl dockControl)
        {
            m_DockControls.Add(dockControl);
            DockControlAdded?.Invoke(this, new DockControlEventArgs(dockControl));
        }

        internal void Unregister(DockControl dockControl)
        {
            m_DockControls.Remove(dockControl);
            OnClosed(dockControl);
        }

        internal void OnClosed(DockControl dockControl)
        {
            m_RecentlyUsed.Remove(dockControl);
            if (m_ActiveControl == dockControl) m_ActiveControl = null;
        }

        internal void OnActivated(DockControl dockControl)
        {
            m_RecentlyUsed.Remove(dockControl);
            m_RecentlyUsed.Insert(0, dockControl);
            if (m_ActiveControl == dockControl) return;
            m_ActiveControl = dockControl;
            DockControlActivated?.Invoke(this, new DockControlEventArgs(dockControl));
        }

        internal void OnDockControlClosing(DockControlClosingEventArgs e)
        {
            DockControlClosing?.Invoke(this, e);
        }

        internal void OnShowControlContextMenu(ShowControlContextMenuEventArgs e)
        {
            ShowControlContextMenu?.Invoke(this, e);
        }

        /// <summary>The tab strip of a side or of the centre; its panel is made on first use.</summary>
        internal ControlLayoutSystem LayoutSystemAt(ContainerDockLocation location)
        {
            if (!m_Containers.TryGetValue(location, out var container))
            {
                var host = DockSystemContainer ?? OwnerForm;
                container = new DockContainer(this, location);
                m_Containers.Add(location, container);
                host.Controls.Add(container);
                // The newest side panel docks inside the bars and panels already there, its
                // splitter inside it, and the centre fills what is left.
                container.BringToFront();
                if (container.Splitter != null)
                {
                    host.Controls.Add(container.Splitter);
                    container.Splitter.BringToFront();
                }
                DocumentContainer?.BringToFront();
            }
            return container.LayoutSystemOfTabs;
        }
    }

    /// <summary>A panel docked to one side, or filling the centre, holding one tab strip of windows.</summary>
    public class DockContainer : ContainerControl
    {
        public DockContainer()
        {
        }

        internal DockContainer(SandDockManager manager, ContainerDockLocation location)
        {
            Manager = manager;
            var tabs = new TabControl { Dock = DockStyle.Fill };
            Controls.Add(tabs);
            LayoutSystemOfTabs = new ControlLayoutSystem(this, tabs);
            switch (location)
            {
                case ContainerDockLocation.Left:
                    Dock = DockStyle.Left;
                    break;
                case ContainerDockLocation.Right:
                    Dock = DockStyle.Right;
                    break;
                case ContainerDockLocation.Bottom:
                    Dock = DockStyle.Bottom;
                    break;
                default:
                    Dock = DockStyle.Fill;
                    break;
            }
            if (location != ContainerDockLocation.Center)
            {
                Size = new System.Drawing.Size(250, 200);
                Splitter = new Splitter { Dock = Dock };
            }
        }

        public int ContentSize { get; set; }
        public SplitLayoutSystem LayoutSystem { get; set; }
        public SandDockManager Manager { get; set; }

        internal ControlLayoutSystem LayoutSystemOfTabs { get; }
        internal Splitter Splitter { get; }

        /// <summary>A side panel and its splitter are hidden while no window is docked there.</summary>
        internal void SetShown(bool shown)
        {
            if (Splitter == null) return;
            Visible = shown;
            Splitter.Visible = shown;
        }
    }
}
