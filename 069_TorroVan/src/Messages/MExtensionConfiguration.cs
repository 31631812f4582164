/*
 * Base extension configuration message, holding only a Code. It supplies the copy, initialize,
 * read and write steps that subclasses such as the accounts-payable configuration build on.
 * Subclass Elem methods call into these first, so "code" is read and written here for every
 * configuration. The public loop and wrapper methods are virtual, and each subclass overrides them
 * with its own root name. Nested codes are cloned and deserialized through their runtime type, so
 * subclasses of MCode survive copying and a write and read cycle.
 */
using System;

using ZalmeZa;
using ZalmeZa.Tools;
using TorroVan.LowLevel;

using System.Xml;
using Newtonsoft.Json;
namespace TorroVan.Messages {
	[Serializable]
	public partial class MExtensionConfiguration : IMessage{
		public MExtensionConfiguration()
			{
				InitializeSpecificFields();
			}

		/// <summary>
		/// Subclass copy constructors chain to this one, so Code is cloned here once for the whole
		/// hierarchy, through the same runtime-type constructor call used elsewhere.
		/// </summary>
		public MExtensionConfiguration(MExtensionConfiguration toCopy)
			{
				Code = (toCopy.Code != null ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null);
			}

		/// <summary>
		/// Virtual, so a call through the base type reaches the subclass's override, which calls
		/// back here first.
		/// </summary>
		public virtual void Initialize()
			{
				InitializeSpecificFields();
			}
		private void InitializeSpecificFields()
			{
				
			}
		/// <summary>
		/// Subclasses override this with identical logic; the dispatch they use reaches their own
		/// ReadFromXMLElem through the virtual call.
		/// </summary>
		public virtual void ReadFromXML(DeserializationContext context)
			{
				int depth = context.XmlTextReader.Depth + 1;
				if (context.XmlTextReader.IsEmptyElement) return;

				while (true)
					{
						context.XmlTextReader.Read();
						
						if (context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == XmlNodeType.Element)
							{
								context.ErrorBag.PushContext(context.XmlTextReader.Name);
								if (!ReadFromXMLElem(context)) context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
								context.ErrorBag.PopContext();
							} else if (context.XmlTextReader.Depth < depth) break;
					} // while
			}
		/// <summary>
		/// Returns true only for "code". A false result lets the subclass try its own names, and if
		/// none match the caller logs an unknown-tag warning.
		/// </summary>
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
			{
				switch(context.XmlTextReader.Name)
					{
						case "code":
							Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
							return true;
					}
				return false;
			}
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) 
			{
				if (rootTagOverride != null) context.XmlTextWriter.WriteStartElement(rootTagOverride); 
				else context.XmlTextWriter.WriteStartElement("MExtensionConfiguration");

				// defaultType is what the caller declares; when the instance is a subclass, its
				// class name is recorded so that it can be read back as that subclass.
				if (defaultType != null && !defaultType.Equals(GetType())) context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
				WriteToXMLElem(context);
				context.XmlTextWriter.WriteEndElement();
			}
		/// <summary>
		/// Subclass writers call this first, so the code element always comes before their own
		/// fields.
		/// </summary>
		protected virtual void WriteToXMLElem(SerializationContext context)
			{
				
				XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
			}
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
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
			{
				if (rootTagOverride != null) context.JsonTextWriter.WritePropertyName(rootTagOverride); 
				else context.JsonTextWriter.WritePropertyName("MExtensionConfiguration");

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
				
				JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
			}
		/// <summary>
		/// The loop runs until the closing brace of the current object. Nested objects are consumed
		/// by their own readers or by Skip, so their EndObject tokens do not end this loop too
		/// early.
		/// </summary>
		public virtual void ReadFromJSON(DeserializationContext context) 
			{
				while (context.JsonTextReader.TokenType != JsonToken.EndObject) 
					{
						if (context.JsonTextReader.TokenType == JsonToken.PropertyName) 
							{
								if (!ReadFromJSONElem(context)) context.JsonTextReader.Skip();
							}
						context.JsonTextReader.Read();
					}
			}
		protected virtual bool ReadFromJSONElem(DeserializationContext context)
			{
				switch(context.JsonTextReader.Value.ToString())
					{
						case "code":
							// Moves from the property name onto the nested object's StartObject,
							// which is where ReadCompatibleObject starts reading.
							context.JsonTextReader.Read();
							Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
							return true;
					}
				return false;
			}
	}
}
