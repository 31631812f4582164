/*
 * Adds one optional code to the workflow-graph message and carries it through copying, XML and
 * JSON. Each per-element read and write hands the inherited fields to the base class first and
 * then handles the "code" entry. On output, "code" therefore comes after all inherited entries. On
 * input, a name is tested against "code" only when the base class does not recognise it. The
 * public entry points follow the same steps as the base class but use MWFGraphCreateData as the
 * default root name.
 */
using System;
using System.Linq;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
	[Serializable]
	public class MWFGraphCreateData : MWFGraphData
	{
		public MCode Code;	// opt


		#region Constructor
		public MWFGraphCreateData()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// The base copy runs first. The code is rebuilt by calling a constructor of its runtime
		/// type that takes the source object, so a derived code keeps its concrete type, and a null
		/// code stays null.
		/// </summary>
		public MWFGraphCreateData(MWFGraphCreateData toCopy) : base(toCopy)
		{
			if (toCopy.Code != null)
			{
				Code = (MCode)Activator.CreateInstance(toCopy.Code.GetType(), new object[] { toCopy.Code });
			}
		}
		#endregion

		#region Initialization
		public override void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}
		private void InitializeSpecificFields()
		{
			// nothing to do
		}
		#endregion

		#region XML parsing

		public override void ReadFromXML(DeserializationContext context)
		{
			// Children sit one level deeper than this element: for an element at depth 2 they are
			// at depth 3, and its closing tag at depth 2 ends the loop.
			int rootDepth = context.XmlTextReader.Depth + 1;

			// Check for empty element
			if (context.XmlTextReader.IsEmptyElement) { return; }

			// Read element sub-element by sub-element
			while (true)
			{
				context.XmlTextReader.Read();

				if (context.XmlTextReader.Depth == rootDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);

					// Will handle all child class sub elements
					bool elementFound = ReadFromXMLElem(context);

					if (!elementFound)
					{
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}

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
			// Inherited names are tried first, so this switch only sees names the base class
			// turned down.
			if (base.ReadFromXMLElem(context)) { return true;}

			switch(context.XmlTextReader.Name)
			{
				case "code":
					Code = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				default:
					return false;
			}
		}

		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride == null)
			{
				context.XmlTextWriter.WriteStartElement("MWFGraphCreateData");
			}
			else
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			if (defaultType != null && !defaultType.Equals(GetType()))
			{
				// The type name is written only when the caller declared another type, e.g. an
				// instance of this class written with typeof(MWFGraphData) gets
				// sdstype="MWFGraphCreateData".
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			}
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected override void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
			
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
		}
		#endregion

		#region Json parsing
		/// <summary>
		/// Writes an unnamed object, as used for array items; the next overload writes a property
		/// name first and so is only valid inside an open object.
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
			if (rootTagOverride == null)
			{
				context.JsonTextWriter.WritePropertyName("MWFGraphCreateData");
			}
			else
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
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
			
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
		}

		public override void ReadFromJSON(DeserializationContext context)
		{
			while(context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					bool elementFound = ReadFromJSONElem(context);

					if (!elementFound) { context.JsonTextReader.Skip(); }
				}
				context.JsonTextReader.Read();
			}
		}

		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context)){ return true; }

			string value = context.JsonTextReader.Value.ToString();
			switch(value)
			{
				case "code":
					// Steps from the property name onto its value before the value is parsed.
					context.JsonTextReader.Read();
					Code = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				default:
					return false;
			}
		}
		#endregion
	}
}
