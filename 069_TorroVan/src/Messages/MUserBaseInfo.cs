/*
 * Holds a code, a state and a creation date and reads and writes them as XML and JSON. Each reader
 * loop walks the children of the current element or object and passes every name to a virtual
 * per-field dispatcher, which returns false for names it does not know so that a subclass can add
 * names. Each writer opens the element or object, tags the runtime type when it differs from the
 * declared one, and lets the per-field writer emit the contents.
 */
using System;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using System.Xml;

namespace TorroVan.Messages
{
	[System.Serializable]
	public class MUserBaseInfo : IMessage
	{
		public MCode Code;
		public MState State;
		public DateTime CreationDate;

		public MUserBaseInfo()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// Clones Code and State through their runtime type's constructor that accepts the source,
		/// so a subclass instance stays a subclass. Null fields stay null. Activator throws if that
		/// type has no such public constructor.
		/// </summary>
		public MUserBaseInfo(MUserBaseInfo toCopy)
		{
			Code = (toCopy.Code  != null) ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null;
			State = (toCopy.State  != null) ? (MState)Activator.CreateInstance(toCopy.State.GetType(), toCopy.State) : null;
			CreationDate = toCopy.CreationDate;
		}

		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}

		/// <summary>
		/// Example: a start tag at depth 2 gives childDepth 3. Each element at depth 3 is
		/// dispatched, deeper nodes are passed over, and the end tag at depth 2 ends the loop with
		/// the reader on it.
		/// </summary>
		public virtual void ReadFromXML(DeserializationContext context)
		{
			// Read all children in this element
			int childDepth = context.XmlTextReader.Depth + 1;
			// A self-closing element has no end tag, so the loop would otherwise read into the
			// nodes that follow.
			if (context.XmlTextReader.IsEmptyElement) return;
			
			while (true)
			{
				context.XmlTextReader.Read();
				// If we found a child node
				if (context.XmlTextReader.Depth == childDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!ReadFromXMLElem(context))
					{
						// An unknown child only adds a warning. Its inner nodes are deeper than
						// childDepth, so the loop skips them.
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < childDepth)
				{
					break;
				}
			}
		}

		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			switch (context.XmlTextReader.Name)
			{
				case "code":
					Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "state":
					State = (MState)XMLTools.ReadCompatibleObject(context, typeof(MState));
					return true;
				case "creationDate":
					CreationDate = XMLTools.ReadMandatoryDateTimeInElement(context);
					return true;
			}
			return false;
		}

		/// <summary>
		/// rootTagOverride replaces the default element name. The type attribute is written only
		/// when defaultType is given and differs from the runtime type, and it holds the short
		/// class name without a namespace.
		/// </summary>
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MUserBaseInfo");
			}

			if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}

			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
			XMLTools.WriteMessageInElement(State, context, "state", typeof(MState));
			XMLTools.WriteMandatoryDateTimeInElement(CreationDate, context, "creationDate");
		}

		/// <summary>
		/// Writes an unnamed object, as an array item needs. The other overload writes a named
		/// property.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, Type defaultType )
		{
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MUserBaseInfo");
			}
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
			JSONTools.WriteMessageInElement(State, context, "state", typeof(MState));
			JSONTools.WriteMandatoryDateTimeInElement(CreationDate, context, "creationDate");
		}
		/// <summary>
		/// Every pass ends with Read, so each dispatcher must leave the reader on the last token of
		/// the value it consumed. The loop ends on this object's EndObject.
		/// </summary>
		public virtual void ReadFromJSON(DeserializationContext context)
		{
			// go inside
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				// Skip on a property name consumes that property's whole value, so nested tokens
				// cannot end the loop early.
				if ((context.JsonTextReader.TokenType == JsonToken.PropertyName) && (!ReadFromJSONElem(context)))
				{
					// if we get here, then the current element was not processed
					context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}

		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			switch (context.JsonTextReader.Value.ToString())
			{
				case "code": 
					// Steps onto the value before reading the object. creationDate is instead read
					// while the reader is still on the name.
					context.JsonTextReader.Read();
					Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "state": 
					context.JsonTextReader.Read();
					State = (MState)JSONTools.ReadCompatibleObject(context, typeof(MState));
					return true;
				case "creationDate": 
					CreationDate = JSONTools.ReadMandatoryDateTimeInElement(context);
					return true;
			}
			return false;
		}
	}
}
