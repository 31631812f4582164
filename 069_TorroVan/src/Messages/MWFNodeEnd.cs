/*
 * Represents a workflow node kind with no fields of its own. It reads and writes exactly the base
 * node fields under the root name MWFNodeEnd, and its per-field methods only forward to the base.
 * Its class name is what sdstype carries when it is written under a different declared type.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using TorroVan.LowLevel;
using TorroVan.Messages;
namespace TorroVan.Messages
{
	[Serializable]
	public  class MWFNodeEnd : MWFNode
	{

		public MWFNodeEnd () : base()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// Everything is copied by the base copy constructor; there is nothing else to copy.
		/// </summary>
		public MWFNodeEnd (MWFNodeEnd toCopy) : base(toCopy)
		{
		}

		public override void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}

		/// <summary>
		/// Same child-element loop as the base; the override below decides each tag.
		/// </summary>
		public override void ReadFromXML(DeserializationContext context)
		{
			var baseDepth = context.XmlTextReader.Depth+1;
			if (context.XmlTextReader.IsEmptyElement)
				return;
			while (true)
			{
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == baseDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!ReadFromXMLElem(context)) context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
					continue;
				}
				if (context.XmlTextReader.Depth < baseDepth) break;
			}
		}

		/// <summary>
		/// The switch has no cases, so every name the base rejects stays unknown and adds a
		/// warning.
		/// </summary>
		protected override Boolean ReadFromXMLElem(DeserializationContext context)
		{
			if (base.ReadFromXMLElem(context)) return true;
			switch (context.XmlTextReader.Name)
			{
			}
			return false;
		}

		/// <summary>
		/// With defaultType MWFNode this writes sdstype="MWFNodeEnd"; with defaultType MWFNodeEnd
		/// no attribute is written.
		/// </summary>
		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MWFNodeEnd");
			if (defaultType != null && !defaultType.Equals(GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected override void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
		}

		/// <summary>
		/// Unnamed-object form, as used for array items.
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

		/// <summary>
		/// Named form for use inside an enclosing object; the default property name is MWFNodeEnd.
		/// </summary>
		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MWFNodeEnd");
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
		}

		/// <summary>
		/// Same loop as the base: unknown properties are skipped with their values, and the loop
		/// stops at this object's EndObject.
		/// </summary>
		public override void ReadFromJSON(DeserializationContext context)
		{
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
					if (!ReadFromJSONElem(context))
						context.JsonTextReader.Skip();

				context.JsonTextReader.Read();
			}
		}

		/// <summary>
		/// Only base names are recognised; any other property name returns false and is skipped by
		/// the caller.
		/// </summary>
		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context)) return true;
			switch (context.JsonTextReader.Value.ToString())
			{
			}
			return false;
		}
	}
}
