/*
 * Holds a note attached to an object (sequence ids for the note and its version, a type string, a
 * creator code, creation and update times, the text and a binary descriptor) and converts it to
 * and from XML and JSON. Writing opens an element or object named by the override or the class
 * name, and marks a differing runtime type with sdstype. It then emits every field in declaration
 * order through the protected WriteTo*Elem methods. Reading loops over child tags or property
 * names and dispatches each by name in ReadFrom*Elem, so input order does not matter; unknown
 * names are warned about in XML and skipped in JSON.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages {
// Each object can have a note for description (other than MLTA catalog there is no particular default/fixed content for this note)

	[Serializable]
	public class MLTAContentNote :IMessage {

		#region Attributes
		public MLTASEQ Seq;                                     // Id
		public MLTASEQ Version;                                 // Id
		public string Type;                                     // [1] Text - [2] (other than defined)
		public MCode Creator;                                   // Person who created the note
		public DateTime CreationDate;                           // Creation date
		public DateTime LastUpdateDate;                         // Last update date
		public string Text;                                     // Content of the note
		public MLTABinaryContent BinaryInfo;                    // Definition of a binary file (syze + MD5)
		#endregion
		
		#region Constructor
		public MLTAContentNote()
		{ InitializeSpecificFields(); }

		/// <summary>
		/// Builds a copy: the strings and DateTime values are assigned directly, strings being
		/// immutable and DateTime a value type. Each object field is rebuilt with
		/// Activator.CreateInstance on its runtime type, passing the source so a subclass stays a
		/// subclass. Each such type needs a public constructor taking that source, and null fields
		/// stay null.
		/// </summary>
		public MLTAContentNote(MLTAContentNote toCopy)
		{
			Seq				= toCopy.Seq != null ? (MLTASEQ)Activator.CreateInstance(toCopy.Seq.GetType(),toCopy.Seq) : null;
			Version			= toCopy.Version != null ? (MLTASEQ)Activator.CreateInstance(toCopy.Version.GetType(),toCopy.Version) : null;
			Type			= toCopy.Type;
			Creator			= toCopy.Creator != null ? (MCode)Activator.CreateInstance(toCopy.Creator.GetType(),toCopy.Creator) : null;
			CreationDate	= toCopy.CreationDate;
			LastUpdateDate	= toCopy.LastUpdateDate;
			Text			= toCopy.Text;
			BinaryInfo		= toCopy.BinaryInfo != null ? (MLTABinaryContent)Activator.CreateInstance(toCopy.BinaryInfo.GetType(),toCopy.BinaryInfo) : null;
		}
		#endregion
		
		#region Methods
		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}
		
		private void InitializeSpecificFields()
		{
		}
		
		
		public virtual void ReadFromXML(DeserializationContext context)
		{
			// Child elements are one level below the current one: a note element at depth 1 has
			// its fields at depth 2, and reaching a node with a depth under 2, its closing tag,
			// ends the loop.
			int depth = context.XmlTextReader.Depth+1;
		
			// A self-closing note has no end tag, so without this return the loop would run on
			// into the node after it.
			if(context.XmlTextReader.IsEmptyElement)
				return;
		
			while (true)
			{
				context.XmlTextReader.Read();

				// Only elements exactly at child depth are dispatched; text, end tags of children
				// and deeper nodes, such as the content of an unhandled tag, fall through to the
				// next Read.
				if(context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if(!ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning,"Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < depth)
					break;
			}
		}
		
		/// <summary>
		/// Dispatches on the tag name, so fields may come in any order; a repeated tag overwrites
		/// the earlier value, and a false result makes ReadFromXML log an unknown-tag warning.
		/// </summary>
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			switch (context.XmlTextReader.Name)
			{
				case "seq":
					Seq = (MLTASEQ)XMLTools.ReadCompatibleObject(context,typeof(MLTASEQ));
					return true;
				
				case "version":
					Version = (MLTASEQ)XMLTools.ReadCompatibleObject(context,typeof(MLTASEQ));
					return true;
				
				case "type":
					Type = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				
				case "creator":
					Creator = (MCode)XMLTools.ReadCompatibleObject(context,typeof(MCode));
					return true;
				
				case "creationDate":
					CreationDate = XMLTools.ReadMandatoryDateTimeInElement(context);
					return true;
				
				case "lastUpdateDate":
					LastUpdateDate = XMLTools.ReadMandatoryDateTimeInElement(context);
					return true;
				
				case "text":
					Text = XMLTools.ReadOptionalStringInElement(context);
					return true;
				
				case "binaryInfo":
					BinaryInfo = (MLTABinaryContent)XMLTools.ReadCompatibleObject(context,typeof(MLTABinaryContent));
					return true;
				
				default:
					return false;
			}
		}
		
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if(rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MLTAContentNote");
				
			// sdstype names the runtime class only when defaultType is given and not equal to it,
			// e.g. a subclass of MLTAContentNote written where the base type is expected.
			if(defaultType != null && !defaultType.Equals(GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype",GetType().Name);
			
			WriteToXMLElem(context);
			
			context.XmlTextWriter.WriteEndElement();
		}
		
		/// <summary>
		/// The element names here must match the cases in ReadFromXMLElem, or the written fields
		/// come back as unknown tags and are left unset.
		/// </summary>
		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			XMLTools.WriteMessageInElement(Seq,context,"seq",typeof(MLTASEQ));
			XMLTools.WriteMessageInElement(Version,context,"version",typeof(MLTASEQ));
			XMLTools.WriteMandatoryStringInElement(Type,context,"type");
			XMLTools.WriteMessageInElement(Creator,context,"creator",typeof(MCode));
			XMLTools.WriteMandatoryDateTimeInElement(CreationDate,context,"creationDate");
			XMLTools.WriteMandatoryDateTimeInElement(LastUpdateDate,context,"lastUpdateDate");
			XMLTools.WriteOptionalStringInElement(Text,context,"text");
			XMLTools.WriteMessageInElement(BinaryInfo,context,"binaryInfo",typeof(MLTABinaryContent));
		}
		
		public virtual void WriteToJSON(SerializationContext context, Type defaultType)
		{

			context.JsonTextWriter.WriteStartObject();
			
			if(defaultType != null && !defaultType.Equals(GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		
		/// <summary>
		/// This overload writes a property name first, so the caller must already be inside an open
		/// JSON object; the overload above writes a bare object.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{

			if(rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MLTAContentNote");
			
			context.JsonTextWriter.WriteStartObject();
			
			if(defaultType != null && !defaultType.Equals(GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		
		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			JSONTools.WriteMessageInElement(Seq,context,"seq",typeof(MLTASEQ));
			JSONTools.WriteMessageInElement(Version,context,"version",typeof(MLTASEQ));
			JSONTools.WriteMandatoryStringInElement(Type,context,"type");
			JSONTools.WriteMessageInElement(Creator,context,"creator",typeof(MCode));
			JSONTools.WriteMandatoryDateTimeInElement(CreationDate,context,"creationDate");
			JSONTools.WriteMandatoryDateTimeInElement(LastUpdateDate,context,"lastUpdateDate");
			JSONTools.WriteOptionalStringInElement(Text,context,"text");
			JSONTools.WriteMessageInElement(BinaryInfo,context,"binaryInfo",typeof(MLTABinaryContent));
		}

		public virtual void ReadFromJSON(DeserializationContext context)
		{
			// Runs from the reader's current position until it sits on an EndObject; tokens that
			// are not property names, such as a leading StartObject, are only stepped over by
			// Read.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)  // Others default properties are not dealt with for the moment
			{	
				// Skip on an unhandled property name consumes its whole value, nested objects and
				// arrays included, before the Read below moves on.
				if(context.JsonTextReader.TokenType == JsonToken.PropertyName && !ReadFromJSONElem(context))
					context.JsonTextReader.Skip();
				context.JsonTextReader.Read();
			}
		}
		
		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			// On a PropertyName token, Value is the name. The object fields Read once to move onto
			// their value before ReadCompatibleObject, whereas the string and date helpers are
			// called with the reader still on the name.
			switch (context.JsonTextReader.Value.ToString())
			{
				case "seq":
					context.JsonTextReader.Read();
					Seq = (MLTASEQ)JSONTools.ReadCompatibleObject(context,typeof(MLTASEQ));
					return true;
				
				case "version":
					context.JsonTextReader.Read();
					Version = (MLTASEQ)JSONTools.ReadCompatibleObject(context,typeof(MLTASEQ));
					return true;
				
				case "type":
					Type = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				
				case "creator":
					context.JsonTextReader.Read();
					Creator = (MCode)JSONTools.ReadCompatibleObject(context,typeof(MCode));
					return true;
				
				case "creationDate":
					CreationDate = JSONTools.ReadMandatoryDateTimeInElement(context);
					return true;
				
				case "lastUpdateDate":
					LastUpdateDate = JSONTools.ReadMandatoryDateTimeInElement(context);
					return true;
				
				case "text":
					Text = JSONTools.ReadOptionalStringInElement(context);
					return true;
				
				case "binaryInfo":
					context.JsonTextReader.Read();
					BinaryInfo = (MLTABinaryContent)JSONTools.ReadCompatibleObject(context,typeof(MLTABinaryContent));
					return true;
				
				default:
					return false;
			}
		}
		#endregion
	}
}
