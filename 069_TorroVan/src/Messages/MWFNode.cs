/*
 * Holds one workflow node as a message and converts it to and from XML and JSON. Reading walks the
 * children of the node's element, or the properties of its object, and hands each name to a
 * virtual per-field method that returns whether it knew that name. Writing opens a wrapper and
 * then calls a virtual per-field writer. Subclasses override the per-field methods and call the
 * base first, so base fields are read and written before their own. The copy constructor rebuilds
 * each message-typed field through its runtime type.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Xml;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using TorroVan.LowLevel;
using TorroVan.Messages;
namespace TorroVan.Messages
{
	[Serializable]
	public  class MWFNode : IMessage
	{
		public System.Nullable<Int64> Id;
		public MCode Code;
		public MDuration Timeout;
		public Boolean IsRepeatable;
		public System.Nullable<Int32> MaxRepetitions;
		public MCode Graph;
		public IList<MLocalizedLabel> Labels = new List<MLocalizedLabel>();
		public IList<MLocalizedDescription> Descriptions = new List<MLocalizedDescription>();
		public String Type;
		public Boolean IsStart;
		public String JoinType;
		public String Guard;
		public MWFLayoutInfo LayoutInfo;
		public String ExitScript;

		public MWFNode ()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// Message-typed fields are rebuilt by invoking a constructor of the source field's runtime
		/// type that takes that object, so a subclass value stays a subclass; a type without such a
		/// constructor makes Activator throw MissingMethodException. Only the two lists are new;
		/// their items are put in as they are. InitializeSpecificFields is not called here.
		/// </summary>
		public MWFNode (MWFNode toCopy)
		{
			Id = toCopy.Id;
			Code = toCopy.Code != null ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null;
			Timeout = toCopy.Timeout != null ? (MDuration)Activator.CreateInstance(toCopy.Timeout.GetType(), toCopy.Timeout) : null;
			IsRepeatable = toCopy.IsRepeatable;
			MaxRepetitions = toCopy.MaxRepetitions;
			Graph = toCopy.Graph != null ? (MCode)Activator.CreateInstance(toCopy.Graph.GetType(), toCopy.Graph) : null;
			Labels = new List<MLocalizedLabel>(toCopy.Labels);
			Descriptions = new List<MLocalizedDescription>(toCopy.Descriptions);
			Type = toCopy.Type;
			IsStart = toCopy.IsStart;
			JoinType = toCopy.JoinType;
			Guard = toCopy.Guard;
			LayoutInfo = toCopy.LayoutInfo != null ? (MWFLayoutInfo)Activator.CreateInstance(toCopy.LayoutInfo.GetType(), toCopy.LayoutInfo) : null;
			ExitScript = toCopy.ExitScript;
		}

		/// <summary>
		/// Overrides call the base first, so setup runs from the base class to the most derived
		/// one.
		/// </summary>
		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}

		/// <summary>
		/// Reads the child elements of the element the reader is on. baseDepth is one level below
		/// that element: for a node element at depth 2, its children are at depth 3. An empty
		/// element has no children and no end tag, so the method returns at once. Deeper nodes,
		/// such as the contents of an unknown tag, are passed over by further Read calls. The first
		/// node shallower than baseDepth is this element's end tag, which ends the loop.
		/// </summary>
		public virtual void ReadFromXML(DeserializationContext context)
		{
			var baseDepth = context.XmlTextReader.Depth+1;
			if (context.XmlTextReader.IsEmptyElement)
				return;
			while (true)
			{
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == baseDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					// The tag name is pushed onto the error bag while the element is read and
					// popped afterwards. An unrecognised name adds only a warning.
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!ReadFromXMLElem(context)) context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
					continue;
				}
				if (context.XmlTextReader.Depth < baseDepth) break;
			}
		}

		/// <summary>
		/// Matches the current tag name exactly and case-sensitively, reads that field and returns
		/// true. It returns false for a name it doesn't know, so overrides can try their own names.
		/// Message-typed fields go through ReadCompatibleObject with their declared type, and the
		/// lists are filled by ListTools with each item's tag name.
		/// </summary>
		protected virtual Boolean ReadFromXMLElem(DeserializationContext context)
		{
			switch (context.XmlTextReader.Name)
			{
				case "id":
					Id = XMLTools.ReadOptionalLongInElement(context);
					return true;
				case "code":
					Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "timeout":
					Timeout = (MDuration)XMLTools.ReadCompatibleObject(context, typeof(MDuration));
					return true;
				case "isRepeatable":
					IsRepeatable = XMLTools.ReadMandatoryBoolInElement(context);
					return true;
				case "maxRepetitions":
					MaxRepetitions = XMLTools.ReadOptionalIntInElement(context);
					return true;
				case "graph":
					Graph = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "labels":
					ListTools<MLocalizedLabel>.ReadListInElement(Labels, context, "label", typeof(MLocalizedLabel));
					return true;
				case "descriptions":
					ListTools<MLocalizedDescription>.ReadListInElement(Descriptions, context, "description", typeof(MLocalizedDescription));
					return true;
				case "type":
					Type = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				case "isStart":
					IsStart = XMLTools.ReadMandatoryBoolInElement(context);
					return true;
				case "joinType":
					JoinType = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				case "guard":
					Guard = XMLTools.ReadOptionalStringInElement(context);
					return true;
				case "layoutInfo":
					LayoutInfo = (MWFLayoutInfo)XMLTools.ReadCompatibleObject(context, typeof(MWFLayoutInfo));
					return true;
				case "exitScript":
					ExitScript = XMLTools.ReadOptionalStringInElement(context);
					return true;
			}
			return false;
		}

		/// <summary>
		/// The element is named rootTagOverride, or MWFNode when that is null. sdstype holds the
		/// runtime class name only when defaultType is given and differs: an MWFNodeEnd written
		/// with defaultType MWFNode gets sdstype="MWFNodeEnd", and a null defaultType writes no
		/// attribute.
		/// </summary>
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MWFNode");
			if (defaultType != null && !defaultType.Equals(GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// Writes the fields in a fixed order that overrides extend after calling this. The labels
		/// and descriptions wrappers are written even when their lists are empty.
		/// </summary>
		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			XMLTools.WriteOptionalLongInElement(Id, context, "id");
			XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
			XMLTools.WriteMessageInElement(Timeout, context, "timeout", typeof(MDuration));
			XMLTools.WriteMandatoryBoolInElement(IsRepeatable, context, "isRepeatable");
			XMLTools.WriteOptionalIntInElement(MaxRepetitions, context, "maxRepetitions");
			XMLTools.WriteMessageInElement(Graph, context, "graph", typeof(MCode));
			context.XmlTextWriter.WriteStartElement("labels");
			foreach (var listItem in Labels)
				listItem.WriteToXML(context, "label", typeof(MLocalizedLabel));
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("descriptions");
			foreach (var listItem in Descriptions)
				listItem.WriteToXML(context, "description", typeof(MLocalizedDescription));
			context.XmlTextWriter.WriteEndElement();
			XMLTools.WriteMandatoryStringInElement(Type, context, "type");
			XMLTools.WriteMandatoryBoolInElement(IsStart, context, "isStart");
			XMLTools.WriteMandatoryStringInElement(JoinType, context, "joinType");
			XMLTools.WriteOptionalStringInElement(Guard, context, "guard");
			XMLTools.WriteMessageInElement(LayoutInfo, context, "layoutInfo", typeof(MWFLayoutInfo));
			XMLTools.WriteOptionalStringInElement(ExitScript, context, "exitScript");
		}

		/// <summary>
		/// Unnamed-object form, used for array items; sdstype, when written, is the object's first
		/// property.
		/// </summary>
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

		/// <summary>
		/// Named form for use inside an enclosing object: the property name is rootTagOverride or
		/// MWFNode, and its value is the object.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MWFNode");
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
		/// Same fields and order as the XML writer. Labels and descriptions become arrays of
		/// unnamed objects, present even when empty.
		/// </summary>
		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			JSONTools.WriteOptionalLongInElement(Id, context, "id");
			JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
			JSONTools.WriteMessageInElement(Timeout, context, "timeout", typeof(MDuration));
			JSONTools.WriteMandatoryBoolInElement(IsRepeatable, context, "isRepeatable");
			JSONTools.WriteOptionalIntInElement(MaxRepetitions, context, "maxRepetitions");
			JSONTools.WriteMessageInElement(Graph, context, "graph", typeof(MCode));
			context.JsonTextWriter.WritePropertyName("labels");
			context.JsonTextWriter.WriteStartArray();
			foreach (var listItem in Labels)
				listItem.WriteToJSON(context, typeof(MLocalizedLabel));
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("descriptions");
			context.JsonTextWriter.WriteStartArray();
			foreach (var listItem in Descriptions)
				listItem.WriteToJSON(context, typeof(MLocalizedDescription));
			context.JsonTextWriter.WriteEndArray();
			JSONTools.WriteMandatoryStringInElement(Type, context, "type");
			JSONTools.WriteMandatoryBoolInElement(IsStart, context, "isStart");
			JSONTools.WriteMandatoryStringInElement(JoinType, context, "joinType");
			JSONTools.WriteOptionalStringInElement(Guard, context, "guard");
			JSONTools.WriteMessageInElement(LayoutInfo, context, "layoutInfo", typeof(MWFLayoutInfo));
			JSONTools.WriteOptionalStringInElement(ExitScript, context, "exitScript");
		}

		/// <summary>
		/// Reads properties until this object's EndObject; a starting StartObject is simply stepped
		/// over. Each handler must leave the reader on the last token of its value. The Read at the
		/// end of the loop then moves past it, so a nested object's EndObject is never taken for
		/// this one's. An unknown property is skipped together with its value.
		/// </summary>
		public virtual void ReadFromJSON(DeserializationContext context)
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
		/// Called with the reader on a property name, whose text selects the field. For code,
		/// timeout, graph and layoutInfo, the reader is first moved onto the value before
		/// ReadCompatibleObject is called. The scalar and list helpers get the reader still on the
		/// name.
		/// </summary>
		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			switch (context.JsonTextReader.Value.ToString())
			{
				case "id":
					Id = JSONTools.ReadOptionalLongInElement(context);
					return true;
				case "code":
					context.JsonTextReader.Read();
					Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "timeout":
					context.JsonTextReader.Read();
					Timeout = (MDuration)JSONTools.ReadCompatibleObject(context, typeof(MDuration));
					return true;
				case "isRepeatable":
					IsRepeatable = JSONTools.ReadMandatoryBoolInElement(context);
					return true;
				case "maxRepetitions":
					MaxRepetitions = JSONTools.ReadOptionalIntInElement(context);
					return true;
				case "graph":
					context.JsonTextReader.Read();
					Graph = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "labels":
					ListTools<MLocalizedLabel>.ReadListInJsonElement(Labels, context, "label", typeof(MLocalizedLabel));
					return true;
				case "descriptions":
					ListTools<MLocalizedDescription>.ReadListInJsonElement(Descriptions, context, "description", typeof(MLocalizedDescription));
					return true;
				case "type":
					Type = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				case "isStart":
					IsStart = JSONTools.ReadMandatoryBoolInElement(context);
					return true;
				case "joinType":
					JoinType = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				case "guard":
					Guard = JSONTools.ReadOptionalStringInElement(context);
					return true;
				case "layoutInfo":
					context.JsonTextReader.Read();
					LayoutInfo = (MWFLayoutInfo)JSONTools.ReadCompatibleObject(context, typeof(MWFLayoutInfo));
					return true;
				case "exitScript":
					ExitScript = JSONTools.ReadOptionalStringInElement(context);
					return true;
			}
			return false;
		}
	}
}
