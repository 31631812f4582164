/*
 * Holds a reference to one field, made of an MCode naming the field and a short usage code, and
 * moves it to and from XML and JSON through a shared context. Each format has a public entry
 * method that handles the wrapping element or object and calls a protected per-field method, where
 * subclasses add their own fields. Readers dispatch on each child element or property name, so
 * input order doesn't matter. Unknown names are logged as warnings in XML and skipped in JSON. The
 * FIELDUSAGE constants at the end list the codes for FieldUsage, but nothing in this class checks
 * the value against them.
 */
using System;
using TorroVan.LowLevel;
using TorroVan.Messages;
using ZalmeZa.Tools;
using Newtonsoft.Json;
using System.Xml;

namespace TorroVan.Messages
{
	/// <summary>
	/// Serializable marks the class for .NET runtime serialization, which is separate from the
	/// hand-written XML and JSON methods below.
	/// </summary>
	[Serializable]
    public class MWFNodeFieldInfo : IMessage
    {
		//////////////////////// FIELDS ////////////////////////
		public MCode FieldName;
		public String FieldUsage;
		//////////////////////// CONSTRUCTORS ////////////////////////
		public MWFNodeFieldInfo()	: base()
		{
			InitializeSpecificFields();
		}

		public MWFNodeFieldInfo(MWFNodeFieldInfo toCopy) : base()
		{
			// Activator.CreateInstance runs the runtime type's constructor that takes the source
			// object, so an MCode subclass is copied as that same subclass rather than cut down to
			// MCode; a null source stays null.
			FieldName = toCopy.FieldName==null ? null : (MCode) Activator.CreateInstance(toCopy.FieldName.GetType(), toCopy.FieldName);
			FieldUsage = toCopy.FieldUsage;
		}

		/// <summary>
		/// Reruns the same per-class setup that the default constructor does; the copy constructor
		/// does not call it.
		/// </summary>
		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}
		//////////////////////// SERIALIZATION ////////////////////////
		
		public virtual void ReadFromXML(DeserializationContext context)
		{
		    // Child elements sit one level below the current element. For example, if this element
		    // is at depth 2, its fields are read at depth 3, and the loop stops when the reader
		    // comes back to depth 2 on the closing tag.
		    int originalDepth = context.XmlTextReader.Depth + 1;
		    // A self-closing element has no children and no closing tag, so reading on would run
		    // into the parent's content; the fields keep their current values.
		    if (context.XmlTextReader.IsEmptyElement)
		    {
				return;
		    }
		    while(true)
		    {
		        context.XmlTextReader.Read();
		        // Nodes deeper than the child level, such as text or grandchildren a handler left
		        // unread, and closing tags at the child level match neither branch and are passed
		        // over.
		        if (context.XmlTextReader.Depth == originalDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
		        {
		            // Every PushContext is matched by a PopContext, even for an unknown tag, so
		            // each child is handled under its own element name.
		            context.ErrorBag.PushContext(context.XmlTextReader.Name);
		            if (!ReadFromXMLElem(context))
		                context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
		            context.ErrorBag.PopContext();
		        }
				else if (context.XmlTextReader.Depth < originalDepth)
					break;
		    }
		}

		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			// Returns true when the name is one of this class's fields, so a subclass override can
			// try the base first and then its own names. A repeated tag overwrites the earlier
			// value.
			switch (context.XmlTextReader.Name) 
			{
				case "fieldName":
					FieldName = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "fieldUsage":
					FieldUsage = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				default:
					return false;
			}
		}
		
		public virtual void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
		{
		    if (rootTagOverride != null)
		        context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
		        context.XmlTextWriter.WriteStartElement("MWFNodeFieldInfo");
		    // For example, writing an MWFNodeFieldInfo where MWFNodeFieldInfo is the declared type
		    // adds nothing, while a subclass adds its class name; a null defaultType never adds
		    // the attribute.
		    if (defaultType != null && !defaultType.Equals(GetType()))
		        context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
				
		    WriteToXMLElem(context);

		    context.XmlTextWriter.WriteEndElement();
		}

		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			XMLTools.WriteMessageInElement(FieldName, context, "fieldName", typeof(MCode));
			XMLTools.WriteMandatoryStringInElement(FieldUsage, context, "fieldUsage");
		}		

		/// <summary>
		/// Writes an object with no property name in front, as an item of a JSON array needs; the
		/// overload below writes the name first.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
			   	context.JsonTextWriter.WriteValue(GetType().Name);
			}

	  		WriteToJSONElem(context);

	  		context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Writes the property name first, defaulting to MWFNodeFieldInfo, so the caller must
		/// already have an enclosing object open for the named property to sit in.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType) {
			if (rootTagOverride != null) {
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
		  	}
			else {
				context.JsonTextWriter.WritePropertyName("MWFNodeFieldInfo");
		  	}
      		context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
			   	context.JsonTextWriter.WriteValue(GetType().Name);
			}
	  		WriteToJSONElem(context);

	  		context.JsonTextWriter.WriteEndObject();
		}

		protected virtual void WriteToJSONElem(SerializationContext context)
	    {
			JSONTools.WriteMessageInElement(FieldName, context, "fieldName", typeof(MCode));
			JSONTools.WriteMandatoryStringInElement(FieldUsage, context, "fieldUsage");
	    }
		
		public virtual void ReadFromJSON(DeserializationContext context) {
			// Advances token by token until the EndObject of this object. Each handler must
			// therefore leave the reader on the last token of the value it read; otherwise the
			// Read below could land on a nested EndObject and end the loop early.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
	        {
	            if (context.JsonTextReader.TokenType.Equals(JsonToken.PropertyName))
	            {
	                // For an unknown property name, Skip passes over its whole value, including
	                // any nested object or array.
	                if (!ReadFromJSONElem(context))
	                    context.JsonTextReader.Skip();
	            }
				
	            context.JsonTextReader.Read();
			}
		}

		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			// On a PropertyName token, Value holds the property's name.
			switch (context.JsonTextReader.Value.ToString()) 
			{
				case "fieldName":
					// For object values, the reader is moved from the property name onto the
					// value's first token before the helper runs; the string case below hands the
					// helper the reader still on the name.
					context.JsonTextReader.Read();
					FieldName = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "fieldUsage":
					FieldUsage = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				default:
					return false;
			}
		}		
		//////////////////////// SEMANTIC ELEMENTS ////////////////////////
		/// <summary>
		/// Read Only		
		/// </summary>
		public static readonly String FIELDUSAGE_READ_ONLY = "RO";
		/// <summary>
		/// Optional		
		/// </summary>
		public static readonly String FIELDUSAGE_OPTIONAL = "OP";
		/// <summary>
		/// Mandatory		
		/// </summary>
		public static readonly String FIELDUSAGE_MANDATORY = "MD";
		/// <summary>
		/// The set of all FieldUsage values.
		/// </summary>
		public static readonly String[] ALL_FIELDUSAGE = { 
			FIELDUSAGE_READ_ONLY, 
			FIELDUSAGE_OPTIONAL, 
			FIELDUSAGE_MANDATORY
		};
	}
}
