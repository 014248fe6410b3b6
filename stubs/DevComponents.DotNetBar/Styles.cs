// Stand-in for DevComponents DotNetBar written for this project (not the real product).
// Enumerations and style objects that the forms' designers set. They only keep their values;
// nothing here draws anything.
using System;
using System.Drawing;

namespace DevComponents.DotNetBar
{
    /// <summary>
    /// Only these members exist; the library's enumeration has more styles, such as Office2003,
    /// Office2010 and Windows7, which designer code here cannot name.
    /// </summary>
    public enum eDotNetBarStyle { Office2007, Metro, StyleManagerControlled }
    public enum eBarType { Toolbar, StatusBar }
    public enum eDockSide { None, Document }
    public enum eItemAlignment { Near, Far }
    public enum eOrientation { Horizontal, Vertical }
    public enum eHorizontalItemsAlignment { Left, Center, Right }
    public enum eCheckBoxStyle { CheckBox, RadioButton }
    public enum eCornerType { Square }
    public enum eStyleBorderType { None, Solid }
    public enum eBorderType { None, SingleLine, Sunken }
    [Flags] public enum eBorderSide { None = 0, Left = 1, Right = 2, Top = 4, Bottom = 8 }
    public enum eButtonStyle { Default, ImageAndText }
    public enum eButtonColor { BlueWithBackground, Flat, OrangeWithBackground, Office2007WithBackground }
    public enum eButtonImageListSelection { NotSet = -1 }
    public enum eProgressItemType { Standard, Marquee }
    public enum eSplitterStyle { Office2007 }
    public enum eTabStripStyle { MetroTileAlt }
    public enum eTabLayoutType { FixedWithNavigationBox }
    /// <summary>
    /// Holds only the parts these forms use; the library's enumeration has many more colour-scheme
    /// parts.
    /// </summary>
    public enum eColorSchemePart
    {
        None, PanelBackground, PanelBackground2, PanelBorder, PanelText, ItemText,
        BarBackground, BarBackground2, BarDockedBorder, ItemPressedBackground, ItemPressedBackground2
    }

    /// <summary>Background/border description of a control or item (BackgroundStyle, Border, TitleStyle, ...).</summary>
    public class ElementStyle
    {
        public string Class { get; set; } = "";
        public eCornerType CornerType { get; set; }
        public Color BackColor { get; set; } = Color.Empty;
        public eColorSchemePart BackColorSchemePart { get; set; }
        public eColorSchemePart BackColor2SchemePart { get; set; }
        public int BackColorGradientAngle { get; set; }
        public Color BorderColor { get; set; } = Color.Empty;
        public eColorSchemePart BorderColorSchemePart { get; set; }
        public eStyleBorderType BorderLeft { get; set; }
        public eStyleBorderType BorderRight { get; set; }
        public eStyleBorderType BorderTop { get; set; }
        public eStyleBorderType BorderBottom { get; set; }
        public int BorderLeftWidth { get; set; }
        public int BorderRightWidth { get; set; }
        public int BorderTopWidth { get; set; }
        public int BorderBottomWidth { get; set; }
        public int PaddingLeft { get; set; }
        public int PaddingRight { get; set; }
        public int PaddingTop { get; set; }
        public int PaddingBottom { get; set; }
    }

    /// <summary>A colour given either directly or as a part of the colour scheme.</summary>
    public class StyleColor
    {
        public Color Color { get; set; } = Color.Empty;
        public eColorSchemePart ColorSchemePart { get; set; }
    }

    /// <summary>The Style of PanelEx and TabControlPanel.</summary>
    public class PanelStyle
    {
        public StringAlignment Alignment { get; set; }
        public StyleColor BackColor1 { get; } = new StyleColor();
        public StyleColor BackColor2 { get; } = new StyleColor();
        public StyleColor BorderColor { get; } = new StyleColor();
        public StyleColor ForeColor { get; } = new StyleColor();
        public eBorderType Border { get; set; }
        public eBorderSide BorderSide { get; set; }
        public int GradientAngle { get; set; }
    }
}
