/*
 * Two colour helpers for the UI: a random pick from a fixed palette that is safe to call from
 * several threads, and parsing of colour text in hex or named form.
 */
using System;
using System.Drawing;

namespace CommonUIHelper
{
    public static class RandomColorGenerator
    {
        private static readonly Random m_Random = new Random();
        private static readonly Color[] m_Colors =
        {
            Color.FromArgb(0x4F, 0x81, 0xBD), Color.FromArgb(0xC0, 0x50, 0x4D), Color.FromArgb(0x9B, 0xBB, 0x59),
            Color.FromArgb(0x80, 0x64, 0xA2), Color.FromArgb(0x4B, 0xAC, 0xC6), Color.FromArgb(0xF7, 0x96, 0x46),
            Color.FromArgb(0x2C, 0x4D, 0x75), Color.FromArgb(0x77, 0x2C, 0x2A), Color.FromArgb(0x5F, 0x75, 0x30),
            Color.FromArgb(0x27, 0x6A, 0x7C)
        };

        /// <summary>One of a fixed set of tab colours, picked at random.</summary>
        public static Color GetRandomColorFromSet()
        {
            // Random is not safe to use from several threads at once, so all calls share one
            // instance under a lock.
            lock (m_Random)
                return m_Colors[m_Random.Next(m_Colors.Length)];
        }
    }

    public static class IconGenerator
    {
        /// <summary>A colour from its hex text ("#RRGGBB", "RRGGBB" or "#AARRGGBB") or its name.</summary>
        public static Color ColorFromHex(string hex)
        {
            string text = hex.Trim();
            // Six or eight bare hex digits get a leading # so they take the hex paths below;
            // "80FF0000" becomes "#80FF0000".
            if (!text.StartsWith("#") && System.Text.RegularExpressions.Regex.IsMatch(text, "^[0-9A-Fa-f]{6}([0-9A-Fa-f]{2})?$"))
                text = "#" + text;
            // Nine characters mean alpha plus RGB, read as one ARGB integer: "#80FF0000" gives
            // alpha 0x80 with full red. Shorter forms and colour names go to
            // ColorTranslator.FromHtml.
            if (text.StartsWith("#") && text.Length == 9)
                return Color.FromArgb(Convert.ToInt32(text.Substring(1), 16));
            return ColorTranslator.FromHtml(text);
        }
    }
}
