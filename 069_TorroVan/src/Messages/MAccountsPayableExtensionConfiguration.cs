/*
 * Copies, initializes and converts an accounts-payable extension configuration to and from XML and
 * JSON, on top of the base configuration that owns the Code field. Each public read loop walks the
 * child elements or properties of one object and hands each name to ReadFromXMLElem or
 * ReadFromJSONElem. Those handlers first give the base class a chance to claim the name, then
 * match the five fields declared here. Writing goes the other way: WriteToXML and WriteToJSON open
 * the object, WriteToXMLElem and WriteToJSONElem emit the base fields first and then these five,
 * and the object is closed. The same field names are used in both formats.
 */
using System;
using System.Collections.Generic;

using ZalmeZa;
using ZalmeZa.Tools;
using TorroVan.LowLevel;

using System.Xml;
using Newtonsoft.Json;
namespace TorroVan.Messages {
	[Serializable]
	public partial class MAccountsPayableExtensionConfiguration : MExtensionConfiguration{
		public MAccountsPayableExtensionConfiguration()
			{
				InitializeSpecificFields();
			}

		/// <summary>
		/// base(toCopy) clones Code through its runtime type. A new list is built here so that
		/// adding or removing servers on the copy leaves the source's list alone; the strings
		/// themselves are immutable, so sharing them is harmless.
		/// </summary>
		public MAccountsPayableExtensionConfiguration(MAccountsPayableExtensionConfiguration toCopy) : base(toCopy)
			{
				RdpServers = new List<string>(toCopy.RdpServers);
				MasterDataFileFolder = toCopy.MasterDataFileFolder;
				WebVerifyURL = toCopy.WebVerifyURL;
				PaletteUrl = toCopy.PaletteUrl;
				UseDomain = toCopy.UseDomain;
			}

		/// <summary>
		/// Runs the base initialization before this class's own, so that base defaults are in place
		/// first.
		/// </summary>
		public override void Initialize()
			{
				base.Initialize();
				InitializeSpecificFields();
			}
		private void InitializeSpecificFields()
			{
				
			}
		/// <summary>
		/// The reader must be positioned on this object's start element. Example: if the start tag
		/// is at depth 0, direct children are at depth 1 and are dispatched; deeper nodes are
		/// passed over by this loop; and the closing tag, back at depth 0, ends the loop.
		/// </summary>
		public override void ReadFromXML(DeserializationContext context)
			{
				int depth = context.XmlTextReader.Depth + 1;
				// A self-closing element has no children and no end tag, so looping here would
				// read past it into the parent's content.
				if (context.XmlTextReader.IsEmptyElement) return;

				while (true)
					{
						context.XmlTextReader.Read();
						
						if (context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == XmlNodeType.Element)
							{
								// The tag name is pushed as error context so that any warning
								// raised while reading this child names the child; it is popped
								// whatever the handler returns.
								context.ErrorBag.PushContext(context.XmlTextReader.Name);
								if (!ReadFromXMLElem(context)) context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
								context.ErrorBag.PopContext();
							} else if (context.XmlTextReader.Depth < depth) break;
					} // while
			}
		protected override bool ReadFromXMLElem(DeserializationContext context)
			{
				// Base fields are tried first, so a subclass name that matches a base name such as
				// "code" never reaches this switch.
				if (base.ReadFromXMLElem(context)) return true;
				switch(context.XmlTextReader.Name)
					{
						case "rdpServers":
							// The helper receives the list already held by the field, not a new
							// one, so the result depends on what that list contains when reading
							// starts.
							XMLTools.ReadStringListInElement(RdpServers, context, "rdpServer");
							return true;
						case "masterDataFileFolder":
							MasterDataFileFolder = XMLTools.ReadOptionalStringInElement(context);
							return true;
						case "webVerifyURL":
							WebVerifyURL = XMLTools.ReadOptionalStringInElement(context);
							return true;
						case "paletteUrl":
							PaletteUrl = XMLTools.ReadOptionalStringInElement(context);
							return true;
						case "useDomain":
							UseDomain = XMLTools.ReadMandatoryBoolInElement(context);
							return true;
					}
				return false;
			}
		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) 
			{
				if (rootTagOverride != null) context.XmlTextWriter.WriteStartElement(rootTagOverride); 
				else context.XmlTextWriter.WriteStartElement("MAccountsPayableExtensionConfiguration");

				// The runtime type name is written only when it differs from the type the reader
				// expects, so a reader given only the declared type can still build the right
				// subclass.
				if (defaultType != null && !defaultType.Equals(GetType())) context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
				WriteToXMLElem(context);
				context.XmlTextWriter.WriteEndElement();
			}
		protected override void WriteToXMLElem(SerializationContext context)
			{
				base.WriteToXMLElem(context);
				// The rdpServers wrapper is always written, even when the list is empty; each
				// entry becomes its own rdpServer child.
				context.XmlTextWriter.WriteStartElement("rdpServers");
				foreach(string value in RdpServers)
					{
						XMLTools.WriteMandatoryStringInElement(value, context, "rdpServer");
					}
				context.XmlTextWriter.WriteEndElement();
				XMLTools.WriteOptionalStringInElement(MasterDataFileFolder, context, "masterDataFileFolder");
				XMLTools.WriteOptionalStringInElement(WebVerifyURL, context, "webVerifyURL");
				XMLTools.WriteOptionalStringInElement(PaletteUrl, context, "paletteUrl");
				XMLTools.WriteMandatoryBoolInElement(UseDomain, context, "useDomain");
			}
		/// <summary>
		/// Writes an anonymous object, as used for an array item or a root value; the overload
		/// below writes a property name first.
		/// </summary>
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
				if (rootTagOverride != null) context.JsonTextWriter.WritePropertyName(rootTagOverride); 
				else context.JsonTextWriter.WritePropertyName("MAccountsPayableExtensionConfiguration");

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
				context.JsonTextWriter.WritePropertyName("rdpServers");
				context.JsonTextWriter.WriteStartArray();
				foreach(string value in RdpServers)
					{
						// Null entries are left out of the JSON array, so the array written can be
						// shorter than RdpServers.
						if (value != null)
							{
								context.JsonTextWriter.WriteValue(value);
							}
					
					}
				context.JsonTextWriter.WriteEndArray();
				JSONTools.WriteOptionalStringInElement(MasterDataFileFolder, context, "masterDataFileFolder");
				JSONTools.WriteOptionalStringInElement(WebVerifyURL, context, "webVerifyURL");
				JSONTools.WriteOptionalStringInElement(PaletteUrl, context, "paletteUrl");
				// useDomain is always written, as a bool is never null.
				JSONTools.WriteMandatoryBoolInElement(UseDomain, context, "useDomain");
			}
		/// <summary>
		/// Starts with the reader inside the object and stops at its EndObject. For an unknown
		/// property, Skip moves past that property's whole value, including any nested object, so
		/// the following Read lands on the next property name.
		/// </summary>
		public override void ReadFromJSON(DeserializationContext context) 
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
		protected override bool ReadFromJSONElem(DeserializationContext context)
			{
				if (base.ReadFromJSONElem(context)) return true;
				// The reader is on a PropertyName token here, so Value holds the property name.
				switch(context.JsonTextReader.Value.ToString())
					{
						case "rdpServers":
							JSONTools.ReadStringListInElement(RdpServers, context, "rdpServer");
							return true;
						case "masterDataFileFolder":
							MasterDataFileFolder = JSONTools.ReadOptionalStringInElement(context);
							return true;
						case "webVerifyURL":
							WebVerifyURL = JSONTools.ReadOptionalStringInElement(context);
							return true;
						case "paletteUrl":
							PaletteUrl = JSONTools.ReadOptionalStringInElement(context);
							return true;
						case "useDomain":
							UseDomain = JSONTools.ReadMandatoryBoolInElement(context);
							return true;
					}
				return false;
			}
	}
}
