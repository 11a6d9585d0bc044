// Stand-in for TD.SandDock: dockable windows hosted on tab pages of the manager's panels or in small floating forms.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace TD.SandDock
{
    public class DockControl : ContainerControl
    {
        private SandDockManager m_Manager;
        private FloatingForm m_FloatingForm;
        private Image m_TabImage;
        private string m_TabText;
        private Point m_FloatingLocation;
        private Size m_FloatingSize;
        private bool m_LastFloating;
        private ContainerDockLocation m_LastLocation = ContainerDockLocation.Right;

        public DockControl()
        {
            Guid = Guid.NewGuid();
            m_FloatingSize = DefaultSize;
        }

        public event DockControlClosingEventHandler Closing;
        public event EventHandler Closed;
        public event EventHandler DockSituationChanged;

        /// <summary>Names the window in the saved layout.</summary>
        public Guid Guid { get; set; }

        public SandDockManager Manager
        {
            get { return m_Manager; }
            set
            {
                if (m_Manager == value) return;
                m_Manager?.Unregister(this);
                m_Manager = value;
                m_Manager?.Register(this);
            }
        }

        public Image TabImage
        {
            get { return m_TabImage; }
            set
            {
                m_TabImage = value;
                LayoutSystem?.UpdateTab(this);
            }
        }

        /// <summary>The tab caption; the window's Text while none is set.</summary>
        public string TabText
        {
            get { return string.IsNullOrEmpty(m_TabText) ? Text : m_TabText; }
            set
            {
                m_TabText = value;
                LayoutSystem?.UpdateTab(this);
            }
        }

        /// <summary>
        /// These rules are never consulted here, since no window can be dragged. The library
        /// applies them to where the user may dock or float a window.
        /// </summary>
        public DockingRules DockingRules { get; } = new DockingRules();
        public bool ShowOptions { get; set; } = true;
        public bool PersistState { get; set; } = true;
        public bool AllowClose { get; set; } = true;
        public bool CloseOnEscapeWhenFloating { get; set; }
        /// <summary>
        /// The border style is only kept and nothing draws it here, while the library draws the
        /// chosen style around the window.
        /// </summary>
        public Rendering.BorderStyle BorderStyle { get; set; }
        public DockControlCloseAction CloseAction { get; set; }

        public Point FloatingLocation
        {
            get { return m_FloatingLocation; }
            set
            {
                m_FloatingLocation = value;
                if (m_FloatingForm != null && m_FloatingForm.Location != value) m_FloatingForm.Location = value;
            }
        }

        public Size FloatingSize
        {
            get { return m_FloatingSize; }
            set
            {
                m_FloatingSize = value;
                if (m_FloatingForm != null && m_FloatingForm.Size != value) m_FloatingForm.Size = value;
            }
        }

        /// <summary>Always false: the stand-in has no auto-hide panels.</summary>
        public bool Collapsed => false;

        public bool IsOpen { get; private set; }

        public DockSituation DockSituation { get; private set; }

        /// <summary>The tab strip holding the window; null while it floats or is closed.</summary>
        public ControlLayoutSystem LayoutSystem { get; internal set; }

        internal ContainerDockLocation DockLocation => m_LastLocation;

        protected override Size DefaultSize => new Size(250, 400);

        public Form GetFloatingForm()
        {
            return m_FloatingForm;
        }

        public void Open()
        {
            Open(WindowOpenMethod.OnScreenActivate);
        }

        /// <summary>Opens the window where it was last, or docked on the right the first time.</summary>
        public void Open(WindowOpenMethod openMethod)
        {
            if (IsOpen)
                Activate();
            else if (m_LastFloating)
                OpenFloating(openMethod);
            else
                OpenDocked(m_LastLocation, openMethod);
        }

        public void OpenDocked(ContainerDockLocation location)
        {
            OpenDocked(location, WindowOpenMethod.OnScreenActivate);
        }

        /// <summary>
        /// The open method is ignored, because Place always activates the window. The library can
        /// also open a window without selecting or activating it.
        /// </summary>
        public void OpenDocked(ContainerDockLocation location, WindowOpenMethod openMethod)
        {
            Place(location, null);
        }

        public void OpenDocument(WindowOpenMethod openMethod)
        {
            Place(ContainerDockLocation.Center, null);
        }

        public void OpenFloating(WindowOpenMethod openMethod)
        {
            var location = m_FloatingLocation;
            var owner = m_Manager?.OwnerForm;
            if (location == Point.Empty && owner != null)
            {
                location = new Point(owner.Left + (owner.Width - m_FloatingSize.Width) / 2,
                    owner.Top + (owner.Height - m_FloatingSize.Height) / 2);
            }
            Place(m_LastLocation, new Rectangle(location, m_FloatingSize));
        }

        public void OpenFloating(Rectangle bounds, WindowOpenMethod openMethod)
        {
            if (bounds.Size.IsEmpty) bounds.Size = m_FloatingSize;
            Place(m_LastLocation, bounds);
        }

        public void Activate()
        {
            if (!IsOpen)
            {
                Open(WindowOpenMethod.OnScreenActivate);
                return;
            }
            LayoutSystem?.Select(this);
            m_FloatingForm?.Activate();
            if (!ContainsFocus) Focus();
            m_Manager?.OnActivated(this);
        }

        /// <summary>
        /// Raises Closing on the window and then on the manager; unless cancelled the window leaves
        /// the layout, raises Closed and, with CloseAction Dispose, is disposed.
        /// </summary>
        public void Close()
        {
            if (!IsOpen) return;
            var e = new DockControlClosingEventArgs(this);
            Closing?.Invoke(this, e);
            if (!e.Cancel) m_Manager?.OnDockControlClosing(e);
            if (e.Cancel) return;

            Detach();
            IsOpen = false;
            DockSituation = DockSituation.None;
            Visible = false;
            m_Manager?.OnClosed(this);
            Closed?.Invoke(this, EventArgs.Empty);
            if (CloseAction == DockControlCloseAction.Dispose) Dispose();
        }

        private void Place(ContainerDockLocation location, Rectangle? floatingBounds)
        {
            var oldSituation = DockSituation;
            Detach();
            m_LastFloating = floatingBounds.HasValue;
            if (floatingBounds.HasValue)
            {
                m_FloatingLocation = floatingBounds.Value.Location;
                m_FloatingSize = floatingBounds.Value.Size;
                m_FloatingForm = new FloatingForm(this, floatingBounds.Value);
                DockSituation = DockSituation.Floating;
            }
            else
            {
                m_LastLocation = location;
                m_Manager.LayoutSystemAt(location).Add(this);
                DockSituation = location == ContainerDockLocation.Center ? DockSituation.Document : DockSituation.Docked;
            }
            IsOpen = true;
            Visible = true;
            // before the floating window shows: handlers set up its window (owner, border, icon), which
            // Mono does not apply to a shown window (one whose owner is cleared stays unmapped)
            if (oldSituation != DockSituation) DockSituationChanged?.Invoke(this, EventArgs.Empty);
            m_FloatingForm?.Show();
            Activate();
        }

        private void Detach()
        {
            LayoutSystem?.Remove(this);
            if (m_FloatingForm != null)
            {
                var form = m_FloatingForm;
                m_FloatingForm = null;
                form.Release();
            }
        }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            LayoutSystem?.UpdateTab(this);
            if (m_FloatingForm != null) m_FloatingForm.Text = Text;
        }

        protected override void OnEnter(EventArgs e)
        {
            base.OnEnter(e);
            if (IsOpen) m_Manager?.OnActivated(this);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                Detach();
                IsOpen = false;
                Manager = null;
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Each floating window gets a form of its own here. The library's floating containers can
        /// hold several windows as tabs.
        /// </summary>
        private class FloatingForm : Form
        {
            private readonly DockControl m_DockControl;
            private bool m_UserClosing;

            internal FloatingForm(DockControl dockControl, Rectangle bounds)
            {
                m_DockControl = dockControl;
                FormBorderStyle = FormBorderStyle.SizableToolWindow;
                ShowInTaskbar = false;
                StartPosition = FormStartPosition.Manual;
                Bounds = bounds;
                Text = dockControl.Text;
                Owner = dockControl.Manager?.OwnerForm;
                // as a window ends with its owner window, the floating window goes with the main window
                if (Owner != null) Owner.FormClosed += Owner_FormClosed;
                dockControl.Dock = DockStyle.Fill;
                Controls.Add(dockControl);
            }

            /// <summary>Gives the window back; the form goes away unless it is already closing.</summary>
            internal void Release()
            {
                if (Owner != null) Owner.FormClosed -= Owner_FormClosed;
                Controls.Remove(m_DockControl);
                if (!m_UserClosing) Dispose();
            }

            private void Owner_FormClosed(object sender, FormClosedEventArgs e)
            {
                m_DockControl.Dispose();
            }

            protected override void OnFormClosing(FormClosingEventArgs e)
            {
                base.OnFormClosing(e);
                // Only the user's close goes through the window; an owner or application closing
                // leaves it to the layout that is saved then.
                if (e.Cancel || e.CloseReason != CloseReason.UserClosing || m_DockControl.m_FloatingForm != this) return;
                if (!m_DockControl.AllowClose)
                {
                    e.Cancel = true;
                    return;
                }
                m_UserClosing = true;
                m_DockControl.Close();
                m_UserClosing = false;
                // Still hosted here means a Closing handler cancelled.
                e.Cancel = m_DockControl.m_FloatingForm == this;
            }

            protected override bool ProcessDialogKey(Keys keyData)
            {
                if (keyData == Keys.Escape && m_DockControl.CloseOnEscapeWhenFloating)
                {
                    Close();
                    return true;
                }
                return base.ProcessDialogKey(keyData);
            }

            protected override void OnActivated(EventArgs e)
            {
                base.OnActivated(e);
                if (m_DockControl.m_FloatingForm == this) m_DockControl.Manager?.OnActivated(m_DockControl);
            }

            protected override void OnLocationChanged(EventArgs e)
            {
                base.OnLocationChanged(e);
                if (m_DockControl.m_FloatingForm == this && WindowState == FormWindowState.Normal)
                    m_DockControl.m_FloatingLocation = Location;
            }

            protected override void OnSizeChanged(EventArgs e)
            {
                base.OnSizeChanged(e);
                if (m_DockControl.m_FloatingForm == this && WindowState == FormWindowState.Normal)
                    m_DockControl.m_FloatingSize = Size;
            }
        }
    }

    public class DockableWindow : DockControl
    {
    }
}
