// Stand-in for DevComponents DotNetBar: form, button, label, panel and splitter controls on their Windows Forms counterparts.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public enum eButtonColor { Blue, BlueWithBackground, OrangeWithBackground, Flat }
    public enum eBorderType { SingleLine }
    public enum eSplitterStyle { Office2007 }

    public class Office2007Form : Form
    {
        public string TitleText { get => Text; set => Text = value; }
    }

    public class RoundRectangleShapeDescriptor
    {
        readonly int m_CornerSize;
        public RoundRectangleShapeDescriptor(int cornerSize) { m_CornerSize = cornerSize; }
    }

    /// <summary>
    /// DotNetBar renders text markup such as bold or font tags. Here the tags are dropped and the
    /// text shows plain, with only &lt;br/&gt; turned into a line break.
    /// </summary>
    static class Markup
    {
        /// <summary>The text without its markup tags, as it is shown.</summary>
        internal static string Strip(string text) => text == null ? null : Regex.Replace(text.Replace("<br/>", "\n"), "<[^>]+>", string.Empty);
    }

    /// <summary>A button that can toggle (Checked), run a Command and drop down SubItems.</summary>
    public class ButtonX : Button
    {
        string m_Text;
        bool m_Checked;
        Command m_Command;
        string m_Tooltip;
        ToolTip m_ToolTip;
        readonly ButtonItem m_PopupHolder = new ButtonItem();

        public ButtonX() { Shortcuts = new ShortcutsCollection(null); }

        bool m_PaintingFace;

        public override string Text { get => m_PaintingFace ? string.Empty : m_Text ?? base.Text; set { m_Text = value; base.Text = Markup.Strip(value); } }
        public bool Checked { get => m_Checked; set { m_Checked = value; Invalidate(); } }
        public bool AutoCheckOnClick { get; set; }
        public SubItemsCollection SubItems => m_PopupHolder.SubItems;
        /// <summary>
        /// ColorTable and CustomColorName are only stored, so the button keeps the system colours.
        /// DotNetBar colours the button by them.
        /// </summary>
        public eButtonColor ColorTable { get; set; }
        public string CustomColorName { get; set; }
        public eDotNetBarStyle Style { get; set; }
        public ShortcutsCollection Shortcuts { get; }
        /// <summary>
        /// Shape is only stored, so the button keeps square corners. In DotNetBar a
        /// RoundRectangleShapeDescriptor rounds them.
        /// </summary>
        public RoundRectangleShapeDescriptor Shape { get; set; }

        /// <summary>True shows the SubItems as a drop-down below the button.</summary>
        public bool Expanded
        {
            get => m_PopupHolder.Expanded;
            set
            {
                if (!value) m_PopupHolder.ClosePopup();
                else if (SubItems.Count > 0) m_PopupHolder.Popup(PointToScreen(new Point(0, Height)));
            }
        }

        public string Tooltip
        {
            get => m_Tooltip;
            set
            {
                m_Tooltip = value;
                if (m_ToolTip == null) m_ToolTip = new ToolTip();
                m_ToolTip.SetToolTip(this, value);
            }
        }

        public Command Command
        {
            get => m_Command;
            set
            {
                if (m_Command != null) m_Command.Changed -= CommandChanged;
                m_Command = value;
                if (m_Command != null) { m_Command.Changed += CommandChanged; CommandChanged(); }
            }
        }

        void CommandChanged() => Enabled = m_Command.Enabled;

        protected override void OnClick(EventArgs e)
        {
            if (AutoCheckOnClick) Checked = !Checked;
            base.OnClick(e);
            m_Command?.Execute(this);
            if (SubItems.Count > 0) Expanded = true;
        }

        /// <summary>The face as a Button draws it; the caption over the whole face, as DotNetBar draws it (a Button
        /// leaves out a caption taller than its face less its 4-pixel border).</summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            m_PaintingFace = true;
            try { base.OnPaint(e); }
            finally { m_PaintingFace = false; }
            TextRenderer.DrawText(e.Graphics, base.Text, Font, ClientRectangle, Enabled ? ForeColor : SystemColors.GrayText, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
            if (m_Checked)
                ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.Highlight, ButtonBorderStyle.Solid);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) { m_ToolTip?.Dispose(); m_PopupHolder.Dispose(); }
            base.Dispose(disposing);
        }
    }

    public class LabelX : Label
    {
        string m_Text;
        StringAlignment m_LineAlignment = StringAlignment.Center;

        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public override string Text { get => m_Text ?? base.Text; set { m_Text = value; base.Text = Markup.Strip(value); } }
        public int PaddingLeft { get => Padding.Left; set => Padding = new Padding(value, Padding.Top, Padding.Right, Padding.Bottom); }
        /// <summary>
        /// WordWrap is never read, so the text wraps as a plain Label's does. In DotNetBar this
        /// property turns wrapping on or off.
        /// </summary>
        public bool WordWrap { get; set; }

        /// <summary>Vertical placement of the text.</summary>
        public StringAlignment TextLineAlignment
        {
            get => m_LineAlignment;
            set
            {
                m_LineAlignment = value;
                TextAlign = value == StringAlignment.Near ? ContentAlignment.TopLeft : value == StringAlignment.Far ? ContentAlignment.BottomLeft : ContentAlignment.MiddleLeft;
            }
        }

        public LabelX() { TextAlign = ContentAlignment.MiddleLeft; }
    }

    /// <summary>A colour given directly or by a part of the colour scheme.</summary>
    public class ColorEx
    {
        public Color Color { get; set; }
        public eColorSchemePart ColorSchemePart { get; set; }
    }

    public class PanelStyle
    {
        public StringAlignment Alignment { get; set; }
        public ColorEx BackColor1 { get; } = new ColorEx();
        public ColorEx BackColor2 { get; } = new ColorEx();
        eBorderType m_Border;
        internal bool HasBorder { get; private set; }
        public eBorderType Border { get => m_Border; set { m_Border = value; HasBorder = true; } }
        public ColorEx BorderColor { get; } = new ColorEx();
        public ColorEx ForeColor { get; } = new ColorEx();
        public int GradientAngle { get; set; }
    }

    /// <summary>A panel that shows its Text aligned as Style.Alignment says.</summary>
    public class PanelEx : Panel
    {
        public PanelStyle Style { get; } = new PanelStyle();
        public Color CanvasColor { get; set; }
        public eDotNetBarStyle ColorSchemeStyle { get; set; }
        public bool MarkupUsesStyleAlignment { get; set; }

        [Browsable(true), EditorBrowsable(EditorBrowsableState.Always)]
        public override string Text { get => base.Text; set { base.Text = value; Invalidate(); } }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            // Only the Color of each ColorEx counts in this stub. A colour given only by
            // ColorSchemePart draws nothing, whereas DotNetBar takes it from the colour scheme.
            if (!Style.BackColor1.Color.IsEmpty)
                using (Brush brush = Style.BackColor2.Color.IsEmpty ? (Brush)new SolidBrush(Style.BackColor1.Color)
                       : new System.Drawing.Drawing2D.LinearGradientBrush(ClientRectangle.Width > 0 && ClientRectangle.Height > 0 ? ClientRectangle : new Rectangle(0, 0, 1, 1), Style.BackColor1.Color, Style.BackColor2.Color, Style.GradientAngle))
                    e.Graphics.FillRectangle(brush, ClientRectangle);
            if (Style.HasBorder && Style.Border == eBorderType.SingleLine)
                ControlPaint.DrawBorder(e.Graphics, ClientRectangle, Style.BorderColor.Color.IsEmpty ? SystemColors.ControlDark : Style.BorderColor.Color, ButtonBorderStyle.Solid);
            if (string.IsNullOrEmpty(Text)) return;
            TextFormatFlags flags = TextFormatFlags.VerticalCenter | TextFormatFlags.WordBreak |
                (Style.Alignment == StringAlignment.Center ? TextFormatFlags.HorizontalCenter : Style.Alignment == StringAlignment.Far ? TextFormatFlags.Right : TextFormatFlags.Left);
            Color fore = Style.ForeColor.Color.IsEmpty ? ForeColor : Style.ForeColor.Color;
            TextRenderer.DrawText(e.Graphics, Markup.Strip(Text), Font, Rectangle.Inflate(ClientRectangle, -Padding.Horizontal / 2 - 2, -2), fore, flags);
        }
    }

    /// <summary>A splitter that can collapse the control it splits off (ExpandableControl).</summary>
    public class ExpandableSplitter : Splitter
    {
        bool m_Expanded = true;

        public Control ExpandableControl { get; set; }
        public eSplitterStyle Style { get; set; }
        bool Expanded
        {
            get => m_Expanded;
            set { m_Expanded = value; if (ExpandableControl != null) ExpandableControl.Visible = value; }
        }

        protected override void OnDoubleClick(EventArgs e) { base.OnDoubleClick(e); Expanded = !Expanded; }

        /// <summary>
        /// These colours and scheme parts are only stored. The splitter paints as a plain Splitter,
        /// without the grip and expand button DotNetBar draws with them.
        /// </summary>
        public Color BackColor2 { get; set; }
        public eColorSchemePart BackColor2SchemePart { get; set; }
        public eColorSchemePart BackColorSchemePart { get; set; }
        public Color ExpandFillColor { get; set; }
        public eColorSchemePart ExpandFillColorSchemePart { get; set; }
        public Color ExpandLineColor { get; set; }
        public eColorSchemePart ExpandLineColorSchemePart { get; set; }
        public Color GripDarkColor { get; set; }
        public eColorSchemePart GripDarkColorSchemePart { get; set; }
        public Color GripLightColor { get; set; }
        public eColorSchemePart GripLightColorSchemePart { get; set; }
        public Color HotBackColor { get; set; }
        public Color HotBackColor2 { get; set; }
        public eColorSchemePart HotBackColor2SchemePart { get; set; }
        public eColorSchemePart HotBackColorSchemePart { get; set; }
        public Color HotExpandFillColor { get; set; }
        public eColorSchemePart HotExpandFillColorSchemePart { get; set; }
        public Color HotExpandLineColor { get; set; }
        public eColorSchemePart HotExpandLineColorSchemePart { get; set; }
        public Color HotGripDarkColor { get; set; }
        public eColorSchemePart HotGripDarkColorSchemePart { get; set; }
        public Color HotGripLightColor { get; set; }
        public eColorSchemePart HotGripLightColorSchemePart { get; set; }
    }

    /// <summary>A container with a title panel on top.</summary>
    public class NavigationPane : Control
    {
        public NavigationPane()
        {
            TitlePanel = new PanelEx { Dock = DockStyle.Top, Height = 24 };
            Controls.Add(TitlePanel);
        }

        public PanelEx TitlePanel { get; }
        public bool ConfigureAddRemoveVisible { get; set; }
        public bool ConfigureNavOptionsVisible { get; set; }
        public int ItemPaddingBottom { get; set; }
        public int ItemPaddingTop { get; set; }
        public int NavigationBarHeight { get; set; }
        public eDotNetBarStyle Style { get; set; }
    }

    public enum eStyle { Office2010Blue }

    /// <summary>Keeps the colour style chosen for the application.</summary>
    public class StyleManager : Component
    {
        public StyleManager(IContainer container) { container?.Add(this); }

        static eStyle Style { get; set; }
        static Color ColorTint { get; set; }
        public eStyle ManagerStyle { get => Style; set => Style = value; }

        /// <summary>
        /// The style and tint are only stored, and no form or control changes look. DotNetBar
        /// restyles the application's DotNetBar controls.
        /// </summary>
        public static void ChangeStyle(eStyle style, Color tint) { Style = style; ColorTint = tint; }
    }

    public enum eTooltipColor { Yellow }

    public class SuperTooltipInfo
    {
        public SuperTooltipInfo(string headerText, string footerText, string bodyText, Image bodyImage, Image footerImage, eTooltipColor color)
        {
            HeaderText = headerText; FooterText = footerText; BodyText = bodyText; BodyImage = bodyImage; FooterImage = footerImage; Color = color;
        }

        string HeaderText { get; }
        string FooterText { get; }
        string BodyText { get; }
        Image BodyImage { get; }
        Image FooterImage { get; }
        eTooltipColor Color { get; }

        /// <summary>
        /// The tooltip shows only header, body and footer text in a plain ToolTip, and the images
        /// and colour are dropped. DotNetBar shows a formatted popup with them.
        /// </summary>
        internal string ToText() => string.Join(Environment.NewLine, new[] { HeaderText, BodyText, FooterText }).Trim();
    }

    /// <summary>Tooltips for controls and tree nodes.</summary>
    public class SuperTooltip : Component
    {
        readonly ToolTip m_ToolTip = new ToolTip();

        public bool Enabled { get => m_ToolTip.Active; set => m_ToolTip.Active = value; }
        public bool PositionBelowControl { get; set; }
        public bool CheckTooltipPosition { get; set; }
        public bool ShowTooltipForFocusedControl { get; set; }
        public string LicenseKey { get; set; }

        public void SetSuperTooltip(object component, SuperTooltipInfo info)
        {
            if (component is Control control) m_ToolTip.SetToolTip(control, info?.ToText());
            else if (component is AdvTree.Node node) node.Tooltip = info?.ToText();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) m_ToolTip.Dispose();
            base.Dispose(disposing);
        }
    }
}
