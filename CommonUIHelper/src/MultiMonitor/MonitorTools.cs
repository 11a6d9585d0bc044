/*
 * Queries the attached screens: how many there are, whether they line up for one window to span
 * them, and whether a point lies inside any working area.
 */
using System.Drawing;
using System.Windows.Forms;

namespace CommonUIHelper.MultiMonitor
{
    public static class MonitorTools
    {
        public static int GetMonitorCount()
        {
            return Screen.AllScreens.Length;
        }

        /// <summary>True when all monitors have the same height and top edge, so a window can span them.</summary>
        public static bool SymetricMonitorSetup()
        {
            Screen[] screens = Screen.AllScreens;
            foreach (Screen screen in screens)
            {
                // Each screen is compared with the first; a single screen always counts as
                // symmetric.
                if (screen.Bounds.Height != screens[0].Bounds.Height || screen.Bounds.Top != screens[0].Bounds.Top)
                    return false;
            }
            return true;
        }

        public static bool IsPointOnScreen(Point point)
        {
            foreach (Screen screen in Screen.AllScreens)
            {
                // Working areas exclude taskbars, so a point on a taskbar counts as off screen.
                if (screen.WorkingArea.Contains(point))
                    return true;
            }
            return false;
        }
    }
}
