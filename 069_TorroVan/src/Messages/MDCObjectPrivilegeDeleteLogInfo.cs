/*
 * Extends the privilege-delete data with a list of MBinaryContentInfo entries, serialized after
 * the inherited reason field. Each *Elem override calls the base version first, so in XML and JSON
 * the reason comes before binaryContentInfos. On reading, any name the base class accepts is taken
 * by it before this class looks. The list is written as a wrapper element or array with one item
 * per entry, and each entry serializes itself.
 */
namespace TorroVan.Messages
{
	using System;
	using System.Collections.Generic;
	using System.Xml;
	using Newtonsoft.Json;
	using ZalmeZa.Tools;
	using TorroVan.LowLevel;


	[Serializable]
	public partial class MDCObjectPrivilegeDeleteLogInfo : MDCObjectPrivilegeDeleteData
	{
		# region Members

		/// <summary>
		/// Starts as an empty list, so writing a fresh instance emits an empty binaryContentInfos
		/// wrapper instead of hitting a null reference in the foreach.
		/// </summary>
		public IList<MBinaryContentInfo> BinaryContentInfos = new List<MBinaryContentInfo>();

		# endregion

		# region Constructors

		public MDCObjectPrivilegeDeleteLogInfo() : base()
		{
			InitializeSpecificFields();
		}

		public MDCObjectPrivilegeDeleteLogInfo(MDCObjectPrivilegeDeleteLogInfo toCopy) : base(toCopy)
		{
			// A separate list is built, so adding or removing entries on the copy leaves toCopy's
			// list untouched; the MBinaryContentInfo entries themselves are not cloned here.
			this.BinaryContentInfos = new List<MBinaryContentInfo>(toCopy.BinaryContentInfos);
		}

		# endregion

		# region Methods

		override public void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}

		# region private

		private void InitializeSpecificFields()
		{
		}

		# endregion

		# region XML

		/// <summary>
		/// Same loop as the base reader; because ReadFromXMLElem is virtual, both inherited and own
		/// tags reach this class's dispatcher.
		/// </summary>
		override public void ReadFromXML(DeserializationContext context)
		{
			int depth = context.XmlTextReader.Depth + 1;
			if (context.XmlTextReader.IsEmptyElement) return;
			while (true)
			{
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!this.ReadFromXMLElem(context)) context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < depth) 
					break;
			}
		}


		override protected bool ReadFromXMLElem(DeserializationContext context)
		{
			// Returning early when the base recognizes the tag means a base tag name always wins
			// over a name listed in this switch.
			if (base.ReadFromXMLElem(context)) return true;
			switch (context.XmlTextReader.Name)
			{
				case "binaryContentInfos" :
					ListTools<MBinaryContentInfo>.ReadListInElement(this.BinaryContentInfos, context, "binaryContentInfo", typeof(MBinaryContentInfo));
					return true;

				default : return false;
			}
		}


		override public void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else 
				context.XmlTextWriter.WriteStartElement("MDCObjectPrivilegeDeleteLogInfo");
			
			if (defaultType != null && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

			WriteToXMLElem(context);

			context.XmlTextWriter.WriteEndElement();
		}


		override protected void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
			// The wrapper is written even for an empty list; each entry becomes a
			// binaryContentInfo child with typeof(MBinaryContentInfo) as expected type, so sdstype
			// appears only for its subclasses.
			context.XmlTextWriter.WriteStartElement("binaryContentInfos");
			foreach (MBinaryContentInfo bir in this.BinaryContentInfos)
			{
				bir.WriteToXML(context, "binaryContentInfo", typeof(MBinaryContentInfo));
			}
			context.XmlTextWriter.WriteEndElement();
		}

		# endregion 

		# region JSON

		override public void WriteToJSON(SerializationContext context, Type defaultType)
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


		override public void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else 
				context.JsonTextWriter.WritePropertyName("MDCObjectPrivilegeDeleteLogInfo");
			context.JsonTextWriter.WriteStartObject();
			
			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}


		override protected void WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);
			context.JsonTextWriter.WritePropertyName("binaryContentInfos");
			// Entries go out through the unnamed WriteToJSON overload because array items carry no
			// property name.
			context.JsonTextWriter.WriteStartArray();
			foreach (MBinaryContentInfo bir in this.BinaryContentInfos)
			{
				bir.WriteToJSON(context, typeof(MBinaryContentInfo));
			}
			context.JsonTextWriter.WriteEndArray();
		}


		/// <summary>
		/// Returns with the reader on this object's EndObject token, where the caller continues
		/// from.
		/// </summary>
		override public void ReadFromJSON(DeserializationContext context)
		{
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					if (!ReadFromJSONElem(context))
						context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}


		override protected bool ReadFromJSONElem(DeserializationContext context)
		{
			// Value is the property name here because ReadFromJSON calls this only on PropertyName
			// tokens.
			if (base.ReadFromJSONElem(context)) return true;
			switch (context.JsonTextReader.Value.ToString())
			{
				case "binaryContentInfos" :
					ListTools<MBinaryContentInfo>.ReadListInJsonElement(this.BinaryContentInfos, context, "binaryContentInfo", typeof(MBinaryContentInfo));
					return true;

				default : return false;
			}
		}


		# endregion 

		# endregion 
	}
}
