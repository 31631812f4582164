/*
 * Extends the inherited full-text configuration with two optional strings, TableTableSpace and
 * IndexTableSpace, and carries them through copying and through XML and JSON round trips. Each
 * format has an outer writer that opens the element or object, marks the runtime type when needed
 * and closes it. Each format also has an inner Elem method that first lets the base class write or
 * claim its own fields, then handles the tags tableTableSpace and indexTableSpace. The readers
 * walk the children of the current element or the properties of the current object. They pass each
 * name to ReadFromXMLElem or ReadFromJSONElem, which return false for names that neither this
 * class nor its base recognises.
 */
using System;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using System.Xml;
using Newtonsoft.Json;
namespace TorroVan.Messages
{
	[ Serializable ]
	public class MFullTextPostgresConfiguration : MFullTextConfiguration
	{
		public string TableTableSpace;
		public string IndexTableSpace;

		// Constructors
		public MFullTextPostgresConfiguration()
			{
			InitializeSpecificFields();
			}

		/// <summary>
		/// The base copy constructor copies the inherited fields first, then the two strings are
		/// copied; strings are immutable, so sharing the references is enough for an independent
		/// copy.
		/// </summary>
		public MFullTextPostgresConfiguration(MFullTextPostgresConfiguration toCopy): base(toCopy)
			{
			TableTableSpace = toCopy.TableTableSpace;
			IndexTableSpace = toCopy.IndexTableSpace;
			}

		public override void Initialize()
			{
			// Base initialization runs before this class's own, so anything the base sets up is
			// already in place when the specific fields are initialized.
			base.Initialize();
			InitializeSpecificFields();
			}

		private void InitializeSpecificFields()
			{
			}


		// XML Serialization


		public override void ReadFromXML(DeserializationContext context)
			{
			// The reader sits on this object's start tag, so its direct children are one level
			// deeper; any node shallower than that means this element's end tag has been passed.
			int iMyDepth = context.XmlTextReader.Depth + 1;
			// A self-closing element has no children and no end tag, so reading on here would
			// consume nodes that belong to the parent element.
			if(context.XmlTextReader.IsEmptyElement) {return;}
			while (true)
				{
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == iMyDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
					{
					// The child's tag name is pushed so a warning raised while reading it is
					// reported under that name, and it is popped again whether or not the tag was
					// recognised.
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!ReadFromXMLElem(context))
						{
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
						}
					context.ErrorBag.PopContext();
					}
				else if (context.XmlTextReader.Depth < iMyDepth) { break; }
				}
			}

		protected override bool ReadFromXMLElem(DeserializationContext context)
			{
			// Base fields are tried first, so a tag name the base class also handles never reaches
			// the two cases below.
			if(base.ReadFromXMLElem(context)) {return true;}
			switch (context.XmlTextReader.Name)
				{
					case "tableTableSpace":
						TableTableSpace = XMLTools.ReadOptionalStringInElement(context);
						return true;
					case "indexTableSpace":
						IndexTableSpace = XMLTools.ReadOptionalStringInElement(context);
						return true;
					default:
						break;
				}
			return false;
			}

		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
			{
			if (rootTagOverride != null)
				{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
				}
			else
				{
				context.XmlTextWriter.WriteStartElement("MFullTextPostgresConfiguration");
				}
			// The sdstype attribute is written only when the caller expects a different type; for
			// example, with defaultType MFullTextConfiguration this object gets
			// sdstype="MFullTextPostgresConfiguration", the simple class name without namespace.
			if (defaultType != null && !defaultType.Equals(GetType()))
				{
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
				}
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
			}


		protected override void WriteToXMLElem(SerializationContext context)
			{
			base.WriteToXMLElem(context);
			XMLTools.WriteOptionalStringInElement(TableTableSpace, context, "tableTableSpace");
			XMLTools.WriteOptionalStringInElement(IndexTableSpace, context, "indexTableSpace");
			}



		//JSON Serialisation

		public override void WriteToJSON(SerializationContext context, Type defaultType)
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

		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
			{
			// Unlike the overload above, this one writes a property name before the object, so it
			// must be called while the writer is inside an open JSON object; the other overload
			// suits array entries and top-level values.
			if (rootTagOverride != null)
				{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
				}
			else
				{
				context.JsonTextWriter.WritePropertyName("MFullTextPostgresConfiguration");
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

		protected override void WriteToJSONElem(SerializationContext context)
			{
			base.WriteToJSONElem(context);
			JSONTools.WriteOptionalStringInElement(TableTableSpace, context, "tableTableSpace");
			JSONTools.WriteOptionalStringInElement(IndexTableSpace, context, "indexTableSpace");
			}

		public override void ReadFromJSON(DeserializationContext context)
			{
			// Runs until an EndObject token; an unrecognised property is skipped together with its
			// whole value, so a nested object inside it cannot end this loop early.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
				{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
					{
					if(!ReadFromJSONElem(context)) {context.JsonTextReader.Skip();}
					}
				context.JsonTextReader.Read();
				}
			}

		protected override bool ReadFromJSONElem(DeserializationContext context)
			{
			if(base.ReadFromJSONElem(context)) {return true;}
			switch (context.JsonTextReader.Value.ToString())
				{
					case "tableTableSpace":
						TableTableSpace = JSONTools.ReadOptionalStringInElement(context);
						return true;
					case "indexTableSpace":
						IndexTableSpace = JSONTools.ReadOptionalStringInElement(context);
						return true;
					default:
						break;
				}
			return false;
			}

		}
}
