/*
 * Describes an index model: a category code, two table strings, a script path, a managed flag and
 * an ordered list of field groups. It serializes these to XML and JSON and offers lookups over the
 * groups. The public methods open the element or object and add the optional sdstype marker. The
 * protected Elem methods then read or write each property after the inherited MFormInfo ones, and
 * subclasses extend those Elem methods. The lookup methods scan Groups and their Fields in list
 * order and throw BadAPIUsageServiceException when nothing matches.
 */
using ZalmeZa.Tools;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    [Serializable]
	public class MIndexModelData : MFormInfo
	{
		public MIndexModelData() : base ()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Groups gets a new list that holds the same group objects. Adding or removing groups on
        /// the copy leaves the source list alone, but changes made inside a shared group are seen
        /// by both.
        /// </summary>
        public MIndexModelData(MIndexModelData toCopy) : base(toCopy)
        {
			this.Category = toCopy.Category;
			this.UnivaluedTable = toCopy.UnivaluedTable;
			this.MultivaluedTable = toCopy.MultivaluedTable;
			this.Groups = new List<MIndexModelFieldGroupInfo>(toCopy.Groups);
			this.RelativeScriptPath = toCopy.RelativeScriptPath;
			this.Managed = toCopy.Managed;
			}

		public override void Initialize()
        {
            base.Initialize();
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        public static readonly string CATEGORY_USER = "USR";
        public static readonly string CATEGORY_OBJECT = "OBJ";
        public static readonly string CATEGORY_OBJECT_TYPE = "OTY";
        public static readonly string CATEGORY_FORM = "FOR";
        public static readonly string[] ALL_CATEGORY = { CATEGORY_USER, CATEGORY_OBJECT, CATEGORY_OBJECT_TYPE, CATEGORY_FORM };

        public string Category;
        public string UnivaluedTable;
        public string MultivaluedTable;
        public IList<MIndexModelFieldGroupInfo> Groups = new List<MIndexModelFieldGroupInfo>();
        public string RelativeScriptPath;
        public bool Managed;

        public override void ReadFromXML(DeserializationContext context)
        {
            XmlTextReader reader = context.XmlTextReader;
			// Same depth-bounded loop as in MIndexModelCreateData: only direct child elements are
			// dispatched, and the loop ends at this element's end tag.
			int startingDepth = reader.Depth + 1;

			if (reader.IsEmptyElement)
			{
				return;
			}

			while (true)
			{
				reader.Read();

				if (reader.Depth == startingDepth && reader.NodeType == XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(reader.Name);
					if (!ReadFromXMLElem(context))
					{
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					context.ErrorBag.PopContext();
				}
				else if (reader.Depth < startingDepth)
				{
					break;
				}
			}
		}

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // Inherited MFormInfo tags are tried first, and only tags the base rejects reach the
            // switch.
            if (base.ReadFromXMLElem(context))
            {
                return true;
            }
            else
            {
                switch (context.XmlTextReader.Name)
                {
					case "category":
					{
						// category and univaluedTable use the mandatory readers, while
						// multivaluedTable and relativeScriptPath use the optional ones, matching
						// the writers below.
						this.Category = XMLTools.ReadMandatoryStringInElement(context);
						return true;
					}
					case "univaluedTable":
					{
						this.UnivaluedTable = XMLTools.ReadMandatoryStringInElement(context);
						return true;
					}
					case "multivaluedTable":
					{
						this.MultivaluedTable = XMLTools.ReadOptionalStringInElement(context);
						return true;
					}
					case "groups":
                    {
                        // Reads each "group" child into the existing Groups list, with
                        // MIndexModelFieldGroupInfo as the default type.
                        ListTools<MIndexModelFieldGroupInfo>.ReadListInElement(this.Groups, context, "group", typeof(MIndexModelFieldGroupInfo));
                        return true;
                    }
					case "relativeScriptPath":
					{
						this.RelativeScriptPath = XMLTools.ReadOptionalStringInElement(context);
						return true;
					}
					case "managed":
					{
						this.Managed = XMLTools.ReadMandatoryBoolInElement(context);
						return true;
					}
				}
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
				context.XmlTextWriter.WriteStartElement("MIndexModelData");
			}

			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}

			this.WriteToXMLElem(context);

			context.XmlTextWriter.WriteEndElement();
		}

        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);
		XMLTools.WriteMandatoryStringInElement(this.Category, context, "category");
		XMLTools.WriteMandatoryStringInElement(this.UnivaluedTable, context, "univaluedTable");
		XMLTools.WriteOptionalStringInElement(this.MultivaluedTable, context, "multivaluedTable");
			// Groups go inside a "groups" wrapper, with one "group" element per entry in list
			// order, and an empty list still writes the wrapper. Passing MIndexModelFieldGroupInfo
			// as the default type makes any subclass entry carry sdstype.
			context.XmlTextWriter.WriteStartElement("groups");
			foreach (var current in this.Groups)
			{
				current.WriteToXML(context, "group", typeof(MIndexModelFieldGroupInfo));
			}
			context.XmlTextWriter.WriteEndElement();
			XMLTools.WriteOptionalStringInElement(this.RelativeScriptPath, context, "relativeScriptPath");
			XMLTools.WriteMandatoryBoolInElement(this.Managed, context, "managed");
		}

        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
			context.JsonTextWriter.WriteStartObject();

			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			this.WriteToJSONElem(context);
				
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
				context.JsonTextWriter.WritePropertyName("MIndexModelData");
			}

			context.JsonTextWriter.WriteStartObject();

			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			this.WriteToJSONElem(context);
				
			context.JsonTextWriter.WriteEndObject();
		}

        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
		JSONTools.WriteMandatoryStringInElement(this.Category, context, "category");
		JSONTools.WriteMandatoryStringInElement(this.UnivaluedTable, context, "univaluedTable");
		JSONTools.WriteOptionalStringInElement(this.MultivaluedTable, context, "multivaluedTable");
			// In JSON the groups become an array of unnamed objects, which is why each entry uses
			// the WriteToJSON overload without a root name.
			context.JsonTextWriter.WritePropertyName("groups");
			context.JsonTextWriter.WriteStartArray();
			foreach (var current in this.Groups)
			{
				current.WriteToJSON(context, typeof(MIndexModelFieldGroupInfo));
			}
			context.JsonTextWriter.WriteEndArray();
			JSONTools.WriteOptionalStringInElement(this.RelativeScriptPath, context, "relativeScriptPath");
			JSONTools.WriteMandatoryBoolInElement(this.Managed, context, "managed");
		}

        public override void ReadFromJSON(DeserializationContext context)
        {
			// Reads property by property until this object's EndObject. Unknown properties have
			// their whole value skipped before the reader advances.
			while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName && !ReadFromJSONElem(context))
				{
					context.JsonTextReader.Skip();
				}
				
				context.JsonTextReader.Read();
			}
		}

		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context))
			{
				return true;
			}
			else
			{
				switch (context.JsonTextReader.Value.ToString())
				{
					case "category":
					{
						this.Category = JSONTools.ReadMandatoryStringInElement(context);
						return true;
					}
					case "univaluedTable":
					{
						this.UnivaluedTable = JSONTools.ReadMandatoryStringInElement(context);
						return true;
					}
					case "multivaluedTable":
					{
						this.MultivaluedTable = JSONTools.ReadOptionalStringInElement(context);
						return true;
					}
					case "groups":
                    {
                        // The JSON list reader fills Groups from the array under this property.
                        ListTools<MIndexModelFieldGroupInfo>.ReadListInJsonElement(this.Groups, context, "group", typeof(MIndexModelFieldGroupInfo));
                        return true;
                    }
					case "relativeScriptPath":
					{
						this.RelativeScriptPath = JSONTools.ReadOptionalStringInElement(context);
						return true;
					}
					case "managed":
					{
						this.Managed = JSONTools.ReadMandatoryBoolInElement(context);
						return true;
					}
				}
			}

			return false;
		}
		
        /// <summary>
        /// Collects, across all groups in order, the fields that are Unique and have both
        /// cardinality bounds equal to 1. For example, a Unique field with minimum 1 and maximum 1
        /// is kept. A Unique field with maximum 2 is not kept, nor is a non-unique field with
        /// bounds 1 and 1. No groups or no match gives an empty list, not null.
        /// </summary>
        public IList<MIndexModelFieldInfo> listOfUniqueFields()
        {
            IList<MIndexModelFieldInfo> uniqueFields = new List<MIndexModelFieldInfo>();
            foreach (MIndexModelFieldGroupInfo cardGroup in this.Groups)
            {
                foreach (MIndexModelFieldInfo field in cardGroup.Fields)
                {
                    if (field.Unique && field.MinimumCardinality == 1 && field.MaximumCardinality == 1)
                    {
                        uniqueFields.Add(field);
                    }
                }
            }
            return uniqueFields;
        }

        /// <summary>
        /// Returns the first group whose Code value equals that of groupName, compared with Equals.
        /// If none matches, it throws BadAPIUsageServiceException with the message key below.
        /// </summary>
        public MIndexModelFieldGroupInfo getGroupDefinition(MCode groupName)
        {
            foreach (MIndexModelFieldGroupInfo group in this.Groups)
            {
                if (groupName.Code.Equals(group.Code.Code))
                {
                    return group;
                }
            }
            throw new BadAPIUsageServiceException("blmsg.dcobject.unknownidxcardgroup");
        }

        /// <summary>
        /// Searches every group's Fields, with groups in list order, and returns the first field
        /// whose Code matches. If the same code appears in two groups, the field in the earlier
        /// group wins.
        /// </summary>
        public MIndexModelFieldInfo getFieldDefinition(MCode fieldName)
        {
            foreach (MIndexModelFieldGroupInfo group in this.Groups)
            {
                foreach (MIndexModelFieldInfo field in group.Fields)
                {
                    if (fieldName.Code.Equals(field.Code.Code))
                    {
                        return field;
                    }
                }
            }
            throw new BadAPIUsageServiceException("blmsg.dcobject.unknownidxcardfield");
        }

        /// <summary>
        /// Uses the same search order as getFieldDefinition, so for a given code it returns the
        /// group holding the field that method would return. It throws with the same message key
        /// when nothing matches.
        /// </summary>
        public MIndexModelFieldGroupInfo getGroupDefinitionFromField(MCode fieldName)
        {
            foreach (MIndexModelFieldGroupInfo group in this.Groups)
            {
                foreach (MIndexModelFieldInfo field in group.Fields)
                {
                    if (fieldName.Code.Equals(field.Code.Code))
                    {
                        return group;
                    }
                }
            }
            throw new BadAPIUsageServiceException("blmsg.dcobject.unknownidxcardfield");
        }
    }
}
