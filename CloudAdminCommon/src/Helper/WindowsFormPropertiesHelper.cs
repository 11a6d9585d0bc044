using System.Drawing;
using System.Windows.Forms;
using CloudAdminCommon.DataObjects;

namespace CloudAdminCommon.Helper
{
    /// <summary>Keeps a window's position, size and state in the profile.</summary>
    public static class WindowsFormPropertiesHelper
    {
        public static WindowProperties SaveWindowProperties(Form form)
        {
            Rectangle bounds = form.WindowState == FormWindowState.Normal ? form.Bounds : form.RestoreBounds;
            return new WindowProperties
            {
                Left = bounds.Left,
                Top = bounds.Top,
                Width = bounds.Width,
                Height = bounds.Height,
                WindowState = form.WindowState == FormWindowState.Minimized ? FormWindowState.Normal : form.WindowState
            };
        }

        /// <summary>Also when the form loads, so a size its InitializeComponent sets after this call does not stay.</summary>
        public static void LoadWindowProperties(Form form, WindowProperties properties)
        {
            Apply(form, properties);
            form.Load += (s, e) =>
            {
                if (IsOnScreen(properties))
                    Apply(form, properties);
            };
        }

        private static void Apply(Form form, WindowProperties properties)
        {
            form.StartPosition = FormStartPosition.Manual;
            form.Bounds = new Rectangle(properties.Left, properties.Top, properties.Width, properties.Height);
            form.WindowState = properties.WindowState;
        }

        /// <summary>A main window whose saved position lies on no screen is centred on the primary screen.</summary>
        public static void CheckForValidScreen(Form form, WindowProperties properties)
        {
            if (!IsOnScreen(properties))
                CenterOnPrimaryScreen(form);
        }

        /// <summary>A dialog whose saved position lies on no screen is centred on the primary screen, shrunk to fit it.</summary>
        public static void CheckForValidScreen2(Form form, WindowProperties properties)
        {
            if (IsOnScreen(properties))
                return;
            Rectangle area = Screen.PrimaryScreen.WorkingArea;
            form.Size = new Size(System.Math.Min(form.Width, area.Width), System.Math.Min(form.Height, area.Height));
            CenterOnPrimaryScreen(form);
        }

        private static bool IsOnScreen(WindowProperties properties)
        {
            Rectangle bounds = new Rectangle(properties.Left, properties.Top, properties.Width, properties.Height);
            foreach (Screen screen in Screen.AllScreens)
                if (screen.WorkingArea.IntersectsWith(bounds))
                    return true;
            return false;
        }

        private static void CenterOnPrimaryScreen(Form form)
        {
            Rectangle area = Screen.PrimaryScreen.WorkingArea;
            form.Location = new Point(area.Left + (area.Width - form.Width) / 2, area.Top + (area.Height - form.Height) / 2);
        }
    }
}
