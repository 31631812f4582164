/*
 * Holds three yes/no switches for primary files, renditions and notes, and moves them to and from
 * XML and JSON. Writing goes through WriteToXML or one of the WriteToJSON overloads. Each opens
 * the element or object, adds an sdstype marker when the runtime type differs from the expected
 * one, and hands the fields to the matching Elem writer. Reading runs a loop in ReadFromXML or
 * ReadFromJSON that passes each child element or property name to ReadFromXMLElem or
 * ReadFromJSONElem. Those match by name, so the order of fields in the input does not matter, and
 * because they are virtual a derived message can try its own names after these.
 */
namespace TorroVan.Messages
{
using System;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

    //==============================================================
    [System.Serializable]
    public class MChunkFilter : IMessage
    {
        /// <summary>
        /// Each flag is written and read under the names allowsPrimaryFiles, allowsRenditions and
        /// allowsNotes. Input that lacks one of those names leaves that field as it was, which is
        /// false on a new instance.
        /// </summary>
        public System.Boolean AllowsPrimaryFiles;
        public System.Boolean AllowsRenditions;
        public System.Boolean AllowsNotes;
        

        /// <summary>
        /// Initializes a new instance of the <see cref="MChunkFilter"/> class.
        /// </summary>
        public MChunkFilter()
        {
            // InitializeSpecificFields has an empty body, so a new filter starts with all three
            // flags at the default false.
            this.InitializeSpecificFields();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="MChunkFilter"/> class.
        /// </summary>
        /// <param name="toCopy">To copy.</param>
        public MChunkFilter(MChunkFilter toCopy)
        {
            // Copies the three flags value for value. The source must not be null, because its
            // fields are read directly and a null source throws NullReferenceException.
            this.AllowsPrimaryFiles = toCopy.AllowsPrimaryFiles;
            this.AllowsRenditions = toCopy.AllowsRenditions;
            this.AllowsNotes = toCopy.AllowsNotes;
        }


        /// <summary>
        /// Initializes this instance.
        /// </summary>
        public virtual void Initialize()
        {
            // Calling Initialize on an existing instance does not reset the flags, because the
            // helper it calls has an empty body.
            this.InitializeSpecificFields();
        }

        /// <summary>
        /// Initializes the specific fields.
        /// </summary>
        private void InitializeSpecificFields()
        {
        }

        //==============================================================
        public virtual void ReadFromXML(DeserializationContext context)
        {
            // Children of the current element sit one level deeper than it. With the start tag at
            // depth 2, children are at depth 3, and the loop stops at the first node at depth 2 or
            // less, which is this element's closing tag.
            int ParentDepth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no children and no end tag to stop at, so the method
            // returns at once and every field keeps its value.
            if (context.XmlTextReader.IsEmptyElement)
                return;
            do
            {
                // Advances one node at a time. Whitespace, end tags at ParentDepth and anything
                // nested deeper match neither branch and are passed over, so after an unknown
                // child has been warned about, its inner nodes are stepped through with no effect.
                context.XmlTextReader.Read();
                if ((context.XmlTextReader.Depth == ParentDepth)
                && (context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element))
                {
                    // The child's name is pushed as error context before it is handled and popped
                    // afterwards, so each push is paired with a pop whether or not the tag is
                    // known.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                    {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < ParentDepth)
                    break;
            } while (true);
        }

        /// <summary>
        /// Returns true when the current element name is one of the three flag names and its value
        /// has been stored, and false otherwise so the caller can warn. The string switch is
        /// case-sensitive, so AllowsNotes would not match allowsNotes.
        /// </summary>
        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
                case "allowsPrimaryFiles":
                    this.AllowsPrimaryFiles = XMLTools.ReadMandatoryBoolInElement(context); 
                    return true;
                case "allowsRenditions":
                    this.AllowsRenditions = XMLTools.ReadMandatoryBoolInElement(context); 
                    return true;
                case "allowsNotes":
                    this.AllowsNotes = XMLTools.ReadMandatoryBoolInElement(context); 
                    return true;
            }
            return false;
        }

        //==============================================================
        public virtual void WriteToXML(SerializationContext context, System.String rootTagOverride, System.Type defaultType)
        {
            // A non-null rootTagOverride replaces the default element name MChunkFilter. Only the
            // outer tag changes; the child names stay the same.
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MChunkFilter");
            // sdstype is emitted only when an expected type was given and the instance is of
            // another type, for example a subclass written where MChunkFilter is expected. With
            // defaultType null, no marker is written.
            if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            // Fields are written through the virtual WriteToXMLElem, so a subclass can add its own
            // fields inside this same element before it is closed.
            this.WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            // Writes the three flags in a fixed order. The readers match by name, so input does
            // not have to follow this order.
            XMLTools.WriteMandatoryBoolInElement(this.AllowsPrimaryFiles, context, "allowsPrimaryFiles");
            XMLTools.WriteMandatoryBoolInElement(this.AllowsRenditions, context, "allowsRenditions");
            XMLTools.WriteMandatoryBoolInElement(this.AllowsNotes, context, "allowsNotes");
        }

        //==============================================================
        public virtual void WriteToJSON(SerializationContext context, System.Type defaultType)
        {
            // Writes a bare object with no property name in front of it, for a caller whose writer
            // already stands where a value is expected.
            context.JsonTextWriter.WriteStartObject();
            if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Unlike the overload above, this one first writes a property name, either the override or
        /// MChunkFilter. It must therefore be called while the writer is inside an enclosing
        /// object.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, System.String rootTagOverride, System.Type defaultType)
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MChunkFilter");
            context.JsonTextWriter.WriteStartObject();
            if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            JSONTools.WriteMandatoryBoolInElement(this.AllowsPrimaryFiles, context, "allowsPrimaryFiles");
            JSONTools.WriteMandatoryBoolInElement(this.AllowsRenditions, context, "allowsRenditions");
            JSONTools.WriteMandatoryBoolInElement(this.AllowsNotes, context, "allowsNotes");
        }

        //==============================================================
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // Loops until this object's EndObject token and handles at most one property name per
            // pass before advancing.
            while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
                {
                    // An unknown property's value is skipped whole, so the inner names of a nested
                    // object or array under an unknown name never reach this loop.
                    if (!ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                }
                // Moves to the next token. After a skipped property, this lands on the following
                // property name or on EndObject.
                context.JsonTextReader.Read();
            }
        }

        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            // While the reader is on a PropertyName token, Value holds the name as a string. The
            // matching helper is called with the reader still on that name.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "allowsPrimaryFiles":
                    this.AllowsPrimaryFiles = JSONTools.ReadMandatoryBoolInElement(context); 
                    return true;
                case "allowsRenditions":
                    this.AllowsRenditions = JSONTools.ReadMandatoryBoolInElement(context); 
                    return true;
                case "allowsNotes":
                    this.AllowsNotes = JSONTools.ReadMandatoryBoolInElement(context); 
                    return true;
            }
            return false;
        }

    }
}
