/*
 * Holds an optional Id, mandatory Execution, Arc and ParentNodeToken longs, a creation date, an
 * optional completion date, a string ExecutionType, a Pending flag and an optional ChildNodeToken,
 * and serializes them to and from XML and JSON. Each direction has a public entry point and a
 * protected virtual ...Elem method. The entry point handles the container, the optional sdstype
 * marker and the loop over elements or tokens. The ...Elem method maps field names to the
 * Mandatory or Optional helper that matches each field's nullability. Readers assign only the
 * fields present in the input.
 */
using System;
using System.Xml;

using Newtonsoft.Json;
using ZalmeZa.Tools;

using TorroVan.LowLevel;

namespace TorroVan.Messages {
[Serializable]
public class MWFArcToken : IMessage {
    #region Sdt variables
    /// <summary>
    /// Nullable like ChildNodeToken and CompletionDate; the remaining longs, the date and the flag
    /// cannot be null and start at 0, DateTime.MinValue and false on a new instance.
    /// </summary>
    public  long?                    Id ;
    public  long                     Execution ;
    public  long                     Arc ;
    public  DateTime                 CreationDate ;
    public  DateTime?                CompletionDate ;
    /// <summary>
    /// The only reference-type field; it goes through the Mandatory string helpers in both formats.
    /// </summary>
    public  string                   ExecutionType ;
    public  bool                     Pending ;
    public  long?                    ChildNodeToken ;
    public  long                     ParentNodeToken ;
    #endregion


    public MWFArcToken() {
        InitializeSpecificFields();
    }

    /// <summary>
    /// Every field is a value type, a nullable value type or a string, so plain assignment gives a
    /// copy that shares no mutable state with toCopy.
    /// </summary>
    public MWFArcToken(MWFArcToken toCopy)
    {
        Id = toCopy.Id;
        Execution = toCopy.Execution;
        Arc = toCopy.Arc;
        CreationDate = toCopy.CreationDate;
        CompletionDate = toCopy.CompletionDate;
        ExecutionType = toCopy.ExecutionType;
        Pending = toCopy.Pending;
        ChildNodeToken = toCopy.ChildNodeToken;
        ParentNodeToken = toCopy.ParentNodeToken;
    }

    /// <summary>
    /// Reruns the type-specific setup, whose body is empty here; no field is reset.
    /// </summary>
    public virtual void Initialize() {
        InitializeSpecificFields();
    }
    private void InitializeSpecificFields() {
    }

    #region XML serialization & deserialization
    public virtual void ReadFromXML(DeserializationContext context)
    {
        // Child elements are one level below the current start element: <MWFArcToken> at depth 0
        // puts <arc> at depth 1, and </MWFArcToken> back at 0 stops the loop.
        int initialDepth = context.XmlTextReader.Depth + 1;

        // A self-closing <MWFArcToken/> has no end tag to stop on, so the method returns before
        // reading.
        if(context.XmlTextReader.IsEmptyElement)
            return;

        while( true )
        {
            context.XmlTextReader.Read();

            // Text, end tags and deeper nodes fall through both branches and are just read past.
            if( context.XmlTextReader.Depth == initialDepth && context.XmlTextReader.NodeType == XmlNodeType.Element )
            { 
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
    /// Returns true when the tag names a field. Because only the named field is set, input lacking
    /// &lt;arc&gt; leaves Arc at its previous value, 0 on a new instance, even though the field is
    /// read with a Mandatory helper.
    /// </summary>
    protected virtual bool ReadFromXMLElem( DeserializationContext context )
    {
         switch( context.XmlTextReader.Name )
         {
            
            case "id":  
                Id =  XMLTools.ReadOptionalLongInElement(context);
                return true;
                
            case "execution":  
                Execution =  XMLTools.ReadMandatoryLongInElement(context);
                return true;
                
            case "arc":  
                Arc =  XMLTools.ReadMandatoryLongInElement(context);
                return true;
                
            case "creationDate":  
                CreationDate =  XMLTools.ReadMandatoryDateTimeInElement(context);
                return true;
                
            case "completionDate":  
                CompletionDate =  XMLTools.ReadOptionalDateTimeInElement(context);
                return true;
                
            case "executionType":  
                ExecutionType =  XMLTools.ReadMandatoryStringInElement(context);
                return true;
                
            case "pending":  
                Pending =  XMLTools.ReadMandatoryBoolInElement(context);
                return true;
                
            case "childNodeToken":  
                ChildNodeToken =  XMLTools.ReadOptionalLongInElement(context);
                return true;
                
            case "parentNodeToken":  
                ParentNodeToken =  XMLTools.ReadMandatoryLongInElement(context);
                return true;
                
             default:
                return false;
         }
    }


        /// <summary>
        /// Opens &lt;MWFArcToken&gt;, or the caller's tag when rootTagOverride is not null, and
        /// closes it after the fields so the element is balanced.
        /// </summary>
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if(rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MWFArcToken");

            // Marks a subtype: with defaultType MWFArcToken and an instance of a subclass, the
            // element gets sdstype set to that subclass's Name; with equal types or a null
            // defaultType nothing is added. The attribute must precede the child elements written
            // next.
            if(defaultType != null && (!defaultType.Equals(GetType())) )
                context.XmlTextWriter.WriteAttributeString( "sdstype", GetType().Name );

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Writes all nine fields in a fixed order, using Optional helpers for the three nullable
        /// fields and Mandatory ones for the rest.
        /// </summary>
        protected virtual void WriteToXMLElem( SerializationContext context )
        {

            XMLTools.WriteOptionalLongInElement( Id, context, "id");
            
            XMLTools.WriteMandatoryLongInElement(Execution, context, "execution");
            
            XMLTools.WriteMandatoryLongInElement(Arc, context, "arc");
            
            XMLTools.WriteMandatoryDateTimeInElement(CreationDate, context, "creationDate");
            
            XMLTools.WriteOptionalDateTimeInElement(CompletionDate, context, "completionDate");
            
            XMLTools.WriteMandatoryStringInElement(ExecutionType, context, "executionType");
            
            XMLTools.WriteMandatoryBoolInElement(Pending, context, "pending");
            
            XMLTools.WriteOptionalLongInElement( ChildNodeToken, context, "childNodeToken");
            
            XMLTools.WriteMandatoryLongInElement(ParentNodeToken, context, "parentNodeToken");
            
        }

    #endregion

    #region JSON serialization & deserialization
        /// <summary>
        /// Unnamed object form, for array items or top-level values; the other overload differs
        /// only in writing a property name first.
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
        /// Callable only where the writer expects a property name, that is inside an open object;
        /// Json.NET throws otherwise. The name defaults to "MWFArcToken".
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if(rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MWFArcToken");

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
        /// Same field order and Optional or Mandatory choice as the XML writer, with JSONTools in
        /// place of XMLTools.
        /// </summary>
        protected virtual void WriteToJSONElem( SerializationContext context )
        {

            JSONTools.WriteOptionalLongInElement( Id, context, "id");
            
            JSONTools.WriteMandatoryLongInElement(Execution, context, "execution");
            
            JSONTools.WriteMandatoryLongInElement(Arc, context, "arc");
            
            JSONTools.WriteMandatoryDateTimeInElement(CreationDate, context, "creationDate");
            
            JSONTools.WriteOptionalDateTimeInElement(CompletionDate, context, "completionDate");
            
            JSONTools.WriteMandatoryStringInElement(ExecutionType, context, "executionType");
            
            JSONTools.WriteMandatoryBoolInElement(Pending, context, "pending");
            
            JSONTools.WriteOptionalLongInElement( ChildNodeToken, context, "childNodeToken");
            
            JSONTools.WriteMandatoryLongInElement(ParentNodeToken, context, "parentNodeToken");
            
        }

        /// <summary>
        /// Loops until the reader sits on EndObject, dispatching on each PropertyName. The bottom
        /// Read moves past whatever token a handler stops on, so handlers must stop on the last
        /// token of their value. A property this type does not know is skipped together with its
        /// whole value.
        /// </summary>
        public virtual void ReadFromJSON(DeserializationContext context)
        {

            while( context.JsonTextReader.TokenType != JsonToken.EndObject )
            {
                if( context.JsonTextReader.TokenType == JsonToken.PropertyName)
                    if( !ReadFromJSONElem(context) )//Tag not recognized
                        context.JsonTextReader.Skip();

                context.JsonTextReader.Read(); //by default, proceed to next token.
            }
        }


        protected virtual bool ReadFromJSONElem( DeserializationContext context )
        {
            // A PropertyName token's Value is the name; ToString gives the string to switch on.
            switch( context.JsonTextReader.Value.ToString() )
            {
                
                // Every case hands the reader to its helper while it is still on the property
                // name; no case calls Read first.
                case "id":
                    Id =  JSONTools.ReadOptionalLongInElement(context);
                    return true;
                    
                case "execution":
                    Execution =  JSONTools.ReadMandatoryLongInElement(context);
                    return true;
                    
                case "arc":
                    Arc =  JSONTools.ReadMandatoryLongInElement(context);
                    return true;
                    
                case "creationDate":
                    CreationDate =  JSONTools.ReadMandatoryDateTimeInElement(context);
                    return true;
                    
                case "completionDate":
                    CompletionDate =  JSONTools.ReadOptionalDateTimeInElement(context);
                    return true;
                    
                case "executionType":
                    ExecutionType =  JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                    
                case "pending":
                    Pending =  JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                    
                case "childNodeToken":
                    ChildNodeToken =  JSONTools.ReadOptionalLongInElement(context);
                    return true;
                    
                case "parentNodeToken":
                    ParentNodeToken =  JSONTools.ReadMandatoryLongInElement(context);
                    return true;
                    
                // Returning false makes ReadFromJSON skip this property's value.
                default:
                    return false;
            }
        }
    #endregion
}
}
