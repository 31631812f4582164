/*
 * Holds display settings for an object type: a layout code, three optional ratios and a list of
 * display zones, plus named values for the codes and ratios. It converts these settings to and
 * from XML and JSON. The class implements IMessage directly and sits at the root of its
 * serialization chain: its Elem methods call no base, and every method is virtual so a subclass
 * can add fields by overriding and calling it first. The outer read methods walk the element or
 * object and hand each child tag or property to ReadFromXMLElem or ReadFromJSONElem. The write
 * methods open the element or object, add sdstype when needed, and write the fields in a fixed
 * order. Values read are stored as given, and nothing checks them against the named constants.
 */
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using System;
using System.Collections.Generic;
using System.Xml;

namespace TorroVan.Messages
{
    //---------------------------------------------------------------------
    /// <summary>
    /// MDCObjectTypeDisplayOptions message description.
    /// </summary>
    /// <version>1.0.x</version>
    //---------------------------------------------------------------------

    [Serializable]
    public class MDCObjectTypeDisplayOptions : IMessage
    {
        /// <summary>
        /// Layout codes run from 1 to 9. They are static readonly rather than const, so they cannot
        /// serve as switch case labels.
        /// </summary>
        public static readonly Int32    LAYOUT_FULL                        = 1;
        public static readonly Int32    LAYOUT_HORIZONTAL                  = 2;
        public static readonly Int32    LAYOUT_VERTICAL                    = 3;
        public static readonly Int32    LAYOUT_HORIZONTAL_LEFT_SPLIT       = 4;
        public static readonly Int32    LAYOUT_HORIZONTAL_RIGHT_SPLIT      = 5;
        public static readonly Int32    LAYOUT_VERTICAL_UP_SPLIT           = 6;
        public static readonly Int32    LAYOUT_VERTICAL_DOWN_SPLIT         = 7;
        public static readonly Int32    LAYOUT_HORIZONTAL_LEFT_AND_RIGHT_SPLIT = 8;
        public static readonly Int32    LAYOUT_VERTICAL_UP_AND_DOWN_SPLIT  = 9;
        /// <summary>
        /// Ratio values run from 10 to 90 in steps of 10. The RATIO1, RATIO2 and RATIO3 sets hold
        /// identical numbers, so a stored value does not show which set it came from.
        /// </summary>
        public static readonly Int32    RATIO1_TEN                         = 10;
        public static readonly Int32    RATIO1_TWENTY                      = 20;
        public static readonly Int32    RATIO1_THIRTY                      = 30;
        public static readonly Int32    RATIO1_FOURTY                      = 40;
        public static readonly Int32    RATIO1_FIFTY                       = 50;
        public static readonly Int32    RATIO1_SIXTY                       = 60;
        public static readonly Int32    RATIO1_SEVENTY                     = 70;
        public static readonly Int32    RATIO1_EIGHTY                      = 80;
        public static readonly Int32    RATIO1_NINETY                      = 90;
        public static readonly Int32    RATIO2_TEN                         = 10;
        public static readonly Int32    RATIO2_TWENTY                      = 20;
        public static readonly Int32    RATIO2_THIRTY                      = 30;
        public static readonly Int32    RATIO2_FOURTY                      = 40;
        public static readonly Int32    RATIO2_FIFTY                       = 50;
        public static readonly Int32    RATIO2_SIXTY                       = 60;
        public static readonly Int32    RATIO2_SEVENTY                     = 70;
        public static readonly Int32    RATIO2_EIGHTY                      = 80;
        public static readonly Int32    RATIO2_NINETY                      = 90;
        public static readonly Int32    RATIO3_TEN                         = 10;
        public static readonly Int32    RATIO3_TWENTY                      = 20;
        public static readonly Int32    RATIO3_THIRTY                      = 30;
        public static readonly Int32    RATIO3_FOURTY                      = 40;
        public static readonly Int32    RATIO3_FIFTY                       = 50;
        public static readonly Int32    RATIO3_SIXTY                       = 60;
        public static readonly Int32    RATIO3_SEVENTY                     = 70;
        public static readonly Int32    RATIO3_EIGHTY                      = 80;
        public static readonly Int32    RATIO3_NINETY                      = 90;

        /// <summary>
        /// Non-nullable, so an instance that was never set or read holds 0, which equals none of
        /// the LAYOUT constants. It is always written as a mandatory element or property.
        /// </summary>
        public Int32                               Layout;
        /// <summary>
        /// The nullable ratios go through the optional int helpers for both reading and writing,
        /// while Layout uses the mandatory ones.
        /// </summary>
        public Int32?                              Ratio1;
        public Int32?                              Ratio2;
        public Int32?                              Ratio3;
        /// <summary>
        /// Created empty. The readers hand this list instance to ListTools, and the writers always
        /// emit its wrapper, even when there are no zones.
        /// </summary>
        public IList<MDCObjectDisplayZone>         Zones = new List<MDCObjectDisplayZone>();

        /// <summary>
        /// Only the empty hook runs, so Layout is 0, the ratios are null and Zones is empty.
        /// </summary>
        public MDCObjectTypeDisplayOptions()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// No base constructor is involved, because the class only implements IMessage. toCopy and
        /// its Zones must be non-null, or the member access and the List constructor throw.
        /// </summary>
        public MDCObjectTypeDisplayOptions(MDCObjectTypeDisplayOptions toCopy)
        {
            // Layout and the nullable ratios are value types, so plain assignment gives
            // independent copies.
            this.Layout = toCopy.Layout;
            this.Ratio1 = toCopy.Ratio1;
            this.Ratio2 = toCopy.Ratio2;
            this.Ratio3 = toCopy.Ratio3;
            // A new list holding the same zone objects, so a change made to a zone is seen through
            // both instances.
            this.Zones = new List<MDCObjectDisplayZone>(toCopy.Zones);
        }

        // ----
        public virtual void Initialize()
        {
            // Virtual so that a subclass can reset its own fields after calling this one. Here it
            // only runs the empty hook.
            InitializeSpecificFields();
        }

        //--------------------------------------------------------------

        private void InitializeSpecificFields()
        {
            // Do Nothing
        }

        //---------
        // Read XML
        //---------

        /// <summary>
        /// Read the message from XML.
        /// </summary>
        /// <param name="context">Deserialization Context</param>
        //---------------------------------------------------------------------
        public virtual void ReadFromXML(
            DeserializationContext context)
        //---------------------------------------------------------------------
        {
            // A common deep for all tags of this Element
            int depth = context.XmlTextReader.Depth + 1;

            // If Empty -> not much beauty to do
            if (context.XmlTextReader.IsEmptyElement)
            {
                // An empty element has no end tag, so continuing would pull the reader onto the
                // node after it.
                return;
            }

            // Manage the XML
            while (true)
            {
                // Moves one node forward from the start tag, or from wherever the previous field
                // reader left it.
                context.XmlTextReader.Read();

                // Only element children one level below the start tag are dispatched. Deeper nodes
                // of an unknown child are stepped over one at a time by this loop.
                if ((context.XmlTextReader.Depth == depth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);

                    // Call the overridden Method
                    if (!ReadFromXMLElem(context))
                    {
                        // The warning is filed under the child's tag name, pushed just before, and
                        // reading then carries on with the next node.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }

                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < depth)
                {
                    // The first node shallower than the children is this message's end tag, so the
                    // loop stops on it.
                    break;
                }
            }
        }

        /// <summary>
        /// Read an XML element into the message.
        /// </summary>
        /// <param name="context">Deserialization Context</param>
        //---------------------------------------------------------------------
        protected virtual bool ReadFromXMLElem(
            DeserializationContext context)
        //---------------------------------------------------------------------
        {
            // Names are matched exactly, so tags spelled Layout or RATIO1 would fall through to
            // false.
            switch (context.XmlTextReader.Name)
            {
                // Int32
                case "layout":
                    // A layout value outside 1 to 9 is still stored unchanged.
                    Layout = XMLTools.ReadMandatoryIntInElement(context);
                    return true;
                // Int32
                case "ratio1":
                    // If a ratio element is absent, its case is never reached, so the field keeps
                    // its current value: null on a fresh instance.
                    Ratio1 = XMLTools.ReadOptionalIntInElement(context);
                    return true;
                // Int32
                case "ratio2":
                    Ratio2 = XMLTools.ReadOptionalIntInElement(context);
                    return true;
                // Int32
                case "ratio3":
                    Ratio3 = XMLTools.ReadOptionalIntInElement(context);
                    return true;
                // MDCObjectDisplayZone
                case "zones":
                    // The zones wrapper holds one zone element per item, and the existing Zones
                    // list is passed in.
                    ListTools<MDCObjectDisplayZone>.ReadListInElement(Zones, context, "zone", typeof(MDCObjectDisplayZone));
                    return true;
            }

            return false;
        }

        //-------------
        // Write XML
        //-------------

        /// <summary>
        /// Serialize the message into an XML Stream
        /// </summary>
        /// <param name="context">Serializationcontext</param>
        //---------------------------------------------------------------------
        public virtual void WriteToXML(
            SerializationContext context,
            string rootTagOverride,
            Type defaultType)
        //---------------------------------------------------------------------
        {
            // An enclosing message can name this element after its own field; otherwise the class
            // name is the tag.
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MDCObjectTypeDisplayOptions");
            }

            // Example: a subclass instance written with defaultType
            // typeof(MDCObjectTypeDisplayOptions) gets sdstype set to the subclass name. An exact
            // instance, or a null defaultType, writes no attribute.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }

            // Fields are written only after the attribute, because an XmlWriter accepts attributes
            // just until the first child content.
            WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Serialize the message's element into an XML Stream
        /// </summary>
        /// <param name="context">Serializationcontext</param>
        //---------------------------------------------------------------------
        protected virtual void WriteToXMLElem(
            SerializationContext context)
        //---------------------------------------------------------------------
        {
            // Int32
            XMLTools.WriteMandatoryIntInElement(this.Layout, context, "layout");
            // Int32
            XMLTools.WriteOptionalIntInElement(this.Ratio1, context, "ratio1");
            // Int32
            XMLTools.WriteOptionalIntInElement(this.Ratio2, context, "ratio2");
            // Int32
            XMLTools.WriteOptionalIntInElement(this.Ratio3, context, "ratio3");
            // MDCObjectDisplayZone
            context.XmlTextWriter.WriteStartElement("zones");
            // The fields go out in the order layout, ratio1, ratio2, ratio3, zones. Each zone is
            // declared as MDCObjectDisplayZone, so subclass zones gain sdstype.
            foreach (MDCObjectDisplayZone item in this.Zones)
            {
                item.WriteToXML(context, "zone", typeof(MDCObjectDisplayZone));
            }
            // Closes the zones wrapper, which exists even when the list is empty.
            context.XmlTextWriter.WriteEndElement();
        }

        //-------------
        // Write Json
        //-------------

        /// <summary>
        /// Serialize the message into Json
        /// </summary>
        /// <param name="context">Serializationcontext</param>
        //---------------------------------------------------------------------
        public virtual void WriteToJSON(
            SerializationContext context, Type defaultType)
        //---------------------------------------------------------------------
        {
            // Writes a bare object for use as an array entry; the zone loop below uses the same
            // overload on each zone.
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        //---------------------------------------------------------------------
        public virtual void WriteToJSON(
            SerializationContext context,
            string rootTagOverride,
            Type defaultType)
        //---------------------------------------------------------------------
        {
            // The property name comes first and then the object, so the caller must already have
            // an object open around it.
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MDCObjectTypeDisplayOptions");
            }

            // When sdstype is written, it is the first property inside the object, ahead of every
            // field.
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        //---------------------------------------------------------------------
        protected virtual void WriteToJSONElem(
            SerializationContext context)
        //---------------------------------------------------------------------
        {
            // Int32
            JSONTools.WriteMandatoryIntInElement(this.Layout, context, "layout");
            // Int32
            JSONTools.WriteOptionalIntInElement(this.Ratio1, context, "ratio1");
            // Int32
            JSONTools.WriteOptionalIntInElement(this.Ratio2, context, "ratio2");
            // Int32
            JSONTools.WriteOptionalIntInElement(this.Ratio3, context, "ratio3");
            // MDCObjectDisplayZone
            context.JsonTextWriter.WritePropertyName("zones");
            // Zones always become an array, which is [] when the list is empty.
            context.JsonTextWriter.WriteStartArray();
            foreach (MDCObjectDisplayZone item in this.Zones)
            {
                item.WriteToJSON(context, typeof(MDCObjectDisplayZone));
            }
            context.JsonTextWriter.WriteEndArray();
        }

        //----------
        // Read Json
        //----------

        /// <summary>
        /// Read the message from Json.
        /// </summary>
        /// <param name="context">Serializationcontext</param>
        //---------------------------------------------------------------------
        public virtual void ReadFromJSON(
            DeserializationContext context)
        //---------------------------------------------------------------------
        {
            // Runs until the first EndObject, so each field reader has to finish on the last token
            // of its value. Otherwise the closing brace of a nested zone would stop this loop.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem(context))
                    {
                        // Unknown properties are dropped silently here, whereas the XML reader
                        // records a warning for them.
                        context.JsonTextReader.Skip();
                    }
                }
                // Moves off the handled token toward the next property or this object's closing
                // brace.
                context.JsonTextReader.Read();
            }
        }

        /// <summary>
        /// Read the message from Json.
        /// </summary>
        /// <param name="context">Serializationcontext</param>
        //---------------------------------------------------------------------
        protected virtual bool ReadFromJSONElem(
            DeserializationContext context)
        //---------------------------------------------------------------------
        {
            // The current token is a property name, and Value holds its text.
            switch (context.JsonTextReader.Value.ToString())
            {
                // Int32
                case "layout":
                    // The int helpers are called with the reader still on the property name; no
                    // Read comes first.
                    Layout = JSONTools.ReadMandatoryIntInElement(context);
                    return true;
                // Int32
                case "ratio1":
                    // A ratio absent from the JSON leaves its field as it was: null on a fresh
                    // instance.
                    Ratio1 = JSONTools.ReadOptionalIntInElement(context);
                    return true;
                // Int32
                case "ratio2":
                    Ratio2 = JSONTools.ReadOptionalIntInElement(context);
                    return true;
                // Int32
                case "ratio3":
                    Ratio3 = JSONTools.ReadOptionalIntInElement(context);
                    return true;
                // MDCObjectDisplayZone
                case "zones":
                    // Zones are read into the list this object already owns.
                    ListTools<MDCObjectDisplayZone>.ReadListInJsonElement(Zones, context, "zone", typeof(MDCObjectDisplayZone));
                    return true;
            }

            // Returning false leads ReadFromJSON to skip the property together with its value.
            return false;
        }
    }
}
