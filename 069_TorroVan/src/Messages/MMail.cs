/*
 * Holds the recipients and subject of a mail, as three string lists for to, cc and bcc plus a
 * subject string, and converts them to and from XML and JSON. MTextMail and MDCObjectMail extend
 * this class, and their element readers and writers call these first, so the recipient lists and
 * subject lead every serialized mail. XML reading walks the direct children of one element and
 * JSON reading the properties of one object. Each name goes to the virtual ReadFromXMLElem or
 * ReadFromJSONElem, which a subclass overrides to add its own names.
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
    /// Generic mail type.
    /// </summary>


    [Serializable]
    public class MMail :  TorroVan.LowLevel.IMessage {


        // Field access
        public string Subject ;


        // Table access
        public IList<string> Tos = new List<string>() ;

        /// <summary>
        /// The three recipient lists are created here and filled in place by the list readers,
        /// which receive the list instead of assigning the field. None of them may be null when
        /// reading.
        /// </summary>
        public IList<string> Ccs = new List<string>() ;

        public IList<string> Bccs = new List<string>() ;



        /// <summary>
        /// The subclass constructors implicitly run this one before their own bodies.
        /// </summary>
        public MMail () {
            InitializeSpecificFields () ;
        }

        // Copy constructor
        public MMail ( MMail toCopy ) {
            // Building Tos manually
            Tos = new List<string> (toCopy.Tos) ;

            // Building Ccs manually
            Ccs = new List<string> (toCopy.Ccs) ;

            // Building Bccs manually
            Bccs = new List<string> (toCopy.Bccs) ;

            // The lists above are new List instances, so adding or removing addresses on the copy
            // leaves toCopy's lists unchanged. The subject is a string and is simply assigned.
            Subject = toCopy.Subject ;
        }

        /// <summary>
        /// MTextMail and MDCObjectMail override this and call base.Initialize first, so this step
        /// runs before theirs.
        /// </summary>
        public virtual void Initialize () {
            InitializeSpecificFields () ;
        }

        void InitializeSpecificFields () {
        }

        // Read from XML
        public virtual void ReadFromXML ( DeserializationContext context ) {
            // Recording depth
            int depth = context.XmlTextReader.Depth + 1 ;

            // Handling no subfield
            if (context.XmlTextReader.IsEmptyElement == true) {
                // A self-closing element has no end tag. Returning keeps the loop below from
                // consuming the node after it, and every field keeps its current value.
                return ;
            }

            // Reading subfields
            while (true) {
                // A start element at depth 1 makes depth 2, so tos, ccs, bccs and subject at depth
                // 2 are dispatched. Nodes at depth 3 left unread by a handler are passed over, and
                // the end tag back at depth 1 breaks the loop.
                context.XmlTextReader.Read () ;

                // Checking for termination
                if (context.XmlTextReader.Depth == depth
                && context.XmlTextReader.NodeType == XmlNodeType.Element) {

                    // Pushing context
                    context.ErrorBag.PushContext (context.XmlTextReader.Name) ;

                    // Handling unknown tag
                    if (ReadFromXMLElem (context) == false) {
                        // An unknown child only adds a warning under the pushed context, and
                        // reading continues with the next node.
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

        protected virtual bool ReadFromXMLElem ( DeserializationContext context ) {
            // Tag
            switch (context.XmlTextReader.Name) {

                // Each list reader gets its list and the item name to, cc or bcc, the same item
                // names WriteToXMLElem writes.
                case "tos" :
                    // Simple table
                    XMLTools.ReadStringListInElement (Tos , context , "to") ;
                    return true ;

                case "ccs" :
                    // Simple table
                    XMLTools.ReadStringListInElement (Ccs , context , "cc") ;
                    return true ;

                case "bccs" :
                    // Simple table
                    XMLTools.ReadStringListInElement (Bccs , context , "bcc") ;
                    return true ;

                case "subject" :
                    // Simple mandatory
                    Subject = XMLTools.ReadMandatoryStringInElement (context) ;
                    return true ;



                // Returning false lets an overriding subclass try its own names after this one,
                // and lets ReadFromXML warn when no class in the chain matches.
                default :
                    // Unknown tag
                    return false ;

            }
        }

        //Write to XML
        public virtual void WriteToXML ( SerializationContext context , string rootTagOverride , Type defaultType ) {
            // Writing tag
            if (rootTagOverride != null) {
                context.XmlTextWriter.WriteStartElement (rootTagOverride) ;
            } else {
                context.XmlTextWriter.WriteStartElement ("MMail") ;
            }

            // Is there a type difference?
            if (defaultType != null && defaultType.Equals (GetType ()) == false) {
                // For example, an MTextMail written with defaultType typeof(MMail) gets
                // sdstype="MTextMail", naming its runtime class. With a null defaultType nothing
                // is added.
                context.XmlTextWriter.WriteAttributeString ("sdstype" , GetType ().Name) ;
            }

            WriteToXMLElem (context) ;

            context.XmlTextWriter.WriteEndElement () ;
        }

        protected virtual void WriteToXMLElem ( SerializationContext context ) {

            //SimpleTable
            context.XmlTextWriter.WriteStartElement ("tos") ;
            	// Each address is written as a to element inside tos, and an empty list leaves tos
            	// with no children.
            	foreach (string cur in Tos)
            	{
            	XMLTools.WriteMandatoryStringInElement ( cur , context , "to") ; 
            	} 
            context.XmlTextWriter.WriteEndElement () ;

            //SimpleTable
            context.XmlTextWriter.WriteStartElement ("ccs") ;
            	foreach (string cur in Ccs)
            	{
            	XMLTools.WriteMandatoryStringInElement ( cur , context , "cc") ; 
            	} 
            context.XmlTextWriter.WriteEndElement () ;

            //SimpleTable
            context.XmlTextWriter.WriteStartElement ("bccs") ;
            	foreach (string cur in Bccs)
            	{
            	XMLTools.WriteMandatoryStringInElement ( cur , context , "bcc") ; 
            	} 
            context.XmlTextWriter.WriteEndElement () ;
            // subject is written after the three lists, and subclass elements are appended after
            // it.
            XMLTools.WriteMandatoryStringInElement (Subject , context , "subject") ;

        }

        // Write to JSON
        public virtual void WriteToJSON ( SerializationContext context , Type defaultType ) {
            // This overload writes an unnamed object, as used for an array item. The overload
            // below writes a property name first and needs an open enclosing object.
            context.JsonTextWriter.WriteStartObject () ;

            // Is there a type difference?
            if (defaultType != null && defaultType.Equals (GetType ()) == false) {
                context.JsonTextWriter.WritePropertyName ("sdstype") ;
                context.JsonTextWriter.WriteValue (GetType ().Name) ;
            }

            WriteToJSONElem (context) ;

            context.JsonTextWriter.WriteEndObject () ;
        }

        public virtual void WriteToJSON ( SerializationContext context , string rootTagOverride , Type defaultType ) {

            // Writing tag
            if (rootTagOverride != null) {
                context.JsonTextWriter.WritePropertyName (rootTagOverride) ;
            } else {
                context.JsonTextWriter.WritePropertyName ("MMail") ;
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

        protected virtual void WriteToJSONElem ( SerializationContext context ) {

            // SimpleTable
            context.JsonTextWriter.WritePropertyName ("tos") ;
            context.JsonTextWriter.WriteStartArray () ;
            foreach (string cur in Tos)
            {
                // Null entries are left out of the array, so it can hold fewer items than the
                // list. For example, ["first", null, "third"] is written as ["first", "third"].
                if (cur != null)
                {
                    context.JsonTextWriter.WriteValue (cur) ;
                }
            }
            context.JsonTextWriter.WriteEndArray () ;

            // SimpleTable
            context.JsonTextWriter.WritePropertyName ("ccs") ;
            context.JsonTextWriter.WriteStartArray () ;
            foreach (string cur in Ccs)
            {
                if (cur != null)
                {
                    context.JsonTextWriter.WriteValue (cur) ;
                }
            }
            context.JsonTextWriter.WriteEndArray () ;

            // SimpleTable
            context.JsonTextWriter.WritePropertyName ("bccs") ;
            context.JsonTextWriter.WriteStartArray () ;
            foreach (string cur in Bccs)
            {
                if (cur != null)
                {
                    context.JsonTextWriter.WriteValue (cur) ;
                }
            }
            context.JsonTextWriter.WriteEndArray () ;
            // subject follows the three arrays, and subclass properties are written after it.
            JSONTools.WriteMandatoryStringInElement ( Subject , context , "subject") ;

        }

        // Read from JSON
        public virtual void ReadFromJSON ( DeserializationContext context ) {

            // Reading subfields
            while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
                // Reading stops at the first EndObject reached. An unknown property is skipped
                // together with its whole value, so the end of a nested object in that value
                // cannot end the loop early.
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName
                 && ReadFromJSONElem (context) == false) {
                    context.JsonTextReader.Skip () ;
                }

                context.JsonTextReader.Read () ;
            }
        }

        protected virtual bool ReadFromJSONElem ( DeserializationContext context ) {

            // This is called only on a PropertyName token, so Value is the name being matched,
            // case included.
            switch ((context.JsonTextReader.Value).ToString ()) {

                case "tos" :
                    // Simple table
                    JSONTools.ReadStringListInElement (Tos , context , "to") ;
                    return true ;

                case "ccs" :
                    // Simple table
                    JSONTools.ReadStringListInElement (Ccs , context , "cc") ;
                    return true ;

                case "bccs" :
                    // Simple table
                    JSONTools.ReadStringListInElement (Bccs , context , "bcc") ;
                    return true ;

                case "subject" :
                    // Simple mandatory
                    Subject = JSONTools.ReadMandatoryStringInElement (context) ;
                    return true ;



                // The false return goes back to a subclass override, which then tries its own
                // names, or to ReadFromJSON, which skips the property.
                default :
                    // Unknown tag
                    return false ;

            }
        }


    }


}
