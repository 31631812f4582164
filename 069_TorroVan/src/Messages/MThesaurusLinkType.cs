/*
 * Holds a code, two enumerated strings and four lists of localized labels and descriptions, and
 * converts them to and from XML and JSON. The constants give the accepted State and Kind values,
 * together with an array for each set. Readers walk the children of the current element or object
 * and dispatch each one by name to a switch that fills one field. Writers emit code, state and
 * kind, then the four lists, each inside a wrapper whose items use a singular name that the
 * readers are also given.
 */
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;

namespace TorroVan.Messages
{
    [Serializable()]
    public class MThesaurusLinkType : LowLevel.IMessage
    {
        public static readonly string STATE_ACTIVE = "A";
        public static readonly string STATE_INACTIVE = "I";
/// <summary>
/// Gathers the State constants so a value can be tested with a single membership check.
/// </summary>
public static readonly string[] ALL_STATE = new string[] {STATE_ACTIVE, STATE_INACTIVE}; // List of all possible values for this enumerated attribute

        public static readonly string KIND_HIERARCHICAL = "H"; // Hierarchical link type
        public static readonly string KIND_SEE_ALSO = "S"; // See also link type
/// <summary>
/// The Kind counterpart of ALL_STATE.
/// </summary>
public static readonly string[] ALL_KIND = new string[] {KIND_HIERARCHICAL, KIND_SEE_ALSO}; // List of all possible values for this enumerated attribute

        
        /// <summary>
        /// May hold a subclass of MCode; the copy constructor recreates it with its runtime type.
        /// </summary>
        public MCode Code;
        
        /// <summary>
        /// Enumerated value to perform control
        /// </summary>
        public string State;
        
        /// <summary>
        /// Enumerated value to perform control
        /// </summary>
        public string Kind;
        
        /// <summary>
        /// All four lists start empty so the writers can enumerate them at once, and the readers
        /// fill these instances instead of replacing them. None of them may be null when writing,
        /// because the writers loop over them without a check.
        /// </summary>
        public IList<MLocalizedLabel> Labels = new System.Collections.Generic.List<MLocalizedLabel>();
        
        public IList<MLocalizedLabel> InverseLabels = new System.Collections.Generic.List<MLocalizedLabel>();
        
        public IList<MLocalizedDescription> Descriptions = new System.Collections.Generic.List<MLocalizedDescription>();
        
        public IList<MLocalizedDescription> InverseDescriptions = new System.Collections.Generic.List<MLocalizedDescription>();
        
#region Constructors and Initializers

        public MThesaurusLinkType() 
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Constructor from a given MThesaurusLinkType object
        /// </summary>
        public MThesaurusLinkType(MThesaurusLinkType toCopy)
        {
            // Activator.CreateInstance builds a new object of Code's runtime type, so a subclass
            // stays a subclass, and passes the original to it. That type must have a public
            // constructor taking one such argument, or MissingMethodException is thrown. A null
            // Code stays null.
            this.Code = toCopy.Code != null ? ((MCode)Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code)) : null;
            this.State = toCopy.State;
            this.Kind = toCopy.Kind;
            // Each list is rebuilt, so later additions or removals on either object leave the
            // other unchanged; the entries themselves are not cloned here.
            this.Labels = new List<MLocalizedLabel>(toCopy.Labels);
            this.InverseLabels = new List<MLocalizedLabel>(toCopy.InverseLabels);
            this.Descriptions = new List<MLocalizedDescription>(toCopy.Descriptions);
            this.InverseDescriptions = new List<MLocalizedDescription>(toCopy.InverseDescriptions);
        }

        public virtual void Initialize()
        {
            this.InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

#endregion

#region XML and JSON deserialization functions

        /// <summary>
        /// Children sit one level below the start tag. With the start tag at depth 1, elementDepth
        /// is 2: each depth-2 element goes to ReadFromXMLElem, and nodes deeper than 2 are passed
        /// over. The first node back at depth 1, the end tag, ends the loop.
        /// </summary>
        public virtual void ReadFromXML(DeserializationContext context)
        {
            // A self-closing tag has no end tag. Returning here keeps the loop from consuming the
            // node that follows, and the fields keep their current values.
            if (context.XmlTextReader.IsEmptyElement) return; // Empty tag : consider that the object is initialized as expected 
            int elementDepth = context.XmlTextReader.Depth + 1;
             while(true) { // Read until the end tag of the current class is read
                context.XmlTextReader.Read();
   
                if ((context.XmlTextReader.Depth == elementDepth) && (context.XmlTextReader.NodeType == XmlNodeType.Element)) {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!this.ReadFromXMLElem(context)) {
                        // An unknown child only adds a warning under its own name as context, and
                        // reading continues with the next sibling.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                } else if (context.XmlTextReader.Depth < elementDepth) {
                    break;
                }
            };
        }

        /// <summary>
        /// Returns true when the name matched a field and that field was read, and false otherwise
        /// so the caller can warn.
        /// </summary>
        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            switch (context.XmlTextReader.Name) {
                case "code":
                    // The code element holds a nested object, read with MCode as the expected base
                    // type.
                    this.Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "state":
                    this.State = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "kind":
                    this.Kind = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "labels":
                    // Each wrapper is read with the item name its writer uses below (label,
                    // inverseLabel, description, inverseDescription). The reader and writer names
                    // must stay in step.
                    ListTools<MLocalizedLabel>.ReadListInElement(this.Labels, context, "label", typeof(MLocalizedLabel));
                    return true;
                case "inverseLabels":
                    ListTools<MLocalizedLabel>.ReadListInElement(this.InverseLabels, context, "inverseLabel", typeof(MLocalizedLabel));
                    return true;
                case "descriptions":
                    ListTools<MLocalizedDescription>.ReadListInElement(this.Descriptions, context, "description", typeof(MLocalizedDescription));
                    return true;
                case "inverseDescriptions":
                    ListTools<MLocalizedDescription>.ReadListInElement(this.InverseDescriptions, context, "inverseDescription", typeof(MLocalizedDescription));
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// Writes one element, named by rootTagOverride when one is given and MThesaurusLinkType
        /// otherwise, with the fields inside it.
        /// </summary>
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            // Write start tag
            if (rootTagOverride != null) {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            } else {
                context.XmlTextWriter.WriteStartElement("MThesaurusLinkType");
            }
            
             // If current type is not the default one (based on xsi:type in the XML), we must override it because the XML tag is reserved to the default type of the class 
            if ((defaultType != null) && !(defaultType.Equals(this.GetType()))) {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }
            this.WriteToXMLElem(context);
            
            // Write end tag
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Fields go out in a fixed order, and each list wrapper is written even when empty. An
        /// object with no labels still yields an empty labels element.
        /// </summary>
        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            XMLTools.WriteMessageInElement(this.Code, context, "code", typeof(MCode));
            XMLTools.WriteMandatoryStringInElement(this.State, context, "state");
            XMLTools.WriteMandatoryStringInElement(this.Kind, context, "kind");
            context.XmlTextWriter.WriteStartElement("labels");
            foreach (var item in this.Labels) {
                // The item name here must match the one passed to the labels reader above.
                item.WriteToXML(context, "label", typeof(MLocalizedLabel));
            }            
            context.XmlTextWriter.WriteEndElement();
            
            context.XmlTextWriter.WriteStartElement("inverseLabels");
            foreach (var item in this.InverseLabels) {
                item.WriteToXML(context, "inverseLabel", typeof(MLocalizedLabel));
            }            
            context.XmlTextWriter.WriteEndElement();
            
            context.XmlTextWriter.WriteStartElement("descriptions");
            foreach (var item in this.Descriptions) {
                item.WriteToXML(context, "description", typeof(MLocalizedDescription));
            }            
            context.XmlTextWriter.WriteEndElement();
            
            context.XmlTextWriter.WriteStartElement("inverseDescriptions");
            foreach (var item in this.InverseDescriptions) {
                item.WriteToXML(context, "inverseDescription", typeof(MLocalizedDescription));
            }            
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Writes an unnamed object, as used for array entries. The next overload writes a property
        /// name first, for a named member.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
        {
            // Write start tag
            context.JsonTextWriter.WriteStartObject();
            // If current type is not the default one (based on xsi:type in the XML), we must override it because the XML tag is reserved to the default type of the class 
            if ((defaultType != null) && !(defaultType.Equals(this.GetType()))) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
            
            // Write end tag
            context.JsonTextWriter.WriteEndObject();
        }

        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            // Write start tag
            if (rootTagOverride != null) {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            } else {
                context.JsonTextWriter.WritePropertyName("MThesaurusLinkType");
            }
            context.JsonTextWriter.WriteStartObject();
            // If current type is not the default one (based on xsi:type in the XML), we must override it because the XML tag is reserved to the default type of the class 
            if ((defaultType != null) && !(defaultType.Equals(this.GetType()))) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
            
            // Write end tag
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Lists become JSON arrays of unnamed objects, so the singular item names used in XML do
        /// not appear in this output.
        /// </summary>
        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            JSONTools.WriteMessageInElement(this.Code, context, "code", typeof(MCode));
            JSONTools.WriteMandatoryStringInElement(this.State, context, "state");
            JSONTools.WriteMandatoryStringInElement(this.Kind, context, "kind");
            context.JsonTextWriter.WritePropertyName("labels");
            context.JsonTextWriter.WriteStartArray();
            foreach (var item in this.Labels) {
                item.WriteToJSON(context, typeof(MLocalizedLabel));
            }            
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("inverseLabels");
            context.JsonTextWriter.WriteStartArray();
            foreach (var item in this.InverseLabels) {
                item.WriteToJSON(context, typeof(MLocalizedLabel));
            }            
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("descriptions");
            context.JsonTextWriter.WriteStartArray();
            foreach (var item in this.Descriptions) {
                item.WriteToJSON(context, typeof(MLocalizedDescription));
            }            
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("inverseDescriptions");
            context.JsonTextWriter.WriteStartArray();
            foreach (var item in this.InverseDescriptions) {
                item.WriteToJSON(context, typeof(MLocalizedDescription));
            }            
            context.JsonTextWriter.WriteEndArray();
        }
        /// <summary>
        /// Loops until this object's EndObject. Each PropertyName goes to ReadFromJSONElem, whose
        /// handlers consume the value; Read then advances to the next token. Unknown names are
        /// dropped without a warning.
        /// </summary>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
             while(context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject) { // Read until the end tag of the current class is read
                    if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName) {
                        if (!this.ReadFromJSONElem(context)) {
                            // Skip on a property name also passes over its value, even a nested
                            // object or array, so the loop resumes at the next property.
                            context.JsonTextReader.Skip();
                        }
                    }
                context.JsonTextReader.Read();
            };
        }

        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            switch (context.JsonTextReader.Value.ToString()) {
                case "code":
                    // Moves from the property name onto its value before reading the nested
                    // object. The string and list cases hand over the reader while it is still on
                    // the name.
                    context.JsonTextReader.Read();
                    this.Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "state":
                    this.State = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "kind":
                    this.Kind = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "labels":
                    // The item name is passed here as in XML, even though the JSON array entries
                    // written above carry no name.
                    ListTools<MLocalizedLabel>.ReadListInJsonElement(this.Labels, context, "label", typeof(MLocalizedLabel));
                    return true;
                case "inverseLabels":
                    ListTools<MLocalizedLabel>.ReadListInJsonElement(this.InverseLabels, context, "inverseLabel", typeof(MLocalizedLabel));
                    return true;
                case "descriptions":
                    ListTools<MLocalizedDescription>.ReadListInJsonElement(this.Descriptions, context, "description", typeof(MLocalizedDescription));
                    return true;
                case "inverseDescriptions":
                    ListTools<MLocalizedDescription>.ReadListInJsonElement(this.InverseDescriptions, context, "inverseDescription", typeof(MLocalizedDescription));
                    return true;
                default:
                    return false;
            }
        }
#endregion
        
    }
}
