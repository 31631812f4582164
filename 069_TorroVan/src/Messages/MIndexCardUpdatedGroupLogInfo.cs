using System;
using System.Collections.Generic;
using TorroVan.LowLevel;
using System.Xml;
using Newtonsoft.Json;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
	/// <summary>
	/// Log entry for a changed group: the group's Code plus the fields that were removed and the
	/// fields that were added. Both lists start empty, never null.
	/// </summary>
	[Serializable]
	public class MIndexCardUpdatedGroupLogInfo : IMessage
	{
		#region Fields only inside this class
		public string Code;
		public IList<MIndexField> DeletedFields = new List<MIndexField>();
		public IList<MIndexField> CreatedFields = new List<MIndexField>();
		#endregion
		#region Constructors
		/// <summary>
		/// Constructor of the Class
		/// </summary>
		public MIndexCardUpdatedGroupLogInfo()
		{
			InitializeSpecificFields();
		}
		public MIndexCardUpdatedGroupLogInfo(MIndexCardUpdatedGroupLogInfo toCopy)
		{
			Code = toCopy.Code;
			// The lists are new, but the MIndexField items are shared with the source, so editing
			// a field in the copy also edits it in the original.
			DeletedFields = new List<MIndexField>(toCopy.DeletedFields);
			CreatedFields = new List<MIndexField>(toCopy.CreatedFields);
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
			// The reader must stand on this element's start tag. Only nodes exactly one level
			// deeper are direct children.
			int parentDepth = context.XmlTextReader.Depth;
			int elementDepth = parentDepth + 1;

			// A self-closing element has no children and no end tag. Reading on would consume the
			// parent's following nodes.
			if (context.XmlTextReader.IsEmptyElement)
			{
				//self closing tag
				return;
			}
			// Reads node by node. Only direct child elements are dispatched, and deeper nodes are
			// passed over by the depth test. The loop ends once the depth drops below the child
			// level, i.e. at this element's end tag.
			while (true)
			{ //clearly not the right place, however the one of Deserialisation, because of really high usage. Included also, in order to dig through all tags. (if no match, just drop)
				//step down into next level
				context.XmlTextReader.Read();

				if ((context.XmlTextReader.Depth == elementDepth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
				{
					//give sub-elements the chance to read themselves
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					// An unknown child tag only adds a warning. Reading goes on, and the tag's
					// inner nodes are passed over because they are deeper than the child level.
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
			// Tag names are matched case-sensitively. A repeated "code" overwrites the earlier
			// value.
			switch (context.XmlTextReader.Name)
			{
				case "code":
					Code = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				case "deletedFields":
					// Items are appended to the existing list, which is not cleared first. Reading
					// into an instance that already has entries keeps them, and a repeated list
					// tag appends again.
					ListTools<MIndexField>.ReadListInElement(DeletedFields, context, "deletedField", typeof(MIndexField));
					return true;
				case "createdFields":
					ListTools<MIndexField>.ReadListInElement(CreatedFields, context, "createdField", typeof(MIndexField));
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
				context.XmlTextWriter.WriteStartElement("MIndexCardUpdatedGroupLogInfo");
			}

			// The type name is written only when the runtime type differs from the expected one,
			// so a reader can build the subtype. A null defaultType never writes it.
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
			// Output order is code, deletedFields, createdFields. Empty lists still produce empty
			// wrapper elements.
			XMLTools.WriteMandatoryStringInElement(Code, context, "code");
			context.XmlTextWriter.WriteStartElement("deletedFields");
			foreach (MIndexField deletedFieldsEntry in DeletedFields)
			{
				// The item tag here must match the item name passed to ReadListInElement, or the
				// items are not read back.
				deletedFieldsEntry.WriteToXML(context, "deletedField", typeof(MIndexField));
			}
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("createdFields");
			foreach (MIndexField createdFieldsEntry in CreatedFields)
			{
				createdFieldsEntry.WriteToXML(context, "createdField", typeof(MIndexField));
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
			// This overload writes a nameless object, as used for array items. The other overload
			// writes the property name first.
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
				context.JsonTextWriter.WritePropertyName("MIndexCardUpdatedGroupLogInfo");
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
			// The JSON names mirror the XML tags. Both arrays are always written, even when empty.
			JSONTools.WriteMandatoryStringInElement(Code, context, "code");
			context.JsonTextWriter.WritePropertyName("deletedFields");
			context.JsonTextWriter.WriteStartArray();
			foreach (MIndexField deletedFieldsEntry in DeletedFields)
			{
				deletedFieldsEntry.WriteToJSON(context, typeof(MIndexField));
			}
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("createdFields");
			context.JsonTextWriter.WriteStartArray();
			foreach (MIndexField createdFieldsEntry in CreatedFields)
			{
				createdFieldsEntry.WriteToJSON(context, typeof(MIndexField));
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
				// Starts on the current token and dispatches only property names. Skip moves past
				// an unknown property's value, so the following Read lands on the next property.
				// Nested objects are consumed by the element readers or by Skip, so the first
				// EndObject seen is this object's own.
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
			// On a PropertyName token, Value holds the property name.
			switch (context.JsonTextReader.Value.ToString())
			{
				case "code":
					Code = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				case "deletedFields":
					// JSON arrays carry no item names. The item name is passed only to keep the
					// call the same as the XML one.
					ListTools<MIndexField>.ReadListInJsonElement(DeletedFields, context, "deletedField", typeof(MIndexField));
					return true;
				case "createdFields":
					ListTools<MIndexField>.ReadListInJsonElement(CreatedFields, context, "createdField", typeof(MIndexField));
					return true;
			}
			return false;
		}
		#endregion
	}
}
