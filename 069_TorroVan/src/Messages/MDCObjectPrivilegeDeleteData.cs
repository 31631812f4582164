/*
 * Holds one Reason string and converts it to and from XML and JSON through the shared
 * DeserializationContext and SerializationContext. The public read and write methods handle the
 * enclosing element or object. The protected virtual *Elem methods handle the fields, so a
 * subclass adds fields by overriding them and calling the base version first. Readers pass each
 * child tag or property name to ReadFromXMLElem or ReadFromJSONElem, which return false for names
 * they do not know.
 */
namespace TorroVan.Messages
{
	using System;
	using System.Xml;
	using Newtonsoft.Json;
	using ZalmeZa.Tools;
	using TorroVan.LowLevel;


	[Serializable]
	public partial class MDCObjectPrivilegeDeleteData : IMessage
	{
		# region Members

		public string Reason;

		# endregion

		# region Constructors

		public MDCObjectPrivilegeDeleteData()
		{
			InitializeSpecificFields();
		}

		public MDCObjectPrivilegeDeleteData(MDCObjectPrivilegeDeleteData toCopy)
		{
			this.Reason = toCopy.Reason;
		}

		# endregion

		# region Methods

		virtual public void Initialize()
		{
			InitializeSpecificFields();
		}

		# region private

		private void InitializeSpecificFields()
		{
		}

		# endregion

		# region XML

		virtual public void ReadFromXML(DeserializationContext context)
		{
			int depth = context.XmlTextReader.Depth + 1;
			// An empty element such as <x/> has no end tag, so without this return the loop would
			// read on into the following sibling nodes.
			if (context.XmlTextReader.IsEmptyElement) return;
			while (true)
			{
				context.XmlTextReader.Read();
				// Only direct child elements are dispatched; deeper nodes and child end elements
				// are passed over, which is also how an unknown tag's content gets skipped.
				if (context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
				{
					// Pushing the tag name files any warning raised while reading it under that
					// name; each push is matched by the PopContext below.
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!this.ReadFromXMLElem(context)) context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < depth) 
					break;
			}
		}


		virtual protected bool ReadFromXMLElem(DeserializationContext context)
		{

			switch (context.XmlTextReader.Name)
			{
				case "reason" :
					Reason = XMLTools.ReadMandatoryStringInElement(context);
					return true;

				default : return false;
			}
		}


		virtual public void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else 
				context.XmlTextWriter.WriteStartElement("MDCObjectPrivilegeDeleteData");
			
			// sdstype records the runtime class name only when it differs from the type the caller
			// expects, e.g. a MDCObjectPrivilegeDeleteLogInfo written with defaultType
			// MDCObjectPrivilegeDeleteData.
			if (defaultType != null && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

			WriteToXMLElem(context);

			context.XmlTextWriter.WriteEndElement();
		}


		virtual protected void WriteToXMLElem(SerializationContext context)
		{
			XMLTools.WriteMandatoryStringInElement(Reason, context, "reason");
		}

		# endregion 

		# region JSON

		/// <summary>
		/// Writes an unnamed object, as needed for array items; the other overload writes a
		/// property name first.
		/// </summary>
		virtual public void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);
			
			context.JsonTextWriter.WriteEndObject();
		}


		virtual public void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else 
				context.JsonTextWriter.WritePropertyName("MDCObjectPrivilegeDeleteData");
			context.JsonTextWriter.WriteStartObject();
			
			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}


		virtual protected void WriteToJSONElem(SerializationContext context)
		{
			JSONTools.WriteMandatoryStringInElement(Reason, context, "reason");
		}


		virtual public void ReadFromJSON(DeserializationContext context)
		{
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					// For an unknown property, Skip moves past its value, including any nested
					// object or array, so the following Read lands on the next property name or
					// the closing EndObject.
					if (!ReadFromJSONElem(context))
						context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}


		virtual protected bool ReadFromJSONElem(DeserializationContext context)
		{
			switch (context.JsonTextReader.Value.ToString())
			{
				case "reason" :
					Reason = JSONTools.ReadMandatoryStringInElement(context);
					return true;

				default : return false;
			}
		}


		# endregion 

		# endregion 
	}
}
