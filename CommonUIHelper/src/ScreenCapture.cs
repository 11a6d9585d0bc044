using System.Drawing;
using System.Windows.Forms;

namespace CommonUIHelper
{
    public static class ScreenCapture
    {
        /// <summary>What the control shows on the screen now, at its size; drawn by the control itself when the screen cannot be read.</summary>
        public static Image CaptureWindowNoThumb(Control control)
        {
            Size size = control.ClientSize;
            Bitmap bitmap = new Bitmap(System.Math.Max(size.Width, 1), System.Math.Max(size.Height, 1));
            try
            {
                using (Graphics g = Graphics.FromImage(bitmap))
                    g.CopyFromScreen(control.PointToScreen(Point.Empty), Point.Empty, bitmap.Size);
            }
            catch (System.Exception)
            {
                control.DrawToBitmap(bitmap, new Rectangle(Point.Empty, bitmap.Size));
            }
            return bitmap;
        }
    }
}
