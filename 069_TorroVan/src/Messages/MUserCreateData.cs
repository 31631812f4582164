/*
 * Extends the update data with a Code field, using the same XML and JSON reader and writer
 * pattern. Every read and write runs the inherited handling first. The dispatchers match "code"
 * only when the base declines it, and the writers emit all base fields before code.
 */
using System;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using System.Xml;

namespace TorroVan.Messages
{
	[System.Serializable]
	public class MUserCreateData : MUserUpdateData
	{

		public MCode Code;
		/// <summary>
		/// base() runs the inherited initializers before this class's own. Each class calls its own
		/// private InitializeSpecificFields, because private methods are not overridden.
		/// </summary>
		public MUserCreateData() : base()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// The base copy constructor copies the inherited fields. Code is cloned through its
		/// runtime type's constructor, or left null.
		/// </summary>
		public MUserCreateData(MUserCreateData toCopy) : base(toCopy)
		{
			Code = (toCopy.Code  != null) ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null;
		}

		/// <summary>
		/// Chains to the base first, so inherited setup always comes before this class's setup.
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
		/// Uses the same depth walk as the base. Dispatch goes through the overridden
		/// ReadFromXMLElem, so both inherited and own tag names are recognised.
		/// </summary>
		public override void ReadFromXML(DeserializationContext context)
		{
			// Read all children in this element
			int childDepth = context.XmlTextReader.Depth + 1;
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

		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			// The base chain gets first claim on every tag name. If it handles "code", the case
			// below is never reached for that name.
			if (base.ReadFromXMLElem(context)) return true;

			switch (context.XmlTextReader.Name)
			{
				case "code":
					Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
			}
			return false;
		}

		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MUserCreateData");
			}

			// Example: written where defaultType is MUserUpdateData, this instance adds
			// sdstype="MUserCreateData".
			if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}

			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected override void WriteToXMLElem(SerializationContext context)
		{
			// Base fields are written first, so the code element follows every inherited element.
			base.WriteToXMLElem(context);
			XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
		}

		public override void WriteToJSON(SerializationContext context, Type defaultType )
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

		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MUserCreateData");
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

		protected override void WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);
			JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
		}
		public override void ReadFromJSON(DeserializationContext context)
		{
			// go inside
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if ((context.JsonTextReader.TokenType == JsonToken.PropertyName) && (!ReadFromJSONElem(context)))
				{
					// if we get here, then the current element was not processed
					context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}

		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			// Base properties are tried first. Only a name the base leaves unclaimed reaches the
			// Code case, which steps onto the value before reading it.
			if (base.ReadFromJSONElem(context)) return true;
			switch (context.JsonTextReader.Value.ToString())
			{
				case "code": 
					context.JsonTextReader.Read();
					Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
			}
			return false;
		}
	}
}
