using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
	/// <summary>
	/// Message carrying a code and a version on top of the extraction creation data inherited from
	/// the base class; it can be copied and round-tripped through XML and JSON.
	/// </summary>
	[Serializable]
	public class MRawExtractionCreateData : MExtractionCreateData
	{
		public MCode Code;

		public MCode Version;

		/// <summary>
		/// Constructor
		/// </summary>
		public MRawExtractionCreateData() : base() 
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="toCopy">Object to copy</param>
		public MRawExtractionCreateData(MRawExtractionCreateData toCopy) : base(toCopy)
		{
			// Each code is rebuilt through the copy constructor of its runtime type, so a subclass
			// of MCode stays a subclass in the copy; a null code stays null.
			this.Code = toCopy.Code != null ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null;
            this.Version = toCopy.Version != null ? (MCode)Activator.CreateInstance(toCopy.Version.GetType(), toCopy.Version) : null;
		}

		/// <summary>
		/// Field default value setting
		/// </summary>
		public override void Initialize()
		{
			// Base call
			base.Initialize();

			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}

		/// <summary>
		/// XML deserialization
		/// </summary>
		/// <param name="context">XML deserialization context</param>
		public override void ReadFromXML(DeserializationContext context)
		{
			// Child elements sit one level below the current element, so only elements at exactly
			// this depth are read as fields.
			int idx_element = context.XmlTextReader.Depth + 1;

			// If the current element is Empty, just goes to the next element
			if (context.XmlTextReader.IsEmptyElement)
			{
				// A self-closing element has no children and no end tag, so reading further would
				// consume the following sibling.
				return;
			}

			while (true)
			{
				// Each pass moves the reader one node forward; the field readers leave it on the
				// last node of the field they consumed.
				context.XmlTextReader.Read();

				if (context.XmlTextReader.Depth == idx_element && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					// The element name is pushed so any warning or error raised while reading the
					// field is reported under that tag, and it is popped again whatever the
					// outcome.
					context.ErrorBag.PushContext(context.XmlTextReader.Name);

					if (!ReadFromXMLElem(context))
                    {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }

					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < idx_element)
				{
					// Reaching a node shallower than the children means the end tag of this
					// element has been passed, which ends the loop.
					break;
				}
			}
		}

		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			// Base call
			if (base.ReadFromXMLElem(context))
			{
				return true;
			}

			switch (context.XmlTextReader.Name)
			{
				// Reading field Code
				case "code":
				{
					Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof (MCode));
					return true;
				}
				
				// Reading field Version
				case "version":
				{
					Version = (MCode)XMLTools.ReadCompatibleObject(context, typeof (MCode));
					return true;
				}
			}

			return false;
		}

		/// <summary>
		/// Writes the current element in XML
		/// </summary>
		/// <param name="context">XML serialization context</param>
		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MRawExtractionCreateData");
			}

			// The type name is written only when the caller expects another type, so a reader can
			// rebuild the subclass; when the types match or no type is given, the attribute is
			// left out.
			if ((defaultType != null) && (!defaultType.Equals(GetType())))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			}

			WriteToXMLElem(context);

			context.XmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// Writes the current element in XML
		/// </summary>
		/// <param name="context">XML serialization context</param>
		protected override void WriteToXMLElem(SerializationContext context)
		{
			// Base call
			base.WriteToXMLElem(context);

			// Writing field Code
			XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));

			// Writing field Version
			XMLTools.WriteMessageInElement(Version, context, "version", typeof(MCode));
		}

		/// <summary>
		/// Writes the current element in JSON
		/// </summary>
		/// <param name="context">JSON serialization context</param>
		public override void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			
			if ((defaultType != null) && (!defaultType.Equals(GetType())))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}

			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Writes the current element in JSON
		/// </summary>
		/// <param name="context">JSON serialization context</param>
		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				// This overload writes a named property before the object, so it is meant for use
				// inside an enclosing object; the other overload writes a bare object.
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MRawExtractionCreateData");
			}
			
			context.JsonTextWriter.WriteStartObject();

			if ((defaultType != null) && (!defaultType.Equals(GetType())))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}

			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Writes the current element in JSON
		/// </summary>
		/// <param name="context">JSON serialization context</param>
		protected override void WriteToJSONElem(SerializationContext context)
		{
			// Base call
			base.WriteToJSONElem(context);

			// Writing field Code
			JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));

			// Writing field Version
			JSONTools.WriteMessageInElement(Version, context, "version", typeof(MCode));
		}

		/// <summary>
		/// JSON deserialization
		/// </summary>
		/// <param name="context">JSON deserialization context</param>
		public override void ReadFromJSON(DeserializationContext context)
		{
			// The reader is expected to be inside the object; the loop stops at its closing brace,
			// and tokens other than property names are stepped over.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if ((context.JsonTextReader.TokenType == JsonToken.PropertyName) && (!ReadFromJSONElem(context)))
				{
					// An unrecognised property is skipped together with its whole value, so nested
					// objects or arrays in it are not read as fields of this message.
					context.JsonTextReader.Skip();
				}

				context.JsonTextReader.Read();
			}
		}

		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			// Base call
			if (base.ReadFromJSONElem(context))
			{
				return true;
			}

			switch (context.JsonTextReader.Value.ToString())
			{
				// Reading field Code
				case "code":
				{
					// The reader is moved from the property name onto its value before the object
					// reader is called.
					context.JsonTextReader.Read();
					Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof (MCode));
					return true;
				}
				// Reading field Version
				case "version":
				{
					context.JsonTextReader.Read();
					Version = (MCode)JSONTools.ReadCompatibleObject(context, typeof (MCode));
					return true;
				}
			}

			return false;
		}
	}
}
