/*
 * Adds an optional text body to the recipients and subject inherited from MMail, and converts the
 * whole message to and from XML and JSON. Each element reader first lets MMail try the name, and
 * matches body only when MMail returns false. Each element writer emits MMail's fields and then
 * body. MDCObjectMail extends this class in the same way, so body sits between the mail fields and
 * the object fields in its output.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using ZalmeZa;
using ZalmeZa.Tools;
using TorroVan.Types;
using TorroVan.LowLevel;

namespace TorroVan.Messages {
    /// <summary>
    /// Generic text-only mail message.
    /// </summary>


    [Serializable]
    public class MTextMail : MMail {


        // Field access
        public string Body ;



        /// <summary>
        /// MMail's constructor runs implicitly first, then this class's own initializer.
        /// </summary>
        public MTextMail () {
            InitializeSpecificFields () ;
        }

        // Copy constructor
        public MTextMail ( MTextMail toCopy ) : base (toCopy) {
            // base(toCopy) takes over the recipient lists and subject, so only Body is added here.
            Body = toCopy.Body ;
        }

        /// <summary>
        /// Calling base first makes MMail's step run before this class's.
        /// </summary>
        public override void Initialize () {
            base.Initialize () ;
            InitializeSpecificFields () ;
        }

        void InitializeSpecificFields () {
        }

        // Read from XML
        public override void ReadFromXML ( DeserializationContext context ) {
            // Recording depth
            int depth = context.XmlTextReader.Depth + 1 ;

            // Handling no subfield
            if (context.XmlTextReader.IsEmptyElement == true) {
                // A self-closing element has no end tag. Returning keeps the loop from consuming
                // the node that follows it, and Body keeps its value.
                return ;
            }

            // Reading subfields
            while (true) {
                // Only elements exactly one level below the start element are dispatched, and
                // deeper nodes are passed over. The loop ends when the depth returns to the start
                // element's level at its end tag.
                context.XmlTextReader.Read () ;

                // Checking for termination
                if (context.XmlTextReader.Depth == depth
                && context.XmlTextReader.NodeType == XmlNodeType.Element) {

                    // Pushing context
                    context.ErrorBag.PushContext (context.XmlTextReader.Name) ;

                    // Handling unknown tag
                    if (ReadFromXMLElem (context) == false) {
                        // An unknown tag, one that neither MMail nor this class matched, adds a
                        // warning and reading goes on.
                        context.ErrorBag.AddEntry (ErrorBag.EntryType.Warning ,
                            "Unknown tag read");
                    }

                    // Popping context
                    context.ErrorBag.PopContext () ;
                }

                // Checking for termination
                else if (context.XmlTextReader.Depth < depth) {
                    break ;
                }

            }
        }

        protected override bool ReadFromXMLElem ( DeserializationContext context ) {
            // Inherited names are tried first, so body is reached only for a name MMail does not
            // handle.
            if (base.ReadFromXMLElem (context) == true) {
                return true ;
            }
            // Tag
            switch (context.XmlTextReader.Name) {

                // This case runs only for a body element that is present, so Body keeps its prior
                // value, null on a new object, when the element is absent.
                case "body" :
                    // Simple optional
                    Body = XMLTools.ReadOptionalStringInElement (context) ;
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
                context.XmlTextWriter.WriteStartElement (rootTagOverride) ;
            } else {
                context.XmlTextWriter.WriteStartElement ("MTextMail") ;
            }

            // Is there a type difference?
            if (defaultType != null && defaultType.Equals (GetType ()) == false) {
                // sdstype is written only with a non-null defaultType that differs from the
                // runtime class, for example an MDCObjectMail written with defaultType
                // typeof(MTextMail).
                context.XmlTextWriter.WriteAttributeString ("sdstype" , GetType ().Name) ;
            }

            WriteToXMLElem (context) ;

            context.XmlTextWriter.WriteEndElement () ;
        }

        protected override void WriteToXMLElem ( SerializationContext context ) {
            // Writing the base first gives the order tos, ccs, bccs, subject, body.
            base.WriteToXMLElem (context) ;

            XMLTools.WriteOptionalStringInElement (Body , context , "body") ;

        }

        // Write to JSON
        public override void WriteToJSON ( SerializationContext context , Type defaultType ) {
            // This overload writes an unnamed object, as used for an array item.
            context.JsonTextWriter.WriteStartObject () ;

            // Is there a type difference?
            if (defaultType != null && defaultType.Equals (GetType ()) == false) {
                context.JsonTextWriter.WritePropertyName ("sdstype") ;
                context.JsonTextWriter.WriteValue (GetType ().Name) ;
            }

            WriteToJSONElem (context) ;

            context.JsonTextWriter.WriteEndObject () ;
        }

        public override void WriteToJSON ( SerializationContext context , string rootTagOverride , Type defaultType ) {

            // Writing tag
            if (rootTagOverride != null) {
                // The root tag becomes a property name in JSON, so the writer must be inside an
                // open object.
                context.JsonTextWriter.WritePropertyName (rootTagOverride) ;
            } else {
                context.JsonTextWriter.WritePropertyName ("MTextMail") ;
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
            base.WriteToJSONElem (context) ;

            // body is written after MMail's properties, and MDCObjectMail's properties follow it.
            JSONTools.WriteOptionalStringInElement (Body , context , "body") ;

        }

        // Read from JSON
        public override void ReadFromJSON ( DeserializationContext context ) {

            // Reading subfields
            while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
                // An unknown property is skipped with its whole value, so only this object's own
                // EndObject ends the loop.
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName
                 && ReadFromJSONElem (context) == false) {
                    context.JsonTextReader.Skip () ;
                }

                context.JsonTextReader.Read () ;
            }
        }

        protected override bool ReadFromJSONElem ( DeserializationContext context ) {
            if (base.ReadFromJSONElem (context) == true) {
                return true ;
            }

            // Reached only on a PropertyName token, so Value is the name, matched
            // case-sensitively.
            switch ((context.JsonTextReader.Value).ToString ()) {

                case "body" :
                    // Simple optional
                    Body = JSONTools.ReadOptionalStringInElement (context) ;
                    return true ;



                default :
                    // Unknown tag
                    return false ;

            }
        }


    }


}
