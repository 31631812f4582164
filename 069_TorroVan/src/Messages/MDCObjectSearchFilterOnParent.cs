/*
 * Defines a search filter holding one MCode named Parent and moves it between objects, XML and
 * JSON. The copy constructor gives the copy its own Parent instance. Reads walk the child elements
 * or properties, letting the base class claim each name first and taking "parent" otherwise.
 * Writes emit the base fields and then the "parent" entry, adding an sdstype marker when the
 * runtime type differs from the expected one.
 */
using System;
using System.Xml;
using ZalmeZa.Tools;
using TorroVan.LowLevel;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	[Serializable()]
	public class MDCObjectSearchFilterOnParent : MDCObjectSearchFilterBase
	{
		/// <summary>
		/// Starts as null and is set only when a "parent" tag or property is read or a copy is
		/// made.
		/// </summary>
		public MCode Parent = null;

		public MDCObjectSearchFilterOnParent()
			:base()
		{
			InitializeSpecificFields();
		}


		public MDCObjectSearchFilterOnParent(MDCObjectSearchFilterOnParent toCopy)
			: base(toCopy)
		{
			// Activator calls a constructor of the source's runtime type that accepts the source,
			// so a subclass of MCode is copied as that subclass; a type without such a public
			// constructor throws MissingMethodException.
			if (toCopy.Parent != null) Parent = (MCode)System.Activator.CreateInstance(toCopy.Parent.GetType(), toCopy.Parent);
			else Parent = null;
		}

		public override void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}


		public override void ReadFromXML(DeserializationContext context)
		{
			int rootDepth = context.XmlTextReader.Depth + 1;
			// A self-closing element has no children and no end tag to wait for, so reading stops
			// here.
			if (context.XmlTextReader.IsEmptyElement) return;
			while (true)
			{
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == rootDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!ReadFromXMLElem(context)) context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < rootDepth)
				{
					break;
				}
			}
		}

		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			if (base.ReadFromXMLElem(context))
			{
				return true;
			}
			string name = context.XmlTextReader.Name;
	
			switch (name)
			{
				case "parent":
					// The result is cast to MCode, so an object not assignable to it throws
					// InvalidCastException, while a null result is stored as null.
					Parent = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				default:
					return false;
			}
		}


		public override void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null) context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else context.XmlTextWriter.WriteStartElement("MDCObjectSearchFilterOnParent");
			if (defaultType != null && !defaultType.Equals(this.GetType())) context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);    
			WriteToXMLElem(context);    
			context.XmlTextWriter.WriteEndElement();
		}

		protected override void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
			// Base fields come first, then "parent"; this class's reader matches by name, not
			// position.
			XMLTools.WriteMessageInElement(Parent, context, "parent", typeof(MCode));
		}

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

		public override void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null) context.JsonTextWriter.WritePropertyName(rootTagOverride); 
			else context.JsonTextWriter.WritePropertyName("MDCObjectSearchFilterOnParent");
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
			JSONTools.WriteMessageInElement(Parent, context, "parent", typeof(MCode));
		}

		public override void ReadFromJSON(DeserializationContext context)
		{
			// Stops at the EndObject that closes this object; properties the Elem method rejects
			// are skipped with their values.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName && !ReadFromJSONElem(context))
				{
					context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}

		}

		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context))
			{
				return true;
			}
			string name = context.JsonTextReader.Value.ToString();
	
			switch (name)
			{
				case "parent":
					// The reader is moved off the property name onto its value before
					// ReadCompatibleObject runs; the XML case needs no such step because the
					// reader already sits on the element.
					context.JsonTextReader.Read();
					Parent = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				default:
					return false;
			}
		}


	}
}
