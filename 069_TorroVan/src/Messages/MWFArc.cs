/*
 * Represents a message made of an optional long Id, four MCode references and two lists of
 * localized labels and descriptions, and moves it to and from XML and JSON through a
 * DeserializationContext or SerializationContext. Readers walk the input and hand each child
 * element or property name to a per-field switch. That switch assigns only the fields it meets, so
 * anything absent keeps the value the instance already had. Writers open the container, optionally
 * tag it with the runtime type name under "sdstype", then emit every field in a fixed order. The
 * public entry points call the protected virtual ...Elem methods, so an override there is reached
 * from both directions.
 */
using System;
using System.Xml;
using System.Collections;
using System.Collections.Generic;

using Newtonsoft.Json;
using ZalmeZa.Tools;

using TorroVan.LowLevel;

namespace TorroVan.Messages {

[Serializable]
public class MWFArc : IMessage {
    #region Sdt variables
    /// <summary>
    /// Nullable, so an absent id stays distinct from zero; read and written with the Optional long
    /// helpers.
    /// </summary>
    public  long?                    Id ;
    public  MCode                    Code;
    /// <summary>
    /// Created empty at declaration so the writers' foreach loops have a list to walk and the
    /// readers a list to fill; the copy constructor replaces it with a new list.
    /// </summary>
    public  IList<MLocalizedLabel>          Labels = new List<MLocalizedLabel>();
    public  IList<MLocalizedDescription>    Descriptions = new List<MLocalizedDescription>();
    public  MCode                    Graph;
    public  MCode                    StartNode;
    public  MCode                    EndNode;
    #endregion


    /// <summary>
    /// Labels and Descriptions are already empty lists from their field initializers when this
    /// runs, and InitializeSpecificFields has an empty body.
    /// </summary>
    public MWFArc() {
        InitializeSpecificFields();
    }

    /// <summary>
    /// Copies Id by value and each MCode through the constructor of its runtime type that takes one
    /// argument, so a subclass of MCode stays that subclass in the copy; a null field stays null.
    /// toCopy itself must not be null.
    /// </summary>
    public MWFArc(MWFArc toCopy)
    {
        Id = toCopy.Id;
        // Activator.CreateInstance throws MissingMethodException when the runtime type has no
        // public constructor accepting the passed instance.
        Code =  toCopy.Code != null ? (MCode) Activator.CreateInstance(toCopy.Code.GetType(), new object[] { toCopy.Code }) : null;
       
        // New list, same element objects: adding or removing items in the copy leaves the original
        // list alone, but a change made to a label object is seen by both.
        Labels = new List<MLocalizedLabel>(toCopy.Labels);
       
        Descriptions = new List<MLocalizedDescription>(toCopy.Descriptions);
       
        Graph =  toCopy.Graph != null ? (MCode) Activator.CreateInstance(toCopy.Graph.GetType(), new object[] { toCopy.Graph }) : null;
        StartNode =  toCopy.StartNode != null ? (MCode) Activator.CreateInstance(toCopy.StartNode.GetType(), new object[] { toCopy.StartNode }) : null;
        EndNode =  toCopy.EndNode != null ? (MCode) Activator.CreateInstance(toCopy.EndNode.GetType(), new object[] { toCopy.EndNode }) : null;
    }

    /// <summary>
    /// Public hook that reruns the type-specific setup; with the empty InitializeSpecificFields it
    /// changes no field.
    /// </summary>
    public virtual void Initialize() {
        InitializeSpecificFields();
    }
    private void InitializeSpecificFields() {
    }

    #region XML serialization & deserialization
    /// <summary>
    /// Expects the reader on this object's start element. Children sit one level deeper, so
    /// initialDepth is the child depth: with &lt;MWFArc&gt; at depth 2, &lt;code&gt; and
    /// &lt;labels&gt; are at 3, and reaching &lt;/MWFArc&gt; at depth 2 ends the loop.
    /// </summary>
    public virtual void ReadFromXML(DeserializationContext context)
    {
        int initialDepth = context.XmlTextReader.Depth + 1;

        // A self-closing element has no children and no end tag; reading on would move into the
        // parent's content, so return at once.
        if(context.XmlTextReader.IsEmptyElement)
            return;

        while( true )
        {
            context.XmlTextReader.Read();

            // Only direct child elements are dispatched; text, end tags and deeper nodes are read
            // past without action. An unknown child is not skipped, so its own subtree is simply
            // passed over by this loop.
            if( context.XmlTextReader.Depth == initialDepth && context.XmlTextReader.NodeType == XmlNodeType.Element )
            { 
                // The tag name brackets whatever the field reader adds to the error bag, and is
                // popped before the next sibling is handled.
                context.ErrorBag.PushContext( context.XmlTextReader.Name );

                if( !ReadFromXMLElem(context) ) //Unknown tag
                    context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");

                context.ErrorBag.PopContext();
            }
            else if( context.XmlTextReader.Depth < initialDepth )
                break;
        }

    }

    /// <summary>
    /// Maps one child tag to a field and returns false for unrecognized tags so the caller can
    /// warn. Only the matching field is assigned, so a missing tag leaves the current value and a
    /// repeated id or MCode tag is overwritten by the later one.
    /// </summary>
    protected virtual bool ReadFromXMLElem( DeserializationContext context )
    {
         switch( context.XmlTextReader.Name )
         {
            
            case "id":  
                Id =  XMLTools.ReadOptionalLongInElement(context);
                return true;
                
            case "code":  
                // ReadCompatibleObject is told to expect MCode; the cast throws
                // InvalidCastException if it returns a non-null object of another type.
                Code =  (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
                return true;
                
            case "labels":
                // The existing Labels instance is passed with the item tag name "label", so items
                // are read into the list the object already holds.
                ListTools<MLocalizedLabel>.ReadListInElement(Labels, context, "label", typeof(MLocalizedLabel) );
                return true;
                
            case "descriptions":
                ListTools<MLocalizedDescription>.ReadListInElement(Descriptions, context, "description", typeof(MLocalizedDescription) );
                return true;
                
            case "graph":  
                Graph =  (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
                return true;
                
            case "startNode":  
                StartNode =  (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
                return true;
                
            case "endNode":  
                EndNode =  (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
                return true;
                
             default:
                return false;
         }
    }


        /// <summary>
        /// rootTagOverride lets a parent name the element after its own field; null falls back to
        /// "MWFArc".
        /// </summary>
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if(rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MWFArc");

            // sdstype is added only when the caller states an expected type and the runtime type
            // differs; for a subclass instance it carries the short Name. It must follow
            // WriteStartElement directly, since XmlWriter accepts attributes only before content.
            if(defaultType != null && (!defaultType.Equals(GetType())) )
                context.XmlTextWriter.WriteAttributeString( "sdstype", GetType().Name );

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Fixed element order: id, code, labels, descriptions, graph, startNode, endNode. The
        /// reader matches by name, so the order is not needed to read back.
        /// </summary>
        protected virtual void WriteToXMLElem( SerializationContext context )
        {

            XMLTools.WriteOptionalLongInElement( Id, context, "id");
            
            XMLTools.WriteMessageInElement(Code, context,  "code", typeof(MCode));
            
            // The labels wrapper is written even for an empty list, giving an element with no
            // label children.
            context.XmlTextWriter.WriteStartElement("labels" );
            foreach(MLocalizedLabel labelsElement in Labels) {
                labelsElement.WriteToXML(context,  "label", typeof(MLocalizedLabel));
            }
            context.XmlTextWriter.WriteEndElement();
           
            context.XmlTextWriter.WriteStartElement("descriptions" );
            foreach(MLocalizedDescription descriptionsElement in Descriptions) {
                descriptionsElement.WriteToXML(context,  "description", typeof(MLocalizedDescription));
            }
            context.XmlTextWriter.WriteEndElement();
            
            XMLTools.WriteMessageInElement(Graph, context,  "graph", typeof(MCode));
            
            XMLTools.WriteMessageInElement(StartNode, context,  "startNode", typeof(MCode));
            
            XMLTools.WriteMessageInElement(EndNode, context,  "endNode", typeof(MCode));
            
        }

    #endregion

    #region JSON serialization & deserialization
        /// <summary>
        /// Writes an unnamed object, for places where no property name is expected, such as an
        /// array item.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            if(defaultType != null && (!defaultType.Equals(GetType())))
            {
                context.JsonTextWriter.WritePropertyName( "sdstype" );
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Named form: the property name comes first, defaulting to "MWFArc", and sdstype, when
        /// needed, is the first property inside the object.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if(rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MWFArc");

            context.JsonTextWriter.WriteStartObject();
            if(defaultType != null && (!defaultType.Equals(GetType())))
            {
                context.JsonTextWriter.WritePropertyName( "sdstype" );
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Same names and order as the XML writer; labels and descriptions become JSON arrays
        /// instead of wrapper elements with item tags.
        /// </summary>
        protected virtual void WriteToJSONElem( SerializationContext context )
        {

            JSONTools.WriteOptionalLongInElement( Id, context, "id");
            
            JSONTools.WriteMessageInElement(Code, context,  "code", typeof(MCode));

            context.JsonTextWriter.WritePropertyName( "labels");
            context.JsonTextWriter.WriteStartArray();
            // Each label becomes one array item through the unnamed WriteToJSON overload; an empty
            // list gives [].
            foreach(MLocalizedLabel labelsElement in Labels) {
                labelsElement.WriteToJSON(context,  typeof(MLocalizedLabel));
            }
            context.JsonTextWriter.WriteEndArray();
           
            context.JsonTextWriter.WritePropertyName( "descriptions");
            context.JsonTextWriter.WriteStartArray();
            foreach(MLocalizedDescription descriptionsElement in Descriptions) {
                descriptionsElement.WriteToJSON(context,  typeof(MLocalizedDescription));
            }
            context.JsonTextWriter.WriteEndArray();
            
            JSONTools.WriteMessageInElement(Graph, context,  "graph", typeof(MCode));
            
            JSONTools.WriteMessageInElement(StartNode, context,  "startNode", typeof(MCode));
            
            JSONTools.WriteMessageInElement(EndNode, context,  "endNode", typeof(MCode));
            
        }

        /// <summary>
        /// Advances token by token until the reader sits on an EndObject. Each handler must leave
        /// the reader on the last token of its value, since the Read at the bottom then moves to
        /// the next property name; a handler that went one token further would make the loop miss
        /// that name. Started on the StartObject of {}, one Read reaches EndObject and nothing is
        /// assigned.
        /// </summary>
        public virtual void ReadFromJSON(DeserializationContext context)
        {

            while( context.JsonTextReader.TokenType != JsonToken.EndObject )
            {
                // Skip consumes the unknown property's value, including any nested object or
                // array, so names inside it are never dispatched.
                if( context.JsonTextReader.TokenType == JsonToken.PropertyName)
                    if( !ReadFromJSONElem(context) )//Tag not recognized
                        context.JsonTextReader.Skip();

                context.JsonTextReader.Read(); //by default, proceed to next token.
            }
        }


        protected virtual bool ReadFromJSONElem( DeserializationContext context )
        {
            // For a PropertyName token, Value holds the name.
            switch( context.JsonTextReader.Value.ToString() )
            {
                
                case "id":
                    Id =  JSONTools.ReadOptionalLongInElement(context);
                    return true;
                    
                case "code":  
                    // The MCode cases step from the property name onto its value before
                    // ReadCompatibleObject, whereas the id and list helpers are called while the
                    // reader is still on the property name.
                    context.JsonTextReader.Read();
                    Code =  (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                    
                case "labels":
                    ListTools<MLocalizedLabel>.ReadListInJsonElement(Labels, context, "label", typeof(MLocalizedLabel) );
                    return true;
                    
                case "descriptions":
                    ListTools<MLocalizedDescription>.ReadListInJsonElement(Descriptions, context, "description", typeof(MLocalizedDescription) );
                    return true;
                    
                case "graph":  
                    context.JsonTextReader.Read();
                    Graph =  (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                    
                case "startNode":  
                    context.JsonTextReader.Read();
                    StartNode =  (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                    
                case "endNode":  
                    context.JsonTextReader.Read();
                    EndNode =  (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                    
                default:
                    return false;
            }
        }
    #endregion
}
}
