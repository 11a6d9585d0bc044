/*
 * Replaces the professional renderer's strip background with a vertical gradient from the start
 * colour at the top to the end colour at the bottom and recolours item text, while drop-down menus
 * keep the base look.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace CommonUIHelper
{
    /// <summary>Paints a tool strip with a vertical gradient between two colours and its texts in a third.</summary>
    public class GradientToolStripRenderer : ToolStripProfessionalRenderer
    {
        private readonly Color m_StartColor;
        private readonly Color m_EndColor;
        private readonly Color m_TextColor;

        public GradientToolStripRenderer(Color startColor, Color endColor, Color textColor)
        {
            m_StartColor = startColor;
            m_EndColor = endColor;
            m_TextColor = textColor;
            // Turns off the rounded strip corners the base renderer draws.
            RoundedEdges = false;
        }

        protected override void OnRenderToolStripBackground(ToolStripRenderEventArgs e)
        {
            // Drop-downs keep the base painting, and an empty rectangle is passed on too because
            // LinearGradientBrush cannot be built with zero width or height.
            if (e.ToolStrip is ToolStripDropDown || e.AffectedBounds.Width <= 0 || e.AffectedBounds.Height <= 0)
            {
                base.OnRenderToolStripBackground(e);
                return;
            }
            using (LinearGradientBrush brush = new LinearGradientBrush(e.AffectedBounds, m_StartColor, m_EndColor, LinearGradientMode.Vertical))
            {
                e.Graphics.FillRectangle(brush, e.AffectedBounds);
            }
        }

        protected override void OnRenderItemText(ToolStripItemTextRenderEventArgs e)
        {
            if (!(e.ToolStrip is ToolStripDropDown))
                e.TextColor = m_TextColor;
            base.OnRenderItemText(e);
        }
    }
}
