// Stand-in for TD.SandDock: the enums, docking rules, layout systems and event arguments of the dock manager.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace TD.SandDock
{
    public enum DockSituation
    {
        None,
        Docked,
        Document,
        Floating,
        Tabbed
    }

    /// <summary>
    /// This stub has no Top location, while the real ContainerDockLocation also offers Top; a
    /// layout string naming Top makes Enum.Parse in SetLayout throw here.
    /// </summary>
    public enum ContainerDockLocation
    {
        Left,
        Right,
        Bottom,
        Center
    }

    /// <summary>
    /// Only OnScreenActivate exists here; the real enum also has OnScreen and OnScreenSelect, which
    /// show a window without activating it.
    /// </summary>
    public enum WindowOpenMethod
    {
        OnScreenActivate
    }

    public enum DockControlCloseAction
    {
        HideOnly,
        Dispose
    }

    public enum ContextMenuContext
    {
        DockControlTabStrip
    }

    /// <summary>
    /// Where the user may move a window. The stand-in has no drag docking, so the rules are only
    /// kept for the code that reads them back.
    /// </summary>
    public class DockingRules
    {
        public bool AllowDockLeft { get; set; } = true;
        public bool AllowDockRight { get; set; } = true;
        public bool AllowDockTop { get; set; } = true;
        public bool AllowDockBottom { get; set; } = true;
        public bool AllowTab { get; set; } = true;
        public bool AllowFloat { get; set; } = true;
    }

    /// <summary>
    /// In this stub a split layout only keeps its working size and orientation; the real
    /// SplitLayoutSystem also holds the child layout systems that share its space.
    /// </summary>
    public class SplitLayoutSystem
    {
        public SplitLayoutSystem(SizeF workingSize, Orientation splitMode)
        {
            WorkingSize = workingSize;
            SplitMode = splitMode;
        }

        public SizeF WorkingSize { get; set; }
        public Orientation SplitMode { get; set; }
    }

    /// <summary>
    /// One tab strip of windows: every window sits on its own tab page.
    /// </summary>
    public class ControlLayoutSystem
    {
        private readonly DockContainer m_Container;
        private readonly TabControl m_Tabs;

        internal ControlLayoutSystem(DockContainer container, TabControl tabs)
        {
            m_Container = container;
            m_Tabs = tabs;
            m_Tabs.ImageList = new ImageList { ColorDepth = ColorDepth.Depth32Bit };
            m_Tabs.SelectedIndexChanged += (s, e) =>
            {
                if (SelectedControl != null) SelectedControl.Manager?.OnActivated(SelectedControl);
            };
            m_Tabs.MouseUp += Tabs_MouseUp;
        }

        public DockControlCollection Controls =>
            new DockControlCollection(m_Tabs.TabPages.Cast<TabPage>().Select(p => (DockControl)p.Tag).ToList());

        public DockControl SelectedControl => (DockControl)m_Tabs.SelectedTab?.Tag;

        internal void Add(DockControl dockControl)
        {
            var page = new TabPage { Tag = dockControl };
            dockControl.Dock = DockStyle.Fill;
            page.Controls.Add(dockControl);
            m_Tabs.TabPages.Add(page);
            dockControl.LayoutSystem = this;
            UpdateTab(dockControl);
            m_Container.SetShown(true);
        }

        internal void Remove(DockControl dockControl)
        {
            dockControl.LayoutSystem = null;
            // While the host form is being disposed the pages go first and nothing is left to undo.
            var page = dockControl.Parent as TabPage;
            if (page == null || m_Tabs.IsDisposed || m_Tabs.Disposing) return;
            page.Controls.Remove(dockControl);
            m_Tabs.TabPages.Remove(page);
            page.Dispose();
            m_Tabs.ImageList.Images.RemoveByKey(ImageKey(dockControl));
            if (m_Tabs.TabCount == 0) m_Container.SetShown(false);
        }

        internal void Select(DockControl dockControl)
        {
            m_Tabs.SelectedTab = (TabPage)dockControl.Parent;
        }

        internal void UpdateTab(DockControl dockControl)
        {
            var page = (TabPage)dockControl.Parent;
            var key = ImageKey(dockControl);
            page.Text = dockControl.TabText;
            m_Tabs.ImageList.Images.RemoveByKey(key);
            if (dockControl.TabImage != null) m_Tabs.ImageList.Images.Add(key, dockControl.TabImage);
            page.ImageKey = dockControl.TabImage != null ? key : string.Empty;
        }

        private static string ImageKey(DockControl dockControl)
        {
            return RuntimeHelpers.GetHashCode(dockControl).ToString();
        }

        private void Tabs_MouseUp(object sender, MouseEventArgs e)
        {
            // Right click asks the manager's owner for a tab strip menu; middle click closes the tab.
            for (int i = 0; i < m_Tabs.TabCount; i++)
            {
                if (!m_Tabs.GetTabRect(i).Contains(e.Location)) continue;
                var dockControl = (DockControl)m_Tabs.TabPages[i].Tag;
                if (e.Button == MouseButtons.Right)
                    dockControl.Manager?.OnShowControlContextMenu(new ShowControlContextMenuEventArgs(ContextMenuContext.DockControlTabStrip, e.Location));
                else if (e.Button == MouseButtons.Middle && dockControl.AllowClose)
                    dockControl.Close();
                return;
            }
        }

        public class DockControlCollection : ReadOnlyCollection<DockControl>
        {
            internal DockControlCollection(IList<DockControl> list) : base(list)
            {
            }
        }
    }

    public class DockControlEventArgs : EventArgs
    {
        public DockControlEventArgs(DockControl dockControl)
        {
            DockControl = dockControl;
        }

        public DockControl DockControl { get; }
    }

    public delegate void DockControlClosingEventHandler(object sender, DockControlClosingEventArgs e);

    public class DockControlClosingEventArgs : CancelEventArgs
    {
        public DockControlClosingEventArgs(DockControl dockControl)
        {
            DockControl = dockControl;
        }

        public DockControl DockControl { get; }
    }

    public class ResolveDockControlEventArgs : EventArgs
    {
        public ResolveDockControlEventArgs(Guid guid)
        {
            Guid = guid;
        }

        public Guid Guid { get; }

        /// <summary>The window to restore for <see cref="Guid"/>; left null, the saved window is skipped.</summary>
        public DockControl DockControl { get; set; }
    }

    public class ShowControlContextMenuEventArgs : EventArgs
    {
        public ShowControlContextMenuEventArgs(ContextMenuContext context, Point position)
        {
            Context = context;
            Position = position;
        }

        public ContextMenuContext Context { get; }
        public Point Position { get; }
    }
}

namespace TD.SandDock.Rendering
{
    public enum BorderStyle
    {
        None,
        Flat
    }

    /// <summary>Draws nothing itself: the tabs are plain Windows Forms tab controls.</summary>
    public class RendererBase
    {
    }

    public class Office2007Renderer : RendererBase
    {
    }
}
