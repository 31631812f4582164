/*
 * Carries a list of MCode values naming objects to merge, together with one block of binary data,
 * and converts them to and from XML and JSON. The class implements IMessage directly, so its
 * element readers and writers have no base to call and handle only objectsToMerge and binary.
 * Reading walks one object's children and dispatches each name through ReadFromXMLElem or
 * ReadFromJSONElem. Writing opens the wrapper, adds sdstype when the runtime type differs from the
 * expected one, and emits objectsToMerge before binary.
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
    /// Message with merge options
    /// </summary>


    [Serializable]
    public class MDCObjectMergeOptions :  TorroVan.LowLevel.IMessage {


        // Table access
        public IList<MCode> ObjectsToMerge = new List<MCode>() ;



        // Binary access
        public BinaryData Binary = new BinaryData () ;



        public MDCObjectMergeOptions () {
            InitializeSpecificFields () ;
        }

        // Copy constructor
        public MDCObjectMergeOptions ( MDCObjectMergeOptions toCopy ) {
            // Building ObjectsToMerge manually
            ObjectsToMerge = new List<MCode> (toCopy.ObjectsToMerge) ;
            // ObjectsToMerge above is rebuilt as a new list, so changes to the copy's list leave
            // toCopy's untouched. Binary, by contrast, is assigned straight from toCopy.
            Binary = toCopy.Binary ;
        }

        /// <summary>
        /// There is no base Initialize here, so only this class's own step runs.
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
                // A self-closing element has no children and no end tag. Returning here keeps the
                // loop from consuming the node after it, and both fields keep their current
                // values.
                return ;
            }

            // Reading subfields
            while (true) {
                // Direct children sit one level below the start element. Deeper nodes, such as the
                // content of an unknown tag, match neither branch and are passed over.
                context.XmlTextReader.Read () ;

                // Checking for termination
                if (context.XmlTextReader.Depth == depth
                && context.XmlTextReader.NodeType == XmlNodeType.Element) {

                    // Pushing context
                    context.ErrorBag.PushContext (context.XmlTextReader.Name) ;

                    // Handling unknown tag
                    if (ReadFromXMLElem (context) == false) {
                        // An unknown tag adds a warning and reading continues.
                        context.ErrorBag.AddEntry (ErrorBag.EntryType.Warning ,
                            "Unknown tag read");
                    }

                    // Popping context
                    context.ErrorBag.PopContext () ;
                }

                // Checking for termination
                else if (context.XmlTextReader.Depth < depth) {
                    // The depth dropped below the children's level, so the reader is on the end
                    // tag of this element.
                    break ;
                }

            }
        }

        protected virtual bool ReadFromXMLElem ( DeserializationContext context ) {
            // Tag
            switch (context.XmlTextReader.Name) {

                // Both readers work on objects the fields already hold: ObjectsToMerge and Binary
                // are passed in, not assigned, so both must be non-null before reading.
                case "objectsToMerge" :
                    // Mandatory one choice only
                    ListTools<MCode>.ReadListInElement (ObjectsToMerge, context , "objectToMerge" , typeof (MCode)) ;
                    return true ;

                case "binary" :
                    // Simple binaray
                    XMLTools.ReadBinaryDataInElement (Binary , context) ;
                    return true ;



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
                context.XmlTextWriter.WriteStartElement ("MDCObjectMergeOptions") ;
            }

            // Is there a type difference?
            if (defaultType != null && defaultType.Equals (GetType ()) == false) {
                // sdstype is added only when a defaultType is given and differs from the runtime
                // class, for example a subclass instance written with defaultType
                // typeof(MDCObjectMergeOptions).
                context.XmlTextWriter.WriteAttributeString ("sdstype" , GetType ().Name) ;
            }

            WriteToXMLElem (context) ;

            context.XmlTextWriter.WriteEndElement () ;
        }

        protected virtual void WriteToXMLElem ( SerializationContext context ) {

            // table with no element class
            context.XmlTextWriter.WriteStartElement ("objectsToMerge") ;
            // The wrapper is written even for an empty list, and each entry becomes an
            // objectToMerge element.
            foreach (MCode cur in ObjectsToMerge)
            {
                cur.WriteToXML (context , "objectToMerge" , typeof (MCode)) ;
            } 
            context.XmlTextWriter.WriteEndElement () ;
            // binary always follows objectsToMerge in the output, though the reader matches by
            // name and accepts either order.
            XMLTools.WriteBinaryDataInElement (Binary , context , "binary") ;

        }

        // Write to JSON
        public virtual void WriteToJSON ( SerializationContext context , Type defaultType ) {
            // This overload writes an unnamed object, for use inside an array. The overload below
            // writes the property name first and needs an enclosing object to be open.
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
                context.JsonTextWriter.WritePropertyName ("MDCObjectMergeOptions") ;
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

            context.JsonTextWriter.WritePropertyName ("objectsToMerge") ;
            // table with no element class
            context.JsonTextWriter.WriteStartArray () ;

            foreach (MCode cur in ObjectsToMerge)
            {
                cur.WriteToJSON (context , typeof (MCode)) ;
            }

            context.JsonTextWriter.WriteEndArray () ;
            // The JSON form mirrors the XML one: an objectsToMerge array, which is [] for an empty
            // list, followed by the binary property.
            JSONTools.WriteBinaryDataInElement (Binary , context , "binary") ;

        }

        // Read from JSON
        public virtual void ReadFromJSON ( DeserializationContext context ) {

            // Reading subfields
            while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
                // The loop ends at the first EndObject it reaches, so an unknown property is
                // skipped whole. Otherwise the end of a nested object in its value would stop
                // reading early.
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName
                 && ReadFromJSONElem (context) == false) {
                    context.JsonTextReader.Skip () ;
                }

                context.JsonTextReader.Read () ;
            }
        }

        protected virtual bool ReadFromJSONElem ( DeserializationContext context ) {

            // This is called only on a PropertyName token, so Value holds the name, and it is
            // matched case-sensitively.
            switch ((context.JsonTextReader.Value).ToString ()) {

                case "objectsToMerge" :
                    // Mandatory one choice only
                    ListTools<MCode>.ReadListInJsonElement (ObjectsToMerge, context , "objectToMerge" , typeof (MCode));
                    return true ;

                case "binary" :
                    // Simple binaray
                    JSONTools.ReadBinaryDataInElement (Binary , context) ;
                    return true ;



                default :
                    // Unknown tag
                    return false ;

            }
        }


    }


}
