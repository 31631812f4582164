/*
 * Holds a mail built from coded objects. To the text-mail fields it adds a send mode, two lists of
 * MCode values and optional grouping, overview, content and validity settings. XML and JSON
 * reading walk the children or properties of one object and pass each name to ReadFromXMLElem or
 * ReadFromJSONElem. Those methods first offer the name to MTextMail and MMail, and only then match
 * the names declared here. Writing opens the element or object wrapper here, then WriteToXMLElem
 * or WriteToJSONElem emits the inherited fields before this class's own, so the mail fields always
 * come first in the output.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using System.Collections.Generic;
using ZalmeZa;
using ZalmeZa.Tools;
using TorroVan.Types;
using TorroVan.LowLevel;

namespace TorroVan.Messages {

    /// <summary>
    /// Message to create a mail from a DCObject. The message can define the distribution
    /// options such as its structure (object and/or content included) and selection
    /// (format and page number).
    /// </summary>


    [Serializable]
    public class MDCObjectMail : MTextMail {


        // Fixed string access
        public static readonly string SENDMODE_OBJECT_LINK = "object_link";

        // Fixed string access
        public static readonly string SENDMODE_OBJECT_OVERVIEW = "object_overview";

        // Fixed string access
        public static readonly string SENDMODE_RENDITION_ATTACHMENT = "rendition_attachment";

        // Fixed string access
        public static readonly string SENDMODE_RENDITION_STANDARD_LINK = "rendition_standard_link";

        // Fixed string access
        public static readonly string SENDMODE_RENDITION_TEMPORARY_LINK = "rendition_temporary_link";


        // Fixed string access
        public static readonly string[] ALL_SENDMODE =
        {
            SENDMODE_OBJECT_LINK, SENDMODE_OBJECT_OVERVIEW, SENDMODE_RENDITION_ATTACHMENT,
            SENDMODE_RENDITION_STANDARD_LINK, SENDMODE_RENDITION_TEMPORARY_LINK
        };




        // Field access
        public string SendMode ;

        // Field access
        public bool? Group ;

        // Field access
        public bool? GenerateOverview ;

        // Field access
        public bool? GenerateContent ;

        // Field access
        public int? DaysOfValidity ;


        // Table access
        public IList<MCode> ObjectCodes = new List<MCode>() ;

        /// <summary>
        /// Both code lists are created here. The list readers fill the list object the field
        /// already holds and never reassign the field, so neither field may be null when
        /// ReadFromXML or ReadFromJSON runs.
        /// </summary>
        public IList<MCode> PresentationRenditionCodes = new List<MCode>() ;



        /// <summary>
        /// The MTextMail and MMail constructors run implicitly before this body, each calling its
        /// own private InitializeSpecificFields, so every level of the chain gets its step once.
        /// </summary>
        public MDCObjectMail () {
            InitializeSpecificFields () ;
        }

        // Copy constructor
        public MDCObjectMail ( MDCObjectMail toCopy ) : base (toCopy) {
            // base(toCopy) has already taken over the recipients, subject and body, so only the
            // fields declared in this class are handled here. The two code lists are rebuilt as
            // new List instances, so adding or removing codes on the copy leaves toCopy's lists
            // unchanged.
            SendMode = toCopy.SendMode ;

            // Building ObjectCodes manually
            ObjectCodes = new List<MCode> (toCopy.ObjectCodes) ;

            // Building PresentationRenditionCodes manually
            PresentationRenditionCodes = new List<MCode> (toCopy.PresentationRenditionCodes) ;

            // The nullable options are assigned as they are, null included, so an option left
            // unset on toCopy stays unset on the copy.
            Group = toCopy.Group ;

            GenerateOverview = toCopy.GenerateOverview ;

            GenerateContent = toCopy.GenerateContent ;

            DaysOfValidity = toCopy.DaysOfValidity ;
        }

        /// <summary>
        /// Calling base first means that on an MDCObjectMail the steps run in the order MMail, then
        /// MTextMail, then this class.
        /// </summary>
        public override void Initialize () {
            base.Initialize () ;
            InitializeSpecificFields () ;
        }

        /// <summary>
        /// Private and non-virtual, so each class in the chain has its own version, and this one is
        /// reached only from this class's constructor and Initialize.
        /// </summary>
        void InitializeSpecificFields () {
        }

        // Read from XML
        public override void ReadFromXML ( DeserializationContext context ) {
            // Recording depth
            int depth = context.XmlTextReader.Depth + 1 ;

            // Handling no subfield
            if (context.XmlTextReader.IsEmptyElement == true) {
                // A self-closing element has no end tag, so the loop below would read and consume
                // the node that follows it. Returning here leaves every field at its current
                // value.
                return ;
            }

            // Reading subfields
            while (true) {
                // Each pass advances one node, and depth is one more than the start element's,
                // which is the depth of its direct children. Example: a start element at depth 2
                // gives depth 3, so only elements at depth 3 are dispatched, deeper nodes left
                // behind by a handler are passed over, and the end tag back at depth 2 stops the
                // loop.
                context.XmlTextReader.Read () ;

                // Checking for termination
                if (context.XmlTextReader.Depth == depth
                && context.XmlTextReader.NodeType == XmlNodeType.Element) {

                    // Pushing context
                    context.ErrorBag.PushContext (context.XmlTextReader.Name) ;

                    // Handling unknown tag
                    if (ReadFromXMLElem (context) == false) {
                        // An unknown child only adds a warning and reading goes on, with its
                        // contents passed over by the depth check. The context pushed above is
                        // popped whether or not the tag was known.
                        context.ErrorBag.AddEntry (ErrorBag.EntryType.Warning ,
                            "Unknown tag read");
                    }

                    // Popping context
                    context.ErrorBag.PopContext () ;
                }

                // Checking for termination
                else if (context.XmlTextReader.Depth < depth) {
                    // The depth fell below the children's level, so the reader is on this
                    // element's end tag and the loop stops there.
                    break ;
                }

            }
        }

        protected override bool ReadFromXMLElem ( DeserializationContext context ) {
            // Inherited names go to MTextMail and MMail first. A false return from the whole chain
            // is what makes ReadFromXML report the tag as unknown.
            if (base.ReadFromXMLElem (context) == true) {
                return true ;
            }
            // Tag
            switch (context.XmlTextReader.Name) {

                // The switch compares names exactly, so a differently cased tag such as SendMode
                // falls to default and is reported as unknown.
                case "sendMode" :
                    // Simple mandatory
                    SendMode = XMLTools.ReadMandatoryStringInElement (context) ;
                    return true ;

                // The list reader receives the list object held by ObjectCodes, the expected item
                // name objectCode and the item type MCode, and the field itself is not reassigned.
                case "objectCodes" :
                    // Mandatory one choice only
                    ListTools<MCode>.ReadListInElement (ObjectCodes , context , "objectCode" , typeof (MCode)) ;
                    return true ;

                case "presentationRenditionCodes" :
                    // Mandatory one choice only
                    ListTools<MCode>.ReadListInElement (PresentationRenditionCodes, context , "presentationRenditionCode" , typeof (MCode)) ;
                    return true ;

                // A case here runs only for an element that is present, so Group,
                // GenerateOverview, GenerateContent and DaysOfValidity keep their prior value,
                // null on a new object, when their element is absent.
                case "group" :
                    // Simple optional
                    Group = XMLTools.ReadOptionalBoolInElement (context) ;
                    return true ;

                case "generateOverview" :
                    // Simple optional
                    GenerateOverview = XMLTools.ReadOptionalBoolInElement (context) ;
                    return true ;

                case "generateContent" :
                    // Simple optional
                    GenerateContent = XMLTools.ReadOptionalBoolInElement (context) ;
                    return true ;

                case "daysOfValidity" :
                    // Simple optional
                    DaysOfValidity = XMLTools.ReadOptionalIntInElement (context) ;
                    return true ;



                default :
                    // Unknown tag
                    return false ;

            }
        }

        //Write to XML
        public override void WriteToXML ( SerializationContext context , string rootTagOverride , Type defaultType ) {
            // Writing tag
            if (rootTagOverride != null) {
                // A caller can pass its own field name as the tag. Without one, the class name is
                // used.
                context.XmlTextWriter.WriteStartElement (rootTagOverride) ;
            } else {
                context.XmlTextWriter.WriteStartElement ("MDCObjectMail") ;
            }

            // Is there a type difference?
            if (defaultType != null && defaultType.Equals (GetType ()) == false) {
                // sdstype names the runtime class when it differs from the type the caller
                // expects. For example, an MDCObjectMail written with defaultType
                // typeof(MTextMail) gets sdstype="MDCObjectMail". With a null defaultType, or an
                // exact match, no attribute is written.
                context.XmlTextWriter.WriteAttributeString ("sdstype" , GetType ().Name) ;
            }

            // The children must come after the attribute, because an XmlWriter accepts attributes
            // only before any content of the element.
            WriteToXMLElem (context) ;

            context.XmlTextWriter.WriteEndElement () ;
        }

        protected override void WriteToXMLElem ( SerializationContext context ) {
            // Writing the base first gives the order tos, ccs, bccs, subject, body, sendMode and
            // then the fields below. The readers match by name, so they do not depend on this
            // order.
            base.WriteToXMLElem (context) ;


            XMLTools.WriteMandatoryStringInElement (SendMode , context , "sendMode") ;

            // table of simple class
            context.XmlTextWriter.WriteStartElement ("objectCodes") ;
            // The objectCodes wrapper is written even for an empty list, in which case it has no
            // children.
            foreach (MCode cur in ObjectCodes)
            {
                cur.WriteToXML (context, "objectCode" , typeof (MCode)) ;
            } 
            context.XmlTextWriter.WriteEndElement () ;

            // table with no element class
            context.XmlTextWriter.WriteStartElement ("presentationRenditionCodes") ;
            foreach (MCode cur in PresentationRenditionCodes)
            {
                cur.WriteToXML (context , "presentationRenditionCode" , typeof (MCode)) ;
            } 
            context.XmlTextWriter.WriteEndElement () ;

            XMLTools.WriteOptionalBoolInElement (Group, context, "group") ;

            XMLTools.WriteOptionalBoolInElement (GenerateOverview, context, "generateOverview") ;

            XMLTools.WriteOptionalBoolInElement (GenerateContent, context, "generateContent") ;

            XMLTools.WriteOptionalIntInElement (DaysOfValidity, context, "daysOfValidity") ;

        }

        // Write to JSON
        public override void WriteToJSON ( SerializationContext context , Type defaultType ) {
            // This overload writes an unnamed object, as needed for an array item. The overload
            // below writes a property name first.
            context.JsonTextWriter.WriteStartObject () ;

            // Is there a type difference?
            if (defaultType != null && defaultType.Equals (GetType ()) == false) {
                // sdstype is emitted as the first property, ahead of every field.
                context.JsonTextWriter.WritePropertyName ("sdstype") ;
                context.JsonTextWriter.WriteValue (GetType ().Name) ;
            }

            WriteToJSONElem (context) ;

            context.JsonTextWriter.WriteEndObject () ;
        }

        public override void WriteToJSON ( SerializationContext context , string rootTagOverride , Type defaultType ) {

            // Writing tag
            if (rootTagOverride != null) {
                // In JSON the root tag becomes a property name, so this overload needs the writer
                // to be inside an open object.
                context.JsonTextWriter.WritePropertyName (rootTagOverride) ;
            } else {
                context.JsonTextWriter.WritePropertyName ("MDCObjectMail") ;
            }

            context.JsonTextWriter.WriteStartObject () ;

            // Is there a type difference?
            if (defaultType != null && defaultType.Equals (GetType ()) == false) {
                context.JsonTextWriter.WritePropertyName ("sdstype") ;
                context.JsonTextWriter.WriteValue (GetType ().Name) ;
            }

            WriteToJSONElem (context) ;

            context.JsonTextWriter.WriteEndObject () ;
        }

        protected override void WriteToJSONElem ( SerializationContext context ) {
            // As in WriteToXMLElem, the inherited properties are emitted before this class's own.
            base.WriteToJSONElem (context) ;


            JSONTools.WriteMandatoryStringInElement (SendMode, context, "sendMode") ;

            // The arrays are always written, so an empty list becomes [].
            context.JsonTextWriter.WritePropertyName ("objectCodes") ;
            // table of simple class
            context.JsonTextWriter.WriteStartArray () ;
            foreach (MCode cur in ObjectCodes)
            {
                // Array items carry no names, so the objectCode item name used in XML has no
                // counterpart here.
                cur.WriteToJSON (context, typeof (MCode)) ;
            }

            context.JsonTextWriter.WriteEndArray () ;

            context.JsonTextWriter.WritePropertyName ("presentationRenditionCodes") ;
            // table with no element class
            context.JsonTextWriter.WriteStartArray () ;

            foreach (MCode cur in PresentationRenditionCodes)
            {
                cur.WriteToJSON (context, typeof (MCode)) ;
            }

            context.JsonTextWriter.WriteEndArray () ;

            JSONTools.WriteOptionalBoolInElement (Group, context, "group") ;

            JSONTools.WriteOptionalBoolInElement (GenerateOverview, context, "generateOverview") ;

            JSONTools.WriteOptionalBoolInElement (GenerateContent, context, "generateContent") ;

            JSONTools.WriteOptionalIntInElement (DaysOfValidity, context, "daysOfValidity") ;

        }

        // Read from JSON
        public override void ReadFromJSON ( DeserializationContext context ) {

            // Reading subfields
            while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
                // The loop stops at the first EndObject it lands on. Any nested object must
                // therefore be consumed by a handler or by Skip, or its end would stop reading
                // early.
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName
                 && ReadFromJSONElem (context) == false) {
                    // For an unknown name, Skip moves past the property's value, including a whole
                    // nested object or array, so the Read below reaches the next property.
                    context.JsonTextReader.Skip () ;
                }

                context.JsonTextReader.Read () ;
            }
        }

        protected override bool ReadFromJSONElem ( DeserializationContext context ) {
            if (base.ReadFromJSONElem (context) == true) {
                return true ;
            }

            // This is reached only on a PropertyName token, whose Value is the property name, and
            // names are matched exactly, case included.
            switch ((context.JsonTextReader.Value).ToString ()) {

                case "sendMode" :
                    // Simple mandatory
                    SendMode = JSONTools.ReadMandatoryStringInElement (context) ;
                    return true ;

                // The JSON list reader gets the same list, item name and type as the XML one and
                // fills ObjectCodes in place.
                case "objectCodes" :
                    // Mandatory one choice only
                    ListTools<MCode>.ReadListInJsonElement (ObjectCodes, context , "objectCode" , typeof (MCode));
                    return true ;

                case "presentationRenditionCodes" :
                    // Mandatory one choice only
                    ListTools<MCode>.ReadListInJsonElement (PresentationRenditionCodes, context , "presentationRenditionCode" , typeof (MCode));
                    return true ;

                case "group" :
                    // Simple optional
                    Group = JSONTools.ReadOptionalBoolInElement (context) ;
                    return true ;

                case "generateOverview" :
                    // Simple optional
                    GenerateOverview = JSONTools.ReadOptionalBoolInElement (context) ;
                    return true ;

                case "generateContent" :
                    // Simple optional
                    GenerateContent = JSONTools.ReadOptionalBoolInElement (context) ;
                    return true ;

                case "daysOfValidity" :
                    // Simple optional
                    DaysOfValidity = JSONTools.ReadOptionalIntInElement (context) ;
                    return true ;



                default :
                    // Unknown tag
                    return false ;

            }
        }


    }


}
