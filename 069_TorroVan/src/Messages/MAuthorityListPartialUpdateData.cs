/*
 * Describes a partial change to an authority list as three lists on top of the base list data:
 * created entries, updated entries and the codes of deleted entries. Each list is written as a
 * wrapper element or JSON array with one item per entry. In XML the items are named createEntry,
 * updateEntry or deleteEntry, and reading passes the same wrapper and item names to ListTools. The
 * base class handles its own members first on every read and write. The lists start empty through
 * field initializers, so an instance with no changes still writes all three wrappers.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
	///<summary>
	/// Partial update of an authority list: the entries created, updated and deleted.
	/// </summary>
	[Serializable]
	public class MAuthorityListPartialUpdateData : MAuthorityListBaseData
	{
		#region Specific members

		///<summary>
		/// Entries created by the update.
		///</summary>
		public IList<MAuthorityListEntryData> CreatedEntries = new List<MAuthorityListEntryData>();

		///<summary>
		/// Entries updated by the update.
		///</summary>
		public IList<MAuthorityListEntryData> UpdatedEntries = new List<MAuthorityListEntryData>();

		///<summary>
		/// Codes of the entries deleted by the update.
		///</summary>
		public IList<MCode> DeletedEntries = new List<MCode>();

		#endregion


		#region Constructors

		/// <summary>
		/// InitializeSpecificFields is empty, so a new instance has three empty lists.
		/// </summary>
		public MAuthorityListPartialUpdateData()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// Each list is a new List holding the source's items in the same order, and no item is
		/// passed through a copy constructor. Adding to or removing from the copy's lists leaves
		/// the source lists unchanged.
		/// </summary>
		public MAuthorityListPartialUpdateData(MAuthorityListPartialUpdateData toCopy) : base(toCopy)
		{
			CreatedEntries = new List<MAuthorityListEntryData>(toCopy.CreatedEntries);

			UpdatedEntries = new List<MAuthorityListEntryData>(toCopy.UpdatedEntries);

			DeletedEntries = new List<MCode>(toCopy.DeletedEntries);
		}

		/// <summary>
		/// The base reset runs first. This class's own step leaves the three lists as they are.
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
		/// Walks the direct child elements between this element's start and end tags. It returns at
		/// once on an empty element, because an empty tag has no end tag to stop on.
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
		/// The base gets the first chance at each tag. The wrapper names are matched here, and the
		/// item names passed on are the same ones WriteToXMLElem uses for each item.
		/// </summary>
		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			if (base.ReadFromXMLElem(context))
				return true;
			switch (context.XmlTextReader.Name)
			{
				case "createdEntries":
					ListTools<MAuthorityListEntryData>.ReadListInElement(CreatedEntries, context, "createEntry", typeof (MAuthorityListEntryData));
					return true;
				case "updatedEntries":
					ListTools<MAuthorityListEntryData>.ReadListInElement(UpdatedEntries, context, "updateEntry", typeof (MAuthorityListEntryData));
					return true;
				case "deletedEntries":
					ListTools<MCode>.ReadListInElement(DeletedEntries, context, "deleteEntry", typeof (MCode));
					return true;
				default:
					return false;
			}
		}

		public override void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MAuthorityListPartialUpdateData");
			}

			if (defaultType != null && ! defaultType.Equals(this.GetType()))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}
			WriteToXMLElem(context);
			
			context.XmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// Every wrapper is written even when its list is empty; with no created entries this gives
		/// an empty createdEntries element. Each item must be non-null, since its own WriteToXML is
		/// called. Passing the declared type lets an item of a subclass add its sdstype marker.
		/// </summary>
		protected override void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
			context.XmlTextWriter.WriteStartElement("createdEntries");
			foreach (MAuthorityListEntryData  entry in CreatedEntries)
			{
				entry.WriteToXML(context, "createEntry", typeof(MAuthorityListEntryData));
			}
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("updatedEntries");
			foreach (MAuthorityListEntryData  entry in UpdatedEntries)
			{
				entry.WriteToXML(context, "updateEntry", typeof(MAuthorityListEntryData));
			}
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("deletedEntries");
			// DeletedEntries holds codes rather than entries, and each code is written under
			// deleteEntry.
			foreach (MCode  entry in DeletedEntries)
			{
				entry.WriteToXML(context, "deleteEntry", typeof(MCode));
			}
			context.XmlTextWriter.WriteEndElement();
		}

		#endregion


		#region Json read/write

		/// <summary>
		/// Nameless object variant. WriteToJSONElem uses the same form for each list item, because
		/// array elements carry no names.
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
				context.JsonTextWriter.WritePropertyName("MAuthorityListPartialUpdateData");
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

		/// <summary>
		/// Each list becomes a named array that is present even when empty, for example
		/// "deletedEntries": []. Items are written as nameless objects, with the declared type as
		/// the default.
		/// </summary>
		protected override void WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);
			context.JsonTextWriter.WritePropertyName("createdEntries");
			context.JsonTextWriter.WriteStartArray();
			foreach (MAuthorityListEntryData  entry in CreatedEntries)
			{
				entry.WriteToJSON(context, typeof(MAuthorityListEntryData));
			}
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("updatedEntries");
			context.JsonTextWriter.WriteStartArray();
			foreach (MAuthorityListEntryData  entry in UpdatedEntries)
			{
				entry.WriteToJSON(context, typeof(MAuthorityListEntryData));
			}
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("deletedEntries");
			context.JsonTextWriter.WriteStartArray();
			foreach (MCode  entry in DeletedEntries)
			{
				entry.WriteToJSON(context, typeof(MCode));
			}
			context.JsonTextWriter.WriteEndArray();
		}

		/// <summary>
		/// Reads until this object's closing brace. A property known neither to this class nor to
		/// its base has its value skipped, and the loop then moves one token on.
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
		/// The base gets the first chance at each name. The three list names are handled here, and
		/// the item names passed to ListTools are the same as the XML item names.
		/// </summary>
		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context))
				return true;
			switch (context.JsonTextReader.Value.ToString())
			{
				case "createdEntries":
					ListTools<MAuthorityListEntryData>.ReadListInJsonElement(CreatedEntries, context, "createEntry", typeof (MAuthorityListEntryData));
					return true;
				case "updatedEntries":
					ListTools<MAuthorityListEntryData>.ReadListInJsonElement(UpdatedEntries, context, "updateEntry", typeof (MAuthorityListEntryData));
					return true;
				case "deletedEntries":
					ListTools<MCode>.ReadListInJsonElement(DeletedEntries, context, "deleteEntry", typeof (MCode));
					return true;
				default:
					return false;
			}
		}

		#endregion
	}
}
