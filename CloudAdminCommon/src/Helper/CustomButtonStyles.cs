using System.Collections.Generic;
using System.Drawing;

namespace CloudAdminCommon.Helper
{
    /// <summary>
    /// The custom button colours that buttons name through CustomColorName ("GreenButton",
    /// "BlueButton"). The DotNetBar stand-in draws plain buttons and does not read them.
    /// </summary>
    public static class CustomButtonStyles
    {
        public static readonly Dictionary<string, Color> ButtonColors = new Dictionary<string, Color>();

        public static void SetGreenButtonStyle()
        {
            ButtonColors["GreenButton"] = Color.FromArgb(0x4C, 0xA8, 0x3D);
            ButtonColors["BlueButton"] = Color.FromArgb(0x2B, 0x79, 0xD0);
        }
    }
}
