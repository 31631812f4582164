/*
 * Root of the search filter hierarchy: it carries no fields and supplies the XML and JSON read and
 * write skeleton that subclasses fill by overriding the per-element hooks. Its ReadFromXMLElem and
 * ReadFromJSONElem recognise no names, so each subclass falls through to its own switch after
 * calling them. computeSimplifiedCopy returns null here. Because the group filter drops any child
 * whose simplified copy is null, a plain base instance, or a subclass that does not override this
 * method, disappears from a simplified group.
 */
using System;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
	#pragma warning disable 1591

	[System.SerializableAttribute()]
	public class MDCObjectSearchFilterBase : IMessage
	{	
		public MDCObjectSearchFilterBase()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// No fields exist at this level, so nothing is copied; derived copy constructors still
		/// reach it through base(toCopy).
		/// </summary>
		public MDCObjectSearchFilterBase(MDCObjectSearchFilterBase toCopy)
		{
		}

		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}


		//
		// XML methods
		//


		public virtual void ReadFromXML (DeserializationContext context)
		{
			// Depth-based walk shared by every class here: children are read at entry depth plus
			// one, and the walk ends at the first node above that depth.
			int wholeMessageLevel = context.XmlTextReader.Depth+1;

			// if no content, return
			if (context.XmlTextReader.IsEmptyElement == true)
				return;

			while(true) // should end through return or break
			{
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == wholeMessageLevel && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element) 
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (ReadFromXMLElem(context) == false)
					{
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					context.ErrorBag.PopContext();
				}
				else
				{
					if (context.XmlTextReader.Depth < wholeMessageLevel) // we have left the current tag
						break;
				}
			}
		}

		/// <summary>
		/// Empty switch: no element name belongs to this level, so the result is always false, and
		/// a child no subclass claims is logged as an unknown tag.
		/// </summary>
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			switch(context.XmlTextReader.Name)
			{
			}
			return false;
		}

		public virtual void WriteToXML (SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MDCObjectSearchFilterBase");
			// e.g. a group written with defaultType MDCObjectSearchFilterBase gets
			// sdstype="MDCObjectSearchFilterGroup", which is how list entries typed as the base
			// carry their concrete class name.
			if (defaultType != null && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected virtual void WriteToXMLElem(SerializationContext context)
		{
		}

		//
		// Json methods
		//

		public virtual void WriteToJSON(SerializationContext context, System.Type defaultType)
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

		public virtual void WriteToJSON (SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (rootTagOverride != null) // in case we need to override the class name as it is known
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MDCObjectSearchFilterBase");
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
		/// Writes nothing, so a bare base filter becomes an empty object, plus the sdstype property
		/// when the expected type differs.
		/// </summary>
		protected virtual void WriteToJSONElem(SerializationContext context)
		{
		}

		public virtual void ReadFromJSON (DeserializationContext context)
		{
			while(context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject) // check for end of current object
			{
				if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
				{
					if (ReadFromJSONElem(context) == false)
						context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}

		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			switch(context.JsonTextReader.Value.ToString())
			{
			}
			return false;
		}
		/// <summary>
		/// Null marks a filter with no content; MDCObjectSearchFilterGroup discards null results
		/// when it simplifies its children.
		/// </summary>
		public virtual MDCObjectSearchFilterBase computeSimplifiedCopy()
		{
			return null;
		}
	}

	#pragma warning restore 1591
}
