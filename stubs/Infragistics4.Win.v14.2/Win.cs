// Stand-in for the Infragistics core types the configurator views use (Infragistics.Win): appearances,
// defaultable booleans, border styles and the geometry of UI elements.
using System;
using System.Collections.Generic;
using System.Drawing;

namespace Infragistics.Win
{
    public enum DefaultableBoolean { Default, True, False }
    public enum UIElementBorderStyle { Default, None, Solid, Inset, Raised }

    public class Appearance
    {
        public Appearance() { }
        public Appearance(string key) { Key = key; }
        public string Key { get; set; }
        public Color BackColor { get; set; } = Color.Empty;
        public Color ForeColor { get; set; } = Color.Empty;
        public Color BorderColor { get; set; } = Color.Empty;
        public Font Font { get; set; }
    }

    /// <summary>The screen part of an item or group: its rectangle and the parts inside it.</summary>
    public class UIElement
    {
        public Rectangle Rect { get; set; }
        public List<UIElement> ChildElements { get; } = new List<UIElement>();
        public UIElement GetDescendant(Type type)
        {
            foreach (var c in ChildElements)
            {
                if (type.IsInstanceOfType(c)) return c;
                var d = c.GetDescendant(type);
                if (d != null) return d;
            }
            return null;
        }
    }
}
