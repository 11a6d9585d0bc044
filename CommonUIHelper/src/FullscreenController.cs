/*
 * FullscreenController saves the form's border, bounds and TopMost, stretches it borderless over
 * the chosen area and hands that area to its FullscreenBar; Restore puts the saved values back.
 * The bar is an owned borderless form polled by a 250 ms timer, and its buttons and title only
 * raise events with the bar as sender, so minimizing, toggling and closing are up to their
 * handlers.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace CommonUIHelper
{
    /// <summary>
    /// Puts a form into fullscreen (its screen, all screens, or given bounds) and back, and shows
    /// a title bar at the top centre with the form's icon and title, minimize, leave-fullscreen
    /// and close. An unpinned bar hides after a few seconds and comes back when the mouse
    /// touches the top edge.
    /// </summary>
    public class FullscreenController : IDisposable
    {
        private readonly Form m_Form;
        private FormBorderStyle m_OldBorderStyle;
        private Rectangle m_OldBounds;
        private bool m_OldTopMost;

        public FullscreenController(Form form)
        {
            m_Form = form;
            Bar = new FullscreenBar(form);
        }

        public FullscreenBar Bar { get; private set; }

        /// <summary>The area to cover for a multi-monitor session; empty means none.</summary>
        public Rectangle MultiMonBounds { get; set; }

        public bool IsFullscreen { get; private set; }

        public void Fullscreen(bool span, bool onlyWorkArea, bool pinBar, bool multiMonitor)
        {
            // State is saved only on entering fullscreen, so calling Fullscreen again to switch
            // area keeps the windowed values Restore needs.
            if (!IsFullscreen)
            {
                m_OldBorderStyle = m_Form.FormBorderStyle;
                m_OldBounds = m_Form.Bounds;
                m_OldTopMost = m_Form.TopMost;
            }

            Rectangle bounds;
            // Multi-monitor bounds win when set; spanning unions every screen, e.g. two 1920x1080
            // screens at x 0 and 1920 give 0,0,3840,1080.
            if (multiMonitor && !MultiMonBounds.IsEmpty)
                bounds = MultiMonBounds;
            else if (span)
            {
                bounds = Rectangle.Empty;
                foreach (Screen screen in Screen.AllScreens)
                    bounds = bounds.IsEmpty ? Area(screen, onlyWorkArea) : Rectangle.Union(bounds, Area(screen, onlyWorkArea));
            }
            else
                bounds = Area(Screen.FromControl(m_Form), onlyWorkArea);

            m_Form.FormBorderStyle = FormBorderStyle.None;
            m_Form.Bounds = bounds;
            // TopMost is set only when the whole screen area is covered; in work-area mode the
            // form stays an ordinary window.
            m_Form.TopMost = !onlyWorkArea;
            IsFullscreen = true;
            Bar.ShowOn(bounds, pinBar);
        }

        public void Restore()
        {
            if (!IsFullscreen)
                return;
            // Restore does nothing when not fullscreen; the border comes back before the bounds so
            // the saved outer bounds are the final size.
            Bar.Hide();
            m_Form.TopMost = m_OldTopMost;
            m_Form.FormBorderStyle = m_OldBorderStyle;
            m_Form.Bounds = m_OldBounds;
            IsFullscreen = false;
        }

        public void Dispose()
        {
            Bar.Dispose();
        }

        private static Rectangle Area(Screen screen, bool onlyWorkArea)
        {
            return onlyWorkArea ? screen.WorkingArea : screen.Bounds;
        }
    }

    public class FullscreenBar : Form
    {
        private readonly Form m_Owner;
        private readonly PictureBox m_Icon = new PictureBox { Dock = DockStyle.Left, Width = 24, SizeMode = PictureBoxSizeMode.CenterImage };
        private readonly Label m_Title = new Label { Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleCenter, ForeColor = Color.White };
        private readonly Timer m_Timer = new Timer { Interval = 250 };
        private Rectangle m_Area;
        private bool m_Pinned;
        private DateTime m_HideAt;

        public event EventHandler CloseClicked;
        public event EventHandler MinimizeClicked;
        public event EventHandler ToggleFullscreenClicked;
        public event EventHandler TitleDoubleClicked;

        public FullscreenBar(Form owner)
        {
            m_Owner = owner;
            FormBorderStyle = FormBorderStyle.None;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.Manual;
            TopMost = true;
            BackColor = Color.FromArgb(0x2C, 0x4D, 0x75);
            Size = new Size(420, 26);

            Controls.Add(m_Title);
            // Docked controls are laid out from the last added to the first, so the buttons sit
            // right to left as X, [] and _, the icon docks left, and the title, added first, fills
            // what remains.
            Controls.Add(m_Icon);
            Controls.Add(BarButton("_", (s, e) => MinimizeClicked?.Invoke(this, EventArgs.Empty)));
            Controls.Add(BarButton("[]", (s, e) => ToggleFullscreenClicked?.Invoke(this, EventArgs.Empty)));
            Controls.Add(BarButton("X", (s, e) => CloseClicked?.Invoke(this, EventArgs.Empty)));
            m_Title.DoubleClick += (s, e) => TitleDoubleClicked?.Invoke(this, EventArgs.Empty);
            m_Title.MouseUp += (s, e) =>
            {
                if (e.Button == MouseButtons.Right && ContextMenuStrip != null)
                    ContextMenuStrip.Show(m_Title, e.Location);
            };
            m_Timer.Tick += Timer_Tick;
        }

        public Image IconImage
        {
            get { return m_Icon.Image; }
            set { m_Icon.Image = value; }
        }

        internal void ShowOn(Rectangle area, bool pinned)
        {
            m_Area = area;
            m_Pinned = pinned;
            m_Title.Text = m_Owner.Text;
            // The bar is centred on the top edge of the area: a 1920-wide area at x 0 puts the
            // 420-wide bar at x 750.
            Location = new Point(area.Left + (area.Width - Width) / 2, area.Top);
            if (!Visible)
                Show(m_Owner);
            BringToFront();
            m_HideAt = DateTime.Now.AddSeconds(3);
            m_Timer.Start();
        }

        /// <summary>
        /// This hides the base Hide, so the timer stops only when called through a FullscreenBar
        /// reference, as the controller does.
        /// </summary>
        internal new void Hide()
        {
            m_Timer.Stop();
            base.Hide();
        }

        private void Timer_Tick(object sender, EventArgs e)
        {
            if (m_Pinned)
                return;
            Point mouse = Cursor.Position;
            // The pointer counts as touching when it is on the bar or within the top three pixel
            // rows of the area, e.g. Y 0 to 2 for an area starting at 0.
            bool touching = Bounds.Contains(mouse) || (mouse.Y <= m_Area.Top + 2 && mouse.X >= m_Area.Left && mouse.X < m_Area.Right);
            if (touching)
            {
                // While touched, the deadline keeps moving one second ahead, so the bar fades
                // about a second after the pointer leaves.
                m_HideAt = DateTime.Now.AddSeconds(1);
                // Fading uses Opacity instead of hiding, so the bar stays in place and comes back
                // without being shown again.
                if (Opacity < 1)
                    Opacity = 1;
            }
            else if (DateTime.Now > m_HideAt && Opacity > 0)
                Opacity = 0;
        }

        private Button BarButton(string text, EventHandler click)
        {
            Button button = new Button { Text = text, Dock = DockStyle.Right, Width = 30, FlatStyle = FlatStyle.Flat, ForeColor = Color.White, TabStop = false };
            button.FlatAppearance.BorderSize = 0;
            button.Click += click;
            return button;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
                m_Timer.Dispose();
            base.Dispose(disposing);
        }
    }
}
