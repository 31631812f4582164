using System;
using System.Collections.Generic;
using TorroVan.LowLevel;
using System.Xml;
using Newtonsoft.Json;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
	/// <summary>
	/// Log entry for a deleted group: its Code and the fields it held. Fields starts empty, never
	/// null.
	/// </summary>
	[Serializable]
	public class MIndexCardDeletedGroupLogInfo : IMessage
	{
		#region Fields only inside this class
		public string Code;
		public IList<MIndexField> Fields = new List<MIndexField>();
		#endregion
		#region Constructors
		/// <summary>
		/// Constructor of the Class
		/// </summary>
		public MIndexCardDeletedGroupLogInfo()
		{
			InitializeSpecificFields();
		}
		public MIndexCardDeletedGroupLogInfo(MIndexCardDeletedGroupLogInfo toCopy)
		{
			Code = toCopy.Code;
			// New list but shared field instances. Changes to a field show in both copies.
			Fields = new List<MIndexField>(toCopy.Fields);
		}
		#endregion
		#region Init-Functions
		/// <summary>
		///  Initialises the structure ready for use. Sets all internal references and sets values to default
		/// </summary>
		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}
		private void InitializeSpecificFields()
		{
		}
		#endregion
		#region Serialisation XML
		/// <summary>
		/// Does an <b>initial</b> deserialisation to this Message-Instance from the passed XMLReader.
		/// The basic state of this Message Object isn't reset.
		/// 
		/// Assumes the Reader is at the root element.
		/// The passed Reader is already set at the root element of this Message Object 
		/// </summary>
		/// <exception cref="System.InvalidOperationException">Thrown if reading isn't possible</exception>
		public virtual void ReadFromXML(DeserializationContext context)
		{
			// The reader must be on this element's start tag. Children sit one level deeper.
			int parentDepth = context.XmlTextReader.Depth;
			int elementDepth = parentDepth + 1;

			// A self-closing element ends here. Reading further would consume the parent's nodes.
			if (context.XmlTextReader.IsEmptyElement)
			{
				//self closing tag
				return;
			}
			// Loops until the depth falls below the child level, which happens at this element's
			// end tag. Deeper nodes are ignored.
			while (true)
			{ //clearly not the right place, however the one of Deserialisation, because of really high usage. Included also, in order to dig through all tags. (if no match, just drop)
				//step down into next level
				context.XmlTextReader.Read();

				if ((context.XmlTextReader.Depth == elementDepth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
				{
					//give sub-elements the chance to read themselves
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					// An unknown tag gives a warning and reading continues.
					if (!ReadFromXMLElem(context))
					{
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < elementDepth)
				{
					break;
				}
			}
		}
		/// <summary>
		/// Does a simple Element Deserialisation of this message-sub-element
		/// 
		/// The passed Reader is already set at the root element of this Message-Sub-Object
		/// </summary>
		/// <returns>True if it was parsed, false if not. If false, nothing was changed (which means the ReadFromXMLElem isn't provided, or the current element wasn't the correct one to handle). This also includes unsucessful parsing. For this the ErrorBag should have been used</returns>
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			// Case-sensitive match. A repeated "code" overwrites the earlier value.
			switch (context.XmlTextReader.Name)
			{
				case "code":
					Code = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				case "fields":
					// Appends to Fields without clearing it, so a reused instance keeps its
					// earlier entries.
					ListTools<MIndexField>.ReadListInElement(Fields, context, "field", typeof(MIndexField));
					return true;
			}
			return false;
		}

		/// <summary>
		/// Does an XML-Serialisation of this message-sub-element to the writer using defaults for the element name. Assumes the Message Root Element Start was already written.
		/// Note, this the polymorphic version - in order to atleast pass similar types for channels.
		/// Inner Implementation - ensure "super" version "WriteToXML(context,rootTagOverride,defaultType)" call to use custom name or more complex objects. 
		/// Assumes the Writer is at the root element to write
		/// 
		/// </summary>
		/// <exception cref="System.InvalidOperationException">Thrown if there is no default name known, or if serialisation isn't enough information</exception>
		public virtual void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MIndexCardDeletedGroupLogInfo");
			}

			// The type name is written only when it differs from the expected type, and never when
			// defaultType is null.
			if ((defaultType != null) && (!defaultType.Equals(GetType())))
			{ //Type differs from the expected one, so specify it
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}

			WriteToXMLElem(context);

			context.XmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// Does an XML-Serialisation of this message to the writer. Assumes the Root Element Start was already written.
		/// Note, only attributes and things of this element. It doesn't care for start tag or end, nor for subelements!
		/// Assumes the Writer is at the correct (parent) element to write sub-elements.
		/// 
		/// Inner Implementation - ensure "super" version "WriteToXMLElem(context)" is called to use non inherited aspects.
		/// </summary>
		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			// Writes code, then "fields". An empty list still gives an empty "fields" element.
			XMLTools.WriteMandatoryStringInElement(Code, context, "code");
			context.XmlTextWriter.WriteStartElement("fields");
			foreach (MIndexField fieldsEntry in Fields)
			{
				// The item tag "field" must match the name used in ReadListInElement.
				fieldsEntry.WriteToXML(context, "field", typeof(MIndexField));
			}
			context.XmlTextWriter.WriteEndElement();
		}
		#endregion
		#region Serialisation JSON
		/// <summary>
		/// Does a JSON-Serialisation of this message-sub-element to the writer using defaults for the element name. Assumes the Message Root Element Start was already written and that this is inside a property()
		/// Note, this the polymorphic version - in order to atleast pass similar types for channels.
		/// Inner Implementation - ensure "super" version "WriteToJSON(context,rootTagOverride,defaultType)" call to use custom name or more complex objects. 
		/// 
		/// </summary>
		/// <exception cref="System.InvalidOperationException">Thrown if there is no default name known, or if serialisation isn't enough information</exception>
		public virtual void WriteToJSON(SerializationContext context, Type defaultType)
		{
			// Nameless object form for array items.
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType != null) && (!defaultType.Equals(GetType())))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}

			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Does a JSON-Serialisation of this message-sub-element to the writer using defaults for the element name. Assumes the Message Root Element Start was already written and that the writer awaits a property serialisation
		/// Note, this the polymorphic version - in order to atleast pass similar types for channels.
		/// Inner Implementation - ensure "super" version "WriteToJSON(context,rootTagOverride,defaultType)" call to use custom name or more complex objects. 
		/// 
		/// </summary>
		/// <exception cref="System.InvalidOperationException">Thrown if there is no default name known, or if serialisation isn't enough information</exception>
		public virtual void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MIndexCardDeletedGroupLogInfo");
			}
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType != null) && (!defaultType.Equals(GetType())))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}

			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Does a JSON-Serialisation of this message to the writer. Assumes the Root Element Start was already written.
		/// Note, only attributes and things of this element. It doesn't care for start tag or end, nor for subelements!
		/// Assumes the Writer awaits a new element to be written.
		/// 
		/// Inner Implementation - ensure "super" version "WriteToJSONElem(context)" is called to use non inherited aspects.
		/// </summary>
		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			// Mirrors the XML layout. The array is written even when empty.
			JSONTools.WriteMandatoryStringInElement(Code, context, "code");
			context.JsonTextWriter.WritePropertyName("fields");
			context.JsonTextWriter.WriteStartArray();
			foreach (MIndexField fieldsEntry in Fields)
			{
				fieldsEntry.WriteToJSON(context, typeof(MIndexField));
			}
			context.JsonTextWriter.WriteEndArray();
		}
		/// <summary>
		/// Does a <b>initial</b> deserialisation to this Message-Instance from the passed JSONReader.
		/// The basic state of this Message Object isn't reset.
		/// 
		/// The passed Reader is already set at the root element of this Message Object
		/// </summary>
		/// <exception cref="System.InvalidOperationException">Thrown if reading isn't possible</exception>
		public virtual void ReadFromJSON(DeserializationContext context)
		{
			//assume, not at end
			while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
			{
				// Only property names are dispatched. Skip passes over an unknown value so the
				// next Read reaches the next property.
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					if (!ReadFromJSONElem(context))
					{
						context.JsonTextReader.Skip();
					}
				}
				context.JsonTextReader.Read();
			}
		}

		/// <summary>
		/// Does a simple Element Deserialisation of this message-sub-element from a JSON-Element.
		/// 
		/// Assumes the current node is the PropertyName of the element.
		/// 
		/// </summary>
		/// <returns>True if it was parsed, false if not. If false, nothing was changed (which means the ReadFromJSONElem isn't provided, or the current element wasn't the correct one to handle). This also includes unsucessful parsing. For this the ErrorBag should have been used</returns>
		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			// On a PropertyName token, Value is the name.
			switch (context.JsonTextReader.Value.ToString())
			{
				case "code":
					Code = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				case "fields":
					ListTools<MIndexField>.ReadListInJsonElement(Fields, context, "field", typeof(MIndexField));
					return true;
			}
			return false;
		}
		#endregion
	}
}
