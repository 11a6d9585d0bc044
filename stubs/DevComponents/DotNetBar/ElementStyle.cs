// Stand-in for DevComponents DotNetBar: ElementStyle, a plain store of style values.
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;

namespace DevComponents.DotNetBar
{
    public class ElementStyle : Component
    {
        public string Name { get; set; }
        public string Class { get; set; }
        public string Description { get; set; }
        public eCornerType CornerType { get; set; }
        public int CornerDiameter { get; set; }
        public Color BackColor { get; set; }
        public Color BackColor2 { get; set; }
        public int BackColorGradientAngle { get; set; }
        public eStyleBorderType BorderTop { get; set; }
        public eStyleBorderType BorderBottom { get; set; }
        public eStyleBorderType BorderLeft { get; set; }
        public eStyleBorderType BorderRight { get; set; }
        public int BorderTopWidth { get; set; }
        public int BorderBottomWidth { get; set; }
        public int BorderLeftWidth { get; set; }
        public int BorderRightWidth { get; set; }
        public Color BorderColor { get; set; }
        public Color BorderBottomColor { get; set; }
        public int PaddingTop { get; set; }
        public int PaddingBottom { get; set; }
        public int PaddingLeft { get; set; }
        public int PaddingRight { get; set; }
        public Color TextColor { get; set; }
        public eColorSchemePart TextColorSchemePart { get; set; }
        public Font Font { get; set; }
    }

    public class ElementStyleCollection
    {
        readonly List<ElementStyle> m_List = new List<ElementStyle>();
        public int Add(ElementStyle style) { m_List.Add(style); return m_List.Count - 1; }
    }

    /// <summary>
    /// The stub gives these enums only the values shown. The real eCornerType also has Rounded and
    /// Diagonal, and the real eStyleBorderType also has None.
    /// </summary>
    public enum eCornerType { Square }
    public enum eStyleBorderType { Solid }
    public enum eColorSchemePart
    {
        PanelBackground, PanelBackground2, PanelBorder, PanelText, ItemText, BarBackground,
        ItemPressedBackground, ItemPressedBackground2
    }
}
