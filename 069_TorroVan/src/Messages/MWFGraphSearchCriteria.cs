/*
 * Carries the filters and sort-column codes for a graph search: the settings inherited from
 * MSearchCriteria plus text, version, language, flag and MCode filters. It converts them to and
 * from XML and JSON with the same entry-point and Elem structure as the other message classes.
 * Nullable and reference fields go through the Optional or message helpers, which receive null for
 * an unset filter. ObjectTypes is always written as a list, even when empty. The copy constructor
 * gives the copy its own MCode objects for the single-code filters, but the entries of ObjectTypes
 * stay shared with the source.
 */
using System;
using System.Collections.Generic;
using System.Xml;

using ZalmeZa.Tools;
using TorroVan.LowLevel;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	/// <summary>
	/// Every filter field starts as null, except ObjectTypes, which starts as an empty list.
	/// Initialize and InitializeSpecificFields change none of these fields.
	/// </summary>
	[Serializable]
	/// <summary>
	/// Criteria for a MWFGraph search - in the SearchCriteria* framework
	/// </summary>
	public class MWFGraphSearchCriteria : MSearchCriteria
	{

        /// <summary>
        /// Sort-column codes are short upper-case strings rather than field names; for example, the
        /// creation date column is CRDATE.
        /// </summary>
        public const String SORTING_SORTCOLUMN_CODE = "CODE";
        public const String SORTING_SORTCOLUMN_LABEL = "LABEL";
        public const String SORTING_SORTCOLUMN_DESCRIPTION = "DESCRIPTION";
        public const String SORTING_SORTCOLUMN_CREATION_DATE = "CRDATE";
        public const String SORTING_SORTCOLUMN_VERSION = "VERSION";

        /// <summary>
        /// new marks this as hiding an inherited member of the same name. Code that holds the
        /// object as MSearchCriteria therefore sees the base member, and only code typed as
        /// MWFGraphSearchCriteria sees these five codes. Because it is an instance field, each
        /// object builds its own array.
        /// </summary>
        public new string[] ALL_SORTING_SORTCOLUMN =
        {
            SORTING_SORTCOLUMN_CODE,
            SORTING_SORTCOLUMN_LABEL,
            SORTING_SORTCOLUMN_DESCRIPTION,
            SORTING_SORTCOLUMN_CREATION_DATE,
            SORTING_SORTCOLUMN_VERSION
        };

		public String NameContaining;

		public String LabelContaining;

		public String DescriptionContaining;

		public String Name;

		/// <summary>
		/// Int32? lets an unset version be told apart from version 0. Both formats read and write
		/// it through the Optional int helpers.
		/// </summary>
		public Int32? Version;

		public String Language;

		public MCode NodesContaining;

		public MCode ArcsContaining;

		public MCode ObjectType;

		/// <summary>
		/// It starts as an empty list rather than null because WriteToXMLElem and WriteToJSONElem
		/// enumerate it without a null check, and both readers hand this same instance to
		/// ListTools.
		/// </summary>
		public IList<MCode> ObjectTypes = new List<MCode>();

		/// <summary>
		/// Boolean? has three states: true, false and null. Only null stands for a flag that was
		/// never set or read; ObjectMandatory below works the same way.
		/// </summary>
		public Boolean? UniqueForObject;

		public MCode CanBeStartedBy;

		public MCode SupervisedBy;

		public Boolean? ObjectMandatory;


		#region constructors

		/// <summary>
		/// Default constructor
		/// </summary>
		public MWFGraphSearchCriteria() : base()
		{
			InitializeSpecificFields();
		}


		/// <summary>
		/// Copy constructor
		/// </summary>
		public MWFGraphSearchCriteria(MWFGraphSearchCriteria toCopy) : base(toCopy)
		{
			// Strings are immutable and nullable values are copied by value, so plain assignment
			// is enough for these fields.
			NameContaining = toCopy.NameContaining;
			LabelContaining = toCopy.LabelContaining;
			DescriptionContaining = toCopy.DescriptionContaining;
			Name = toCopy.Name;
			Version = toCopy.Version;
			Language = toCopy.Language;
			// Each single MCode filter is cloned through the constructor of its runtime type, so
			// MCode subclasses survive the copy. A null filter stays null.
			if (toCopy.NodesContaining != null) NodesContaining = (MCode)Activator.CreateInstance(toCopy.NodesContaining.GetType(), toCopy.NodesContaining);
			if (toCopy.ArcsContaining != null) ArcsContaining = (MCode)Activator.CreateInstance(toCopy.ArcsContaining.GetType(), toCopy.ArcsContaining);
			if (toCopy.ObjectType != null) ObjectType = (MCode)Activator.CreateInstance(toCopy.ObjectType.GetType(), toCopy.ObjectType);
			// Only the list itself is new. Its MCode entries are the same objects as in toCopy, so
			// editing an entry shows in both copies, while adding or removing entries does not.
			// toCopy.ObjectTypes must not be null, because the List constructor throws
			// ArgumentNullException on null.
			ObjectTypes = new List<MCode>(toCopy.ObjectTypes);
			UniqueForObject = toCopy.UniqueForObject;
			if (toCopy.CanBeStartedBy != null) CanBeStartedBy = (MCode)Activator.CreateInstance(toCopy.CanBeStartedBy.GetType(), toCopy.CanBeStartedBy);
			if (toCopy.SupervisedBy != null) SupervisedBy = (MCode)Activator.CreateInstance(toCopy.SupervisedBy.GetType(), toCopy.SupervisedBy);
			ObjectMandatory = toCopy.ObjectMandatory;
		}

		#endregion //constructors



		#region initialisation methods


		/// <summary>
		/// Initialization of all datamembers of the class
		/// </summary>
		public override void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}


		private void InitializeSpecificFields()
		{
			
		}

		#endregion //methods



		#region XML de-serialization


        public override void ReadFromXML(DeserializationContext context)
        {
            // The objectType items inside an objectTypes child lie deeper than curDepth. This loop
            // therefore never dispatches them as the top-level ObjectType filter.
            int curDepth = context.XmlTextReader.Depth + 1;
            if (context.XmlTextReader.IsEmptyElement)
                return;	//no data to read 
            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == curDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    context.ErrorBag.PopContext();
                }
                else
                    if (context.XmlTextReader.Depth < curDepth)
                        break;
            }
        }

		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			if (base.ReadFromXMLElem(context))
				return true;
			// objectType has two meanings here. As a direct child it is the single ObjectType
			// filter; inside objectTypes it is the tag of each list item, read by ListTools and
			// not by this switch.
			switch (context.XmlTextReader.Name) {				
				case "nameContaining":
					NameContaining = XMLTools.ReadOptionalStringInElement(context);
					return true;
				case "labelContaining":
					LabelContaining = XMLTools.ReadOptionalStringInElement(context);
					return true;
				case "descriptionContaining":
					DescriptionContaining = XMLTools.ReadOptionalStringInElement(context);
					return true;
				case "name":
					Name = XMLTools.ReadOptionalStringInElement(context);
					return true;
				case "version":
					Version = XMLTools.ReadOptionalIntInElement(context);
					return true;
				case "language":
					Language = XMLTools.ReadOptionalStringInElement(context);
					return true;
				case "nodesContaining":
					NodesContaining = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "arcsContaining":
					ArcsContaining = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "objectType":
					ObjectType = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "objectTypes":
					// ListTools is given the existing ObjectTypes instance and the item tag
					// objectType, with MCode as the expected item type; no new list is assigned.
					ListTools<MCode>.ReadListInElement(ObjectTypes, context, "objectType", typeof(MCode));
					return true;
				case "uniqueForObject":
					UniqueForObject = XMLTools.ReadOptionalBoolInElement(context);
					return true;
				case "canBeStartedBy":
					CanBeStartedBy = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "supervisedBy":
					SupervisedBy = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "objectMandatory":
					ObjectMandatory = XMLTools.ReadOptionalBoolInElement(context);
					return true;
				default:
					return false;
			}
		}

		#endregion //XML de-serialization

		#region XML serialization

		/// <summary>
		/// A null rootTagOverride falls back to the class name, and sdstype is written only when
		/// defaultType is given and differs from the runtime type.
		/// </summary>
		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			// Start tag
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MWFGraphSearchCriteria");

			// Add "sdstype" attribute if type of instance is different from the default known type
			if (defaultType != null && !defaultType.Equals(GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

			// Write all elements
			WriteToXMLElem(context);
			// End tag
			context.XmlTextWriter.WriteEndElement();
		}

		protected override void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);

			XMLTools.WriteOptionalStringInElement(NameContaining, context,"nameContaining");
			XMLTools.WriteOptionalStringInElement(LabelContaining, context,"labelContaining");
			XMLTools.WriteOptionalStringInElement(DescriptionContaining, context,"descriptionContaining");
			XMLTools.WriteOptionalStringInElement(Name, context,"name");
			XMLTools.WriteOptionalIntInElement(Version, context,"version");
			XMLTools.WriteOptionalStringInElement(Language, context,"language");
			XMLTools.WriteMessageInElement(NodesContaining, context, "nodesContaining", typeof(MCode));
			XMLTools.WriteMessageInElement(ArcsContaining, context, "arcsContaining", typeof(MCode));
			XMLTools.WriteMessageInElement(ObjectType, context, "objectType", typeof(MCode));
			// The objectTypes wrapper is always written, so an empty list still yields an empty
			// objectTypes element. Each entry is written with MCode as its default type, so an
			// entry of an MCode subclass carries sdstype. Entries must be non-null, because
			// WriteToXML is called on each one.
			context.XmlTextWriter.WriteStartElement("objectTypes");
			foreach(MCode cur in ObjectTypes)
				cur.WriteToXML(context, "objectType", typeof(MCode));
			context.XmlTextWriter.WriteEndElement();
			XMLTools.WriteOptionalBoolInElement(UniqueForObject, context,"uniqueForObject");
			XMLTools.WriteMessageInElement(CanBeStartedBy, context, "canBeStartedBy", typeof(MCode));
			XMLTools.WriteMessageInElement(SupervisedBy, context, "supervisedBy", typeof(MCode));
			XMLTools.WriteOptionalBoolInElement(ObjectMandatory, context,"objectMandatory");
		}

    	#endregion //XML serialization
        

		#region JSON serialization

		public override void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();

			// Add "sdstype" attribute if type of instance is different from the default known type
			if (defaultType != null && !defaultType.Equals(GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}

			// Write all elements
			WriteToJSONElem(context);
			// End tag
			context.JsonTextWriter.WriteEndObject();
		}

		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			// Start tag
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MWFGraphSearchCriteria");

			context.JsonTextWriter.WriteStartObject();

			// Add "sdstype" attribute if type of instance is different from the default known type
			if (defaultType != null && !defaultType.Equals(GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}

			// Write all elements
			WriteToJSONElem(context);
			// End tag
			context.JsonTextWriter.WriteEndObject();
		}

		protected override void WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);

			JSONTools.WriteOptionalStringInElement(NameContaining, context,"nameContaining");
			JSONTools.WriteOptionalStringInElement(LabelContaining, context,"labelContaining");
			JSONTools.WriteOptionalStringInElement(DescriptionContaining, context,"descriptionContaining");
			JSONTools.WriteOptionalStringInElement(Name, context,"name");
			JSONTools.WriteOptionalIntInElement(Version, context,"version");
			JSONTools.WriteOptionalStringInElement(Language, context,"language");
			JSONTools.WriteMessageInElement(NodesContaining, context, "nodesContaining", typeof(MCode));
			JSONTools.WriteMessageInElement(ArcsContaining, context, "arcsContaining", typeof(MCode));
			JSONTools.WriteMessageInElement(ObjectType, context, "objectType", typeof(MCode));
			// In JSON the list becomes a named array, and an empty list gives objectTypes: [].
			// Items use the WriteToJSON overload without a root name, because array elements
			// cannot carry property names.
			context.JsonTextWriter.WritePropertyName("objectTypes"); 
			context.JsonTextWriter.WriteStartArray(); 
			foreach(MCode cur in ObjectTypes)
				cur.WriteToJSON(context, typeof(MCode));
			context.JsonTextWriter.WriteEndArray(); 
			JSONTools.WriteOptionalBoolInElement(UniqueForObject, context,"uniqueForObject");
			JSONTools.WriteMessageInElement(CanBeStartedBy, context, "canBeStartedBy", typeof(MCode));
			JSONTools.WriteMessageInElement(SupervisedBy, context, "supervisedBy", typeof(MCode));
			JSONTools.WriteOptionalBoolInElement(ObjectMandatory, context,"objectMandatory");
		}

		#endregion //JSON serialization

		#region JSON de-serialization

		public override void ReadFromJSON(DeserializationContext context)
		{
			// An unknown property, such as a misspelled filter name, is skipped with its value and
			// leaves every field unchanged. A filter that is absent from the input also keeps its
			// current value.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if ((context.JsonTextReader.TokenType == JsonToken.PropertyName) &&
					(!ReadFromJSONElem(context)))
						context.JsonTextReader.Skip();

				context.JsonTextReader.Read(); //read next element
			}
		}

		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context))
				return true;
			// Filters that hold an MCode step once with Read onto the value before
			// ReadCompatibleObject. Strings, ints, bools and the objectTypes list go to their
			// helpers while the reader is still on the property name.
			switch (context.JsonTextReader.Value.ToString()) {				
				case "nameContaining":
					NameContaining = JSONTools.ReadOptionalStringInElement(context);
					return true;
				case "labelContaining":
					LabelContaining = JSONTools.ReadOptionalStringInElement(context);
					return true;
				case "descriptionContaining":
					DescriptionContaining = JSONTools.ReadOptionalStringInElement(context);
					return true;
				case "name":
					Name = JSONTools.ReadOptionalStringInElement(context);
					return true;
				case "version":
					Version = JSONTools.ReadOptionalIntInElement(context);
					return true;
				case "language":
					Language = JSONTools.ReadOptionalStringInElement(context);
					return true;
				case "nodesContaining":
					context.JsonTextReader.Read();
					NodesContaining = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "arcsContaining":
					context.JsonTextReader.Read();
					ArcsContaining = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "objectType":
					context.JsonTextReader.Read();
					ObjectType = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "objectTypes":
					// The JSON list is read with the same item name, objectType, as the XML list
					// items, and into the same existing ObjectTypes instance.
					ListTools<MCode>.ReadListInJsonElement(ObjectTypes, context, "objectType", typeof(MCode));
					return true;
				case "uniqueForObject":
					UniqueForObject = JSONTools.ReadOptionalBoolInElement(context);
					return true;
				case "canBeStartedBy":
					context.JsonTextReader.Read();
					CanBeStartedBy = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "supervisedBy":
					context.JsonTextReader.Read();
					SupervisedBy = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "objectMandatory":
					ObjectMandatory = JSONTools.ReadOptionalBoolInElement(context);
					return true;
				default:
					return false;
			}
		}
		#endregion //JSON de-serialization
	}	
}
