/*
 * Extends the workflow node with a list of actions and an arcForFailure code, and reads and writes
 * them after the base node fields in both XML and JSON. Its read loops and write wrappers follow
 * the base pattern under the root name MWFNodeAction. Its per-field methods defer to the base
 * first and only then handle the two added names.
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
	public  class MWFNodeAction : MWFNode
	{
		public IList<MAction> Actions = new List<MAction>();
		public MCode ArcForFailure;

		public MWFNodeAction () : base()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// The base copy constructor copies the inherited fields. Here a new Actions list takes the
		/// same items, and ArcForFailure is rebuilt through a constructor of its runtime type.
		/// </summary>
		public MWFNodeAction (MWFNodeAction toCopy) : base(toCopy)
		{
			Actions = new List<MAction>(toCopy.Actions);
			ArcForFailure = toCopy.ArcForFailure != null ? (MCode)Activator.CreateInstance(toCopy.ArcForFailure.GetType(), toCopy.ArcForFailure) : null;
		}

		/// <summary>
		/// Base setup runs first, then this class's, keeping base-to-derived order.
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
		/// Same child-element loop as the base. Dispatch goes through the override below, so both
		/// base and added tags are recognised.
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
		/// Base names are tried first, so a base tag always fills the base field. Only names the
		/// base rejects reach actions and arcForFailure; any other name returns false, and
		/// ReadFromXML then adds a warning.
		/// </summary>
		protected override Boolean ReadFromXMLElem(DeserializationContext context)
		{
			if (base.ReadFromXMLElem(context)) return true;
			switch (context.XmlTextReader.Name)
			{
				case "actions":
					ListTools<MAction>.ReadListInElement(Actions, context, "action", typeof(MAction));
					return true;
				case "arcForFailure":
					ArcForFailure = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
			}
			return false;
		}

		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MWFNodeAction");
			// With defaultType MWFNode this writes sdstype="MWFNodeAction"; with defaultType
			// MWFNodeAction no attribute is written.
			if (defaultType != null && !defaultType.Equals(GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// Base elements come first, then the actions wrapper, written even when empty, with each
		/// item as an action element, and last arcForFailure.
		/// </summary>
		protected override void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
			context.XmlTextWriter.WriteStartElement("actions");
			foreach (var listItem in Actions)
				listItem.WriteToXML(context, "action", typeof(MAction));
			context.XmlTextWriter.WriteEndElement();
			XMLTools.WriteMessageInElement(ArcForFailure, context, "arcForFailure", typeof(MCode));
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

		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MWFNodeAction");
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
		/// Same order as the XML form: base properties, then an actions array, then arcForFailure.
		/// </summary>
		protected override void WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);
			context.JsonTextWriter.WritePropertyName("actions");
			context.JsonTextWriter.WriteStartArray();
			foreach (var listItem in Actions)
				listItem.WriteToJSON(context, typeof(MAction));
			context.JsonTextWriter.WriteEndArray();
			JSONTools.WriteMessageInElement(ArcForFailure, context, "arcForFailure", typeof(MCode));
		}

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
		/// Falls back in the same way as the XML reader. For arcForFailure the reader is moved onto
		/// the value before it is read as an object, while the actions list helper starts on the
		/// property name.
		/// </summary>
		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context)) return true;
			switch (context.JsonTextReader.Value.ToString())
			{
				case "actions":
					ListTools<MAction>.ReadListInJsonElement(Actions, context, "action", typeof(MAction));
					return true;
				case "arcForFailure":
					context.JsonTextReader.Read();
					ArcForFailure = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
			}
			return false;
		}
	}
}
