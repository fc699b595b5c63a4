// Stand-in for Infragistics.Win (the Infragistics WinForms grid is not served): only the members DalreLia's frmMain calls.
// Appearances are kept; the grid stand-in uses TextHAlignAsString and value lists, the rest is accepted and ignored.
using System.Collections.Generic;
using System.Drawing;

namespace Infragistics.Win
{
    public class Appearance
    {
        public Color BackColor, BackColor2, BorderColor, ForeColor;
        public GradientStyle BackGradientStyle;
        public GradientAlignment BackGradientAlignment;
        public TextTrimming TextTrimming;
        public string TextHAlignAsString;
        public FontData FontData { get; } = new FontData();
    }

    public class FontData { public string BoldAsString; }

    public class ValueList
    {
        public ValueList(int id) { Id = id; }
        public int Id { get; }
        public string Key;
        public List<ValueListItem> ValueListItems { get; } = new List<ValueListItem>();
    }

    public class ValueListItem { public object DataValue; public string DisplayText; public Appearance Appearance; }

    public enum DefaultableBoolean { Default, False }
    public enum UIElementBorderStyle { Default, Solid, Dotted }
    public enum GradientStyle { Default, Vertical, Horizontal }
    public enum GradientAlignment { Default, Element }
    public enum TextTrimming { Default, EllipsisCharacter }
    public enum HeaderStyle { Default, WindowsXPCommand }
}
