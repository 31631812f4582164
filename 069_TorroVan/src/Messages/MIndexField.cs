using System;
using ZalmeZa.Tools;
using System.Xml;
using TorroVan.LowLevel;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	/// <summary>
	/// <para>
	/// Implements a Form-Field, see MFormField for more information.</para>
	/// </summary>
	[Serializable]
	public class MIndexField : MFormField
	{
		#region Constructors
		/// <summary>
		/// Constructor of the Class
		/// </summary>
		public MIndexField()
		{
			InitializeSpecificFields();
		}
		/// <summary>
		/// All state lives in MFormField, so copying is left entirely to the base constructor.
		/// </summary>
		public MIndexField(MIndexField toCopy) : base(((MFormField) toCopy))
		{
		}
		#endregion
		#region Init-Functions
		/// <summary>
		///  Initialises the structure ready for use. Sets all internal references and sets values to default
		/// </summary>
		public override void Initialize()
		{
			// The base runs first so its defaults are set before any that this class would add.
			base.Initialize();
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
		public override void ReadFromXML(DeserializationContext context)
		{
			// Same depth-driven loop as the other message types. The reader must be on this
			// element's start tag.
			int parentDepth = context.XmlTextReader.Depth;
			int elementDepth = parentDepth + 1;

			// A self-closing element has no end tag. Continuing would read into the parent's
			// content.
			if (context.XmlTextReader.IsEmptyElement)
			{
				//self closing tag
				return;
			}
			while (true)
			{ //clearly not the right place, however the one of Deserialisation, because of really high usage. Included also, in order to dig through all tags. (if no match, just drop)
				//step down into next level
				context.XmlTextReader.Read();

				// Only direct children are dispatched. Their inner nodes fall through the depth
				// test and are ignored here.
				if ((context.XmlTextReader.Depth == elementDepth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
				{
					//give sub-elements the chance to read themselves
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!ReadFromXMLElem(context))
					{
						// Unknown tags are reported as warnings but do not stop reading.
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
		protected override bool ReadFromXMLElem(DeserializationContext context)
		{ //Base-Primitive Version "MIndexField"
			// Base tags are tried first. The empty switch means this class adds no tags of its
			// own, so a new field needs a case here.
			if (base.ReadFromXMLElem(context))
				return true;
			switch (context.XmlTextReader.Name)
			{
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
		public override void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				// This default tag is used only when the caller gives no override. List items are
				// always written with an override such as "field".
				context.XmlTextWriter.WriteStartElement("MIndexField");
			}

			if ((defaultType != null) && (!defaultType.Equals(GetType())))
			{ //Type differs from the expected one, so specify it
				// Marks a subtype so that a reader expecting MIndexField can create the right
				// class.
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
		protected override void WriteToXMLElem(SerializationContext context)
		{
			// This class adds no elements. Everything written comes from MFormField.
			base.WriteToXMLElem(context);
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
		public override void WriteToJSON(SerializationContext context, Type defaultType)
		{
			// A nameless object for use inside arrays.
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
		public override void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				// This default name is used only without an override.
				context.JsonTextWriter.WritePropertyName("MIndexField");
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
		protected override void WriteToJSONElem(SerializationContext context)
		{
			// All properties come from MFormField.
			base.WriteToJSONElem(context);
		}
		/// <summary>
		/// Does a <b>initial</b> deserialisation to this Message-Instance from the passed JSONReader.
		/// The basic state of this Message Object isn't reset.
		/// 
		/// The passed Reader is already set at the root element of this Message Object
		/// </summary>
		/// <exception cref="System.InvalidOperationException">Thrown if reading isn't possible</exception>
		public override void ReadFromJSON(DeserializationContext context)
		{
			//assume, not at end
			while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
			{
				// Unknown properties are skipped whole, including any nested value.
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
		protected override bool ReadFromJSONElem(DeserializationContext context)
		{ //Base-Primitive Version "MIndexField"
			// Base properties take priority. The empty switch adds none.
			if (base.ReadFromJSONElem(context))
				return true;
			switch (context.JsonTextReader.Value.ToString())
			{
			}
			return false;
		}
		#endregion
	}
}
