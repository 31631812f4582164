/*
 * Holds one directed link to another object, with a direction, a target id and a category code,
 * and converts it to and from XML and JSON. The public writers open an element or object and add
 * an sdstype marker when the runtime type differs from the expected one. They then call the
 * protected *Elem writer for the three fields. The public readers walk the children and hand each
 * tag or property name to the matching *Elem switch, so subclasses can extend both formats by
 * overriding those protected methods.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages {
// Generation of basic content links (containers and others)

	[Serializable]
	public class MLTAContentLink :IMessage {

		#region Attributes
		public int Direction;                                   // Up (from child to parent) is -1 and down is 1
		public MLTASEQ ToObject;                                // Id of the destination of the link
		public MCode Category;                                  // Code e.g. PresenceLink, IconLink, ...
		#endregion
		
		#region Constructor
		public MLTAContentLink()
			{ InitializeSpecificFields(); }

		/// <summary>
		/// Copies toCopy: Direction is copied by value, while ToObject and Category are rebuilt
		/// through Activator.CreateInstance on their runtime type with the source as argument, so a
		/// subclass stays a subclass. That type needs a public constructor accepting the source,
		/// and null fields stay null.
		/// </summary>
		public MLTAContentLink(MLTAContentLink toCopy)
		{
			Direction	= toCopy.Direction;
			ToObject	= toCopy.ToObject != null ? (MLTASEQ)Activator.CreateInstance(toCopy.ToObject.GetType(),toCopy.ToObject) : null;
			Category	= toCopy.Category != null ? (MCode)Activator.CreateInstance(toCopy.Category.GetType(),toCopy.Category) : null;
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
			// Fields sit one level below this element: a link at depth 2 has its fields at depth
			// 3, and the first node with a depth under 3, the closing tag, ends the loop.
			int depth = context.XmlTextReader.Depth+1;
		
			// A self-closing link has no end tag, so without this return the loop would also
			// consume the node that follows it.
			if(context.XmlTextReader.IsEmptyElement)
				return;
		
			while (true)
			{
				context.XmlTextReader.Read();

				if(context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					// An unhandled tag only adds a warning, so reading continues; its inner nodes
					// are deeper than depth and are passed over by the following reads.
					if(!ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning,"Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < depth)
					break;
			}
		}
		
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			switch (context.XmlTextReader.Name)
			{
				case "direction":
					Direction = XMLTools.ReadMandatoryIntInElement(context);
					return true;
				
				case "toObject":
					ToObject = (MLTASEQ)XMLTools.ReadCompatibleObject(context,typeof(MLTASEQ));
					return true;
				
				case "category":
					Category = (MCode)XMLTools.ReadCompatibleObject(context,typeof(MCode));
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
				context.XmlTextWriter.WriteStartElement("MLTAContentLink");
				
			// sdstype records the runtime class name only when defaultType is given and differs
			// from it, e.g. a subclass written where MLTAContentLink is expected.
			if(defaultType != null && !defaultType.Equals(GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype",GetType().Name);
			
			WriteToXMLElem(context);
			
			context.XmlTextWriter.WriteEndElement();
		}
		
		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			XMLTools.WriteMandatoryIntInElement(Direction,context,"direction");
			XMLTools.WriteMessageInElement(ToObject,context,"toObject",typeof(MLTASEQ));
			XMLTools.WriteMessageInElement(Category,context,"category",typeof(MCode));
		}
		
		/// <summary>
		/// Writes a bare object, as for an array item; the overload below writes a property name
		/// first and so needs an enclosing object already open.
		/// </summary>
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
		
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{

			if(rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MLTAContentLink");
			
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
			JSONTools.WriteMandatoryIntInElement(Direction,context,"direction");
			JSONTools.WriteMessageInElement(ToObject,context,"toObject",typeof(MLTASEQ));
			JSONTools.WriteMessageInElement(Category,context,"category",typeof(MCode));
		}

		/// <summary>
		/// Loops until the reader sits on an EndObject, dispatching property names and stepping
		/// over any other token, such as a leading StartObject, with Read.
		/// </summary>
		public virtual void ReadFromJSON(DeserializationContext context)
		{
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)  // Others default properties are not dealt with for the moment
			{	
				// Skip on an unhandled property name passes over its whole value, nested objects
				// included, before the Read below moves on.
				if(context.JsonTextReader.TokenType == JsonToken.PropertyName && !ReadFromJSONElem(context))
					context.JsonTextReader.Skip();
				context.JsonTextReader.Read();
			}
		}
		
		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			switch (context.JsonTextReader.Value.ToString())
			{
				case "direction":
					Direction = JSONTools.ReadMandatoryIntInElement(context);
					return true;
				
				case "toObject":
					context.JsonTextReader.Read();
					ToObject = (MLTASEQ)JSONTools.ReadCompatibleObject(context,typeof(MLTASEQ));
					return true;
				
				case "category":
					context.JsonTextReader.Read();
					Category = (MCode)JSONTools.ReadCompatibleObject(context,typeof(MCode));
					return true;
				
				default:
					return false;
			}
		}
		#endregion
	}
}
