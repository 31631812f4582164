/*
 * Extends the task record with a list of dispatching items and carries it through the same XML and
 * JSON paths. Each Elem override defers to MWFTask first, so the parent reads and writes the base
 * fields and only the dispatchings list is handled here. The public entry points are overridden so
 * that MWFTaskDispatch becomes the default tag and property name.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using ZalmeZa.Tools;

using TorroVan.LowLevel;

namespace TorroVan.Messages
{
	[Serializable()]

	public class MWFTaskDispatch : MWFTask
	{
		/// <summary>
		/// Starts empty and must stay non-null. Items are written through their own methods, so
		/// none may be null.
		/// </summary>
		public
		IList<MWFTaskDispatchingItem> Dispatchings = new List<MWFTaskDispatchingItem>();

		// Default constructor
		public MWFTaskDispatch()
		{
			// MWFTask's constructor has already run its own hook; this runs the derived one.
			InitializeSpecificFields();
		}
		// Copy constructor
		public MWFTaskDispatch(MWFTaskDispatch toCopy)
		: base(toCopy)
		{
			// After base(toCopy) clones the task fields, this list becomes a new List that holds
			// the same item objects as the source, not clones.
			Dispatchings = new List<MWFTaskDispatchingItem>(toCopy.Dispatchings);
		}

		public override void Initialize()
		{
			// Base hook first, then this class's hook, matching the order the constructors use.
			base.Initialize();
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}

		/// <summary>
		/// Uses the same depth-bounded loop as MWFTask.ReadFromXML. Virtual dispatch sends each
		/// child tag to the ReadFromXMLElem override below.
		/// </summary>
		public override void ReadFromXML(DeserializationContext context)
		{
			var inputCurrentDepth = context.XmlTextReader.Depth + 1;
			if (context.XmlTextReader.IsEmptyElement)
				return;
			while (context.XmlTextReader.Read())
			{
				if (context.XmlTextReader.Depth == inputCurrentDepth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
				{
					context.ErrorBag.PushContext( context.XmlTextReader.Name );
					if (!ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < inputCurrentDepth)
					break;
			}
		}

		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			// A name the base class recognises never reaches this switch, so a field added here
			// cannot reuse a base tag name.
			if(base.ReadFromXMLElem(context))
				return true;
			switch(context.XmlTextReader.Name)
			{
				case "dispatchings":
					ListTools<MWFTaskDispatchingItem>.ReadListInElement(this.Dispatchings, context, "dispatching", typeof(MWFTaskDispatchingItem));
					return true;
			}
			return false;
		}


		/// <summary>
		/// Differs from the base version only in the default element name.
		/// </summary>
		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MWFTaskDispatch");

			if (defaultType != null && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);

			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected override void WriteToXMLElem(SerializationContext context)
		{
			// Base fields are written first, so the dispatchings element is always the last child.
			base.WriteToXMLElem(context);
			context.XmlTextWriter.WriteStartElement("dispatchings");
			foreach(var elem in this.Dispatchings)
				elem.WriteToXML(context, "dispatching", typeof(MWFTaskDispatchingItem));
			context.XmlTextWriter.WriteEndElement();
		}


		public override void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Differs from the base version only in the default property name.
		/// </summary>
		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MWFTaskDispatch");
			context.JsonTextWriter.WriteStartObject();

			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}

			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		protected override void WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);
			context.JsonTextWriter.WritePropertyName("dispatchings");
			context.JsonTextWriter.WriteStartArray();
			foreach(var item in this.Dispatchings)
				item.WriteToJSON(context, typeof(MWFTaskDispatchingItem));
			context.JsonTextWriter.WriteEndArray();
		}


		/// <summary>
		/// Same property loop as the base, with unknown names routed through the ReadFromJSONElem
		/// override below.
		/// </summary>
		public override void ReadFromJSON(DeserializationContext context)
		{
			while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
					if (!ReadFromJSONElem(context))
						context.JsonTextReader.Skip();
				context.JsonTextReader.Read();
			}
		}

		/// <summary>
		/// Base property names are tried first, and only dispatchings is added here.
		/// </summary>
		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if(base.ReadFromJSONElem(context))
				return true;
			switch(context.JsonTextReader.Value.ToString())
			{
				case "dispatchings":
					ListTools<MWFTaskDispatchingItem>.ReadListInJsonElement(this.Dispatchings, context, "dispatching", typeof(MWFTaskDispatchingItem));
					return true;
			}
			return false;
		}
	}

} // Namespace TorroVan.Messages
