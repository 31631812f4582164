/*
 * Marks inline text as struck out: when the strikeout font property is still being requested, it
 * sets strikeout on the font and clears that request. It writes itself back as an "s" element and
 * maps to a CSS line-through span style.
 */
namespace Infragistics.Win.FormattedLinkLabel
{

    //<s> element
    internal class NodeStrikeout : NodeInline
    {
        public const string XML_ELEMENT_NAME = "s";

        protected override void ResolveSelfAppearance(ref AppearanceData appData, ref ResolveAppearanceContext info)
        {
            // Runs only while the strikeout bit is still set in the requested flags; the XOR then
            // clears that bit, since it is known to be set, so the base call and later resolution
            // no longer ask for it.
            if ((long)AppearancePropFlags.FontStrikeout == ((long)info.flags & (long)AppearancePropFlags.FontStrikeout))
            {
                appData.FontData.Strikeout = Infragistics.Win.DefaultableBoolean.True;
                info.flags ^= AppearancePropFlags.FontStrikeout;
            }

            base.ResolveSelfAppearance(ref appData, ref info);
        }

        public override string XmlElementName
        {
            get { return NodeStrikeout.XML_ELEMENT_NAME; }
        }

        public override bool IsFormattingNode
        {
            get { return true; }
        }

        protected override StyleInfo GetNodeSpanEquivalent()
        {
            StyleInfo tempStyle = new StyleInfo();
            // The span equivalent becomes "text-decoration: line-through", so a span can express
            // the same formatting as this element.
            tempStyle.SetAttribute("text-decoration", "line-through");
            return tempStyle;
        }
    }
}
