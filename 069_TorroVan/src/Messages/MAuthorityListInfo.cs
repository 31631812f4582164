/*
 * Extends the create-time data of an authority list with a State record. Every copy, reset, read
 * and write step runs the base class first and then handles State. Reading asks the base first and
 * checks for "state" only when the base does not recognise the name, so a name the base handles
 * never reaches this class. Writing emits the base members first and State last, but reading does
 * not depend on that order.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
	///<summary>
	/// Information class on how an authority list is defined
	/// It contains also state information.
	///</summary>
	[Serializable]
	public class MAuthorityListInfo : MAuthorityListCreateData
	{
		#region Specific members

		///<summary>
		/// State information of the list.
		///</summary>
		public MState State;

		#endregion


		#region Constructors

		public MAuthorityListInfo()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// The base copies its own members. State is rebuilt through a constructor of its runtime
		/// type that takes the source State, or is left null.
		/// </summary>
		public MAuthorityListInfo(MAuthorityListInfo toCopy) : base(toCopy)
		{
			State = (toCopy.State != null) ? (MState)Activator.CreateInstance(toCopy.State.GetType(), new object[]{toCopy.State}) : null;
		}

		/// <summary>
		/// The base reset runs first. This class's own step has no body, so State is not changed.
		/// </summary>
		public override void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}
		private void InitializeSpecificFields()
		{
		}

		#endregion


		#region Accessors

		#endregion


		#region Xml read/write

		/// <summary>
		/// Uses the same child walk as the sibling messages: it returns at once on an empty element
		/// and stops at this element's end tag. Each child is dispatched through the overridden
		/// ReadFromXMLElem.
		/// </summary>
		public override void ReadFromXML(DeserializationContext context)
		{
			int startDepth = context.XmlTextReader.Depth + 1;
			if (context.XmlTextReader.IsEmptyElement)
			{
				
				return;
			}

			while (true)
			{
				context.XmlTextReader.Read();

				if (context.XmlTextReader.Depth == startDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if ( ! ReadFromXMLElem(context))
					{
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					context.ErrorBag.PopContext();
					continue;
				}

				if (context.XmlTextReader.Depth < startDepth)
				{
					break;
				}
			}
		}

		/// <summary>
		/// Returns true when either the base or the "state" case consumed the tag.
		/// </summary>
		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			if (base.ReadFromXMLElem(context))
				return true;
			switch (context.XmlTextReader.Name)
			{
				case "state":
					State = (MState)XMLTools.ReadCompatibleObject(context, typeof (MState));
					return true;
				default:
					return false;
			}
		}

		/// <summary>
		/// The default element name is this class's name. sdstype is added only when a non-null
		/// defaultType differs from the runtime type.
		/// </summary>
		public override void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MAuthorityListInfo");
			}

			if (defaultType != null && ! defaultType.Equals(this.GetType()))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}
			WriteToXMLElem(context);
			
			context.XmlTextWriter.WriteEndElement();
		}

		protected override void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
			XMLTools.WriteMessageInElement(State, context, "state", typeof(MState));
		}

		#endregion


		#region Json read/write

		/// <summary>
		/// Nameless object variant, used where the caller supplies the position, such as inside an
		/// array.
		/// </summary>
		public override void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();

			if (defaultType != null && ! defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();
		}

		public override void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MAuthorityListInfo");
			}
			context.JsonTextWriter.WriteStartObject();

			if (defaultType != null && ! defaultType.Equals(this.GetType()))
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
			JSONTools.WriteMessageInElement(State, context, "state", typeof(MState));
		}

		/// <summary>
		/// Reads until this object's closing brace. Unknown property values are skipped, and the
		/// loop advances one token after each property.
		/// </summary>
		public override void ReadFromJSON(DeserializationContext context)
		{
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					if ( ! ReadFromJSONElem(context))
					{
						context.JsonTextReader.Skip();
					}
				}
				context.JsonTextReader.Read();
			}
		}

		/// <summary>
		/// Returns false for names that neither the base nor "state" knows, which makes
		/// ReadFromJSON skip the value.
		/// </summary>
		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context))
				return true;
			switch (context.JsonTextReader.Value.ToString())
			{
				case "state":
					// Steps from the property name onto its value.
					context.JsonTextReader.Read();
					State = (MState)JSONTools.ReadCompatibleObject(context, typeof (MState));
					return true;
				default:
					return false;
			}
		}

		#endregion
	}
}
