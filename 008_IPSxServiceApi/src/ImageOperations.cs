/*
 * Holds the image cleanup settings for a scan and round-trips them through the attributes of an
 * ImageOperations XML element. The settings cover rotation, deskew, binarization, line and speckle
 * removal, border, punch-hole and dither removal, and date/time stamping. Write emits booleans
 * with bool.ToString, giving "True" or "False", and Read parses them back with bool.TryParse,
 * which ignores case. Rotation and line removal are stored as short text tokens, and their None
 * value is expressed by leaving the attribute out.
 */
using System.Xml;

namespace IPSxServiceApi
{
    public class ImageOperations
    {
        /// <summary>
        /// Rotation90, Rotation180 and Rotation270 share the underlying values of Rotate90,
        /// Rotate180 and Rotate270, so either spelling compares equal and the Write switch covers
        /// both.
        /// </summary>
        public enum RotationEnum
        {
            None,
            Rotate90,
            Rotate180,
            Rotate270,
            Auto,
            Rotation90 = Rotate90, Rotation180 = Rotate180, Rotation270 = Rotate270
        }

        /// <summary>
        /// Declared values run 0 to 3 in order; the XML holds each value as its name token.
        /// </summary>
        public enum LineRemovalEnum
        {
            None,
            Vertical,
            Horizontal,
            Both
        }

        public RotationEnum Rotation { get; set; }
        public bool Deskew { get; set; }
        public bool Negative { get; set; }
        public bool Binarize { get; set; }
        public LineRemovalEnum LineRemoval { get; set; }
        public bool Despeckle { get; set; }
        public bool RemoveBlackBorder { get; set; }
        public bool RemovePunchHoles { get; set; }
        public bool RemoveDither { get; set; }
        public bool StampDate { get; set; }
        public bool StampTime { get; set; }
        public string StampPosition { get; set; }

        /// <summary>
        /// These defaults match what Read produces for an element with no attributes, except
        /// StampPosition. It is empty here, while Read leaves it null when the attribute is absent.
        /// </summary>
        public ImageOperations()
        {
            Rotation = RotationEnum.None;
            Deskew = false;
            Negative = false;
            Binarize = false;
            LineRemoval = LineRemovalEnum.None;
            Despeckle = false;
            RemoveBlackBorder = false;
            RemovePunchHoles = false;
            RemoveDither = false;
            StampDate = false;
            StampTime = false;
            StampPosition = string.Empty;
        }

        /// <summary>
        /// A missing, empty or unparsable attribute counts as false: "yes" or "1" gives false,
        /// while "TRUE" gives true.
        /// </summary>
        private bool GetValue(XmlReader xml, string name)
        {
            bool value;
            var att = xml.GetAttribute(name);
            if (string.IsNullOrEmpty(att) || !bool.TryParse(att, out value))
                return false;

            return value;
        }

        /// <summary>
        /// Resets every property from the current element's attributes, so absent values fall back
        /// to None or false instead of keeping earlier settings.
        /// </summary>
        public void Read(XmlReader xml)
        {
            Rotation = RotationEnum.None;
            string att = xml.GetAttribute("Rotation");
            if (!string.IsNullOrEmpty(att))
            {
                // Accepted tokens are Auto, 90, 180 and 270; any other text, such as "Rotate90",
                // leaves Rotation at None.
                if (att.Equals("Auto", System.StringComparison.InvariantCultureIgnoreCase))
                    Rotation = RotationEnum.Auto;
                if (att.Equals("90", System.StringComparison.InvariantCultureIgnoreCase))
                    Rotation = RotationEnum.Rotate90;
                if (att.Equals("180", System.StringComparison.InvariantCultureIgnoreCase))
                    Rotation = RotationEnum.Rotate180;
                if (att.Equals("270", System.StringComparison.InvariantCultureIgnoreCase))
                    Rotation = RotationEnum.Rotate270;
            }
            Deskew = GetValue(xml, "Deskew");
            Negative = GetValue(xml, "Negative");
            Binarize = GetValue(xml, "Binarize");
            Despeckle = GetValue(xml, "Despeckle");
            LineRemoval = LineRemovalEnum.None;
            att = xml.GetAttribute("LineRemoval");
            if (!string.IsNullOrEmpty(att))
            {
                // Accepted tokens are Both, Vertical and Horizontal, ignoring case; anything else
                // leaves None.
                if (att.Equals("Both", System.StringComparison.InvariantCultureIgnoreCase))
                    LineRemoval = LineRemovalEnum.Both;
                if (att.Equals("Vertical", System.StringComparison.InvariantCultureIgnoreCase))
                    LineRemoval = LineRemovalEnum.Vertical;
                if (att.Equals("Horizontal", System.StringComparison.InvariantCultureIgnoreCase))
                    LineRemoval = LineRemovalEnum.Horizontal;
            }
            RemoveBlackBorder = GetValue(xml, "RemoveBlackBorder");
            RemovePunchHoles = GetValue(xml, "RemovePunchHoles");
            RemoveDither = GetValue(xml, "RemoveDither");
            StampDate = GetValue(xml, "StampDate");
            StampTime = GetValue(xml, "StampTime");
            StampPosition = xml.GetAttribute("StampPosition");

            // Advances the reader by one node, so the caller does not re-read this element's start
            // tag.
            xml.Read();
        }

        public void Write(XmlWriter xml)
        {
            xml.WriteStartElement("ImageOperations");
            // None writes no Rotation attribute, and Read maps that back to None.
            switch (Rotation)
            {
                case RotationEnum.Auto:
                    xml.WriteAttributeString("Rotation", "Auto");
                    break;
                case RotationEnum.Rotate90:
                    xml.WriteAttributeString("Rotation", "90");
                    break;
                case RotationEnum.Rotate180:
                    xml.WriteAttributeString("Rotation", "180");
                    break;
                case RotationEnum.Rotate270:
                    xml.WriteAttributeString("Rotation", "270");
                    break;
            }
            xml.WriteAttributeString("Deskew", Deskew.ToString());
            xml.WriteAttributeString("Negative", Negative.ToString());
            xml.WriteAttributeString("Binarize", Binarize.ToString());
            xml.WriteAttributeString("Despeckle", Despeckle.ToString());
            switch (LineRemoval)
            {
                case LineRemovalEnum.Both:
                    xml.WriteAttributeString("LineRemoval", "Both");
                    break;
                case LineRemovalEnum.Vertical:
                    xml.WriteAttributeString("LineRemoval", "Vertical");
                    break;
                case LineRemovalEnum.Horizontal:
                    xml.WriteAttributeString("LineRemoval", "Horizontal");
                    break;
            }
            xml.WriteAttributeString("RemoveBlackBorder", RemoveBlackBorder.ToString());
            xml.WriteAttributeString("RemovePunchHoles", RemovePunchHoles.ToString());
            xml.WriteAttributeString("RemoveDither", RemoveDither.ToString());
            xml.WriteAttributeString("StampDate", StampDate.ToString());
            xml.WriteAttributeString("StampTime", StampTime.ToString());
            xml.WriteAttributeString("StampPosition", StampPosition);

            xml.WriteEndElement();
        }
    }
}
