/*
 * Holds a workflow graph: labels, descriptions, nodes, arcs, an optional form definition, and
 * lists of codes for object types, creators, operators, supervisors and their groups, plus a
 * uniqueness mode, a mandatory flag and an optional default operator. It converts this data to and
 * from XML and JSON. The public entry points handle the enclosing element or object and pass each
 * child to virtual per-element methods, which subclasses override, calling the base first, to add
 * fields. The writers emit fields in a fixed order and always write each list wrapper. The readers
 * accept fields in any order and warn about unknown XML tags or skip unknown JSON properties.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
	[Serializable]
	public class MWFGraphData : IMessage
	{
		public static readonly string UNIQUEFOROBJECT_ALWAYS = "A";
		public static readonly string UNIQUEFOROBJECT_ACTIVE = "C";
		public static readonly string UNIQUEFOROBJECT_UNIQUE = "U";
		/// <summary>
		/// list of all constant string values accepted for the area "UniqueForObject"
		/// </summary>
		public static readonly string[] ALL_UNIQUEFOROBJECT = { UNIQUEFOROBJECT_ALWAYS, UNIQUEFOROBJECT_ACTIVE, UNIQUEFOROBJECT_UNIQUE };

		public MWFFormDefinition FormDefinition;	// opt
		public string UniqueForObject;	// mand in [A,C,U]
		public bool ObjectMandatory;	// mand
		public MCode DefaultOperator;	// opt
		/// <summary>
		/// Lists start empty rather than null, so the writers and the copy constructor can loop
		/// over them without null checks, and an unused list is written as an empty wrapper.
		/// </summary>
		public IList<MLocalizedLabel> Labels = new List<MLocalizedLabel>();
		public IList<MLocalizedDescription> Descriptions = new List<MLocalizedDescription>();
		public IList<MWFNode> Nodes = new List<MWFNode>();
		public IList<MWFArc> Arcs = new List<MWFArc>();
		public IList<MCode> ObjectTypes = new List<MCode>();
		public IList<MCode> Creators = new List<MCode>();
		public IList<MCode> CreatorGroups = new List<MCode>();
		public IList<MCode> Operators = new List<MCode>();
		public IList<MCode> OperatorGroups = new List<MCode>();
		public IList<MCode> Supervisors = new List<MCode>();
		public IList<MCode> SupervisorGroups = new List<MCode>();


		#region Constructor
		public MWFGraphData()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// The copy gets new lists that hold the same element objects as the source, so changing an
		/// element through one instance is visible in the other. FormDefinition and DefaultOperator
		/// are instead rebuilt by calling a constructor of their runtime type that takes the source
		/// object, and they stay null when the source is null.
		/// </summary>
		public MWFGraphData(MWFGraphData toCopy)
		{
			foreach (var elem in toCopy.Labels)
			{
				Labels.Add(elem);
			}
			foreach (var elem in toCopy.Descriptions)
			{
				Descriptions.Add(elem);
			}
			foreach (var elem in toCopy.Nodes)
			{
				Nodes.Add(elem);
			}
			foreach (var elem in toCopy.Arcs)
			{
				Arcs.Add(elem);
			}
			if (toCopy.FormDefinition != null)
			{
				FormDefinition = (MWFFormDefinition)Activator.CreateInstance(toCopy.FormDefinition.GetType(), new object[] { toCopy.FormDefinition });
			}
			foreach (var elem in toCopy.ObjectTypes)
			{
				ObjectTypes.Add(elem);
			}
			UniqueForObject = toCopy.UniqueForObject;
			ObjectMandatory = toCopy.ObjectMandatory;
			foreach (var elem in toCopy.Creators)
			{
				Creators.Add(elem);
			}
			foreach (var elem in toCopy.CreatorGroups)
			{
				CreatorGroups.Add(elem);
			}
			if (toCopy.DefaultOperator != null)
			{
				DefaultOperator = (MCode)Activator.CreateInstance(toCopy.DefaultOperator.GetType(), new object[] { toCopy.DefaultOperator });
			}
			foreach (var elem in toCopy.Operators)
			{
				Operators.Add(elem);
			}
			foreach (var elem in toCopy.OperatorGroups)
			{
				OperatorGroups.Add(elem);
			}
			foreach (var elem in toCopy.Supervisors)
			{
				Supervisors.Add(elem);
			}
			foreach (var elem in toCopy.SupervisorGroups)
			{
				SupervisorGroups.Add(elem);
			}
		}
		#endregion

		#region Initialization
		/// <summary>
		/// Virtual so that a subclass can call this and then reset its own fields; each class has
		/// its own private helper, which is not overridden.
		/// </summary>
		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}
		private void InitializeSpecificFields()
		{
			// nothing to do
		}
		#endregion

		#region XML parsing

		public virtual void ReadFromXML(DeserializationContext context)
		{
			// rootDepth is the depth of direct children. Each Read moves one node forward, and
			// only elements at exactly that depth are dispatched, so the deeper content of an
			// unknown tag matches neither branch and is passed over node by node. When the reader
			// reaches this element's end tag, its depth drops below rootDepth and the loop stops
			// there. Example: an element at depth 1 has children at 2, grandchildren at 3 are
			// ignored, and the closing tag at depth 1 ends the loop.
			int rootDepth = context.XmlTextReader.Depth + 1;

			// Check for empty element
			if (context.XmlTextReader.IsEmptyElement) { return; }

			// Read element sub-element by sub-element
			while (true)
			{
				context.XmlTextReader.Read();

				if (context.XmlTextReader.Depth == rootDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					// Pushing the tag name ties any warning or error raised while reading this
					// child to it; the context is popped whether or not the tag was recognised.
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

		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			// Each list case reads the wrapper with the item tag the writer uses, e.g. "nodes"
			// holds "node" items. Returning false only makes ReadFromXML log an "Unknown tag read"
			// warning, and reading goes on.
			switch(context.XmlTextReader.Name)
			{
				case "labels":
					ListTools<MLocalizedLabel>.ReadListInElement(Labels, context, "label", typeof(MLocalizedLabel));
					return true;
				case "descriptions":
					ListTools<MLocalizedDescription>.ReadListInElement(Descriptions, context, "description", typeof(MLocalizedDescription));
					return true;
				case "nodes":
					ListTools<MWFNode>.ReadListInElement(Nodes, context, "node", typeof(MWFNode));
					return true;
				case "arcs":
					ListTools<MWFArc>.ReadListInElement(Arcs, context, "arc", typeof(MWFArc));
					return true;
				case "formDefinition":
					FormDefinition = (MWFFormDefinition)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MWFFormDefinition));
					return true;
				case "objectTypes":
					ListTools<MCode>.ReadListInElement(ObjectTypes, context, "objectType", typeof(MCode));
					return true;
				case "uniqueForObject":
					UniqueForObject = ZalmeZa.Tools.XMLTools.ReadMandatoryStringInElement(context);
					return true;
				case "objectMandatory":
					ObjectMandatory = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
					return true;
				case "creators":
					ListTools<MCode>.ReadListInElement(Creators, context, "creator", typeof(MCode));
					return true;
				case "creatorGroups":
					ListTools<MCode>.ReadListInElement(CreatorGroups, context, "creatorGroup", typeof(MCode));
					return true;
				case "defaultOperator":
					DefaultOperator = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "operators":
					ListTools<MCode>.ReadListInElement(Operators, context, "operator", typeof(MCode));
					return true;
				case "operatorGroups":
					ListTools<MCode>.ReadListInElement(OperatorGroups, context, "operatorGroup", typeof(MCode));
					return true;
				case "supervisors":
					ListTools<MCode>.ReadListInElement(Supervisors, context, "supervisor", typeof(MCode));
					return true;
				case "supervisorGroups":
					ListTools<MCode>.ReadListInElement(SupervisorGroups, context, "supervisorGroup", typeof(MCode));
					return true;
				default:
					return false;
			}
		}

		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride == null)
			{
				context.XmlTextWriter.WriteStartElement("MWFGraphData");
			}
			else
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			// The sdstype attribute is written only when defaultType is non-null and differs from
			// the runtime type. For example, an MWFGraphCreateData written where MWFGraphData was
			// declared gets sdstype="MWFGraphCreateData"; with a null defaultType nothing is
			// written.
			if (defaultType != null && !defaultType.Equals(GetType()))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			}
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// The output order is labels, descriptions, nodes, arcs, formDefinition, objectTypes,
		/// uniqueForObject, objectMandatory, creators, creatorGroups, defaultOperator, operators,
		/// operatorGroups, supervisors, supervisorGroups. Subclasses add their entries after these.
		/// The readers match on names, so they do not rely on this order.
		/// </summary>
		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			// Each list gets its wrapper element even when it is empty. Items are written with
			// their declared type as the default, so an item of a derived type carries an sdstype
			// attribute.
			context.XmlTextWriter.WriteStartElement("labels");
			foreach (var elem in Labels)
			{
				elem.WriteToXML(context, "label", typeof(MLocalizedLabel));
			}
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("descriptions");
			foreach (var elem in Descriptions)
			{
				elem.WriteToXML(context, "description", typeof(MLocalizedDescription));
			}
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("nodes");
			foreach (var elem in Nodes)
			{
				elem.WriteToXML(context, "node", typeof(MWFNode));
			}
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("arcs");
			foreach (var elem in Arcs)
			{
				elem.WriteToXML(context, "arc", typeof(MWFArc));
			}
			context.XmlTextWriter.WriteEndElement();

			ZalmeZa.Tools.XMLTools.WriteMessageInElement(FormDefinition, context, "formDefinition", typeof(MWFFormDefinition));
			context.XmlTextWriter.WriteStartElement("objectTypes");
			foreach (var elem in ObjectTypes)
			{
				elem.WriteToXML(context, "objectType", typeof(MCode));
			}
			context.XmlTextWriter.WriteEndElement();
			ZalmeZa.Tools.XMLTools.WriteMandatoryStringInElement(UniqueForObject, context, "uniqueForObject");
			ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(ObjectMandatory, context, "objectMandatory");
			context.XmlTextWriter.WriteStartElement("creators");
			foreach (var elem in Creators)
			{
				elem.WriteToXML(context, "creator", typeof(MCode));
			}
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("creatorGroups");
			foreach (var elem in CreatorGroups)
			{
				elem.WriteToXML(context, "creatorGroup", typeof(MCode));
			}
			context.XmlTextWriter.WriteEndElement();

			ZalmeZa.Tools.XMLTools.WriteMessageInElement(DefaultOperator, context, "defaultOperator", typeof(MCode));
			context.XmlTextWriter.WriteStartElement("operators");
			foreach (var elem in Operators)
			{
				elem.WriteToXML(context, "operator", typeof(MCode));
			}
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("operatorGroups");
			foreach (var elem in OperatorGroups)
			{
				elem.WriteToXML(context, "operatorGroup", typeof(MCode));
			}
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("supervisors");
			foreach (var elem in Supervisors)
			{
				elem.WriteToXML(context, "supervisor", typeof(MCode));
			}
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("supervisorGroups");
			foreach (var elem in SupervisorGroups)
			{
				elem.WriteToXML(context, "supervisorGroup", typeof(MCode));
			}
			context.XmlTextWriter.WriteEndElement();
		}
		#endregion

		#region Json parsing
		/// <summary>
		/// Writes an unnamed object, the form the list loops below use for array items; the next
		/// overload writes a property name first and so is only valid inside an open object.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, Type defaultType)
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

		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride == null)
			{
				context.JsonTextWriter.WritePropertyName("MWFGraphData");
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

		/// <summary>
		/// The order matches the XML writer, but list items become bare objects in arrays, without
		/// the singular item tags the XML form uses.
		/// </summary>
		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			context.JsonTextWriter.WritePropertyName("labels");
			context.JsonTextWriter.WriteStartArray();
			foreach (var elem in Labels)
			{
				elem.WriteToJSON(context, typeof(MLocalizedLabel));
			}
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("descriptions");
			context.JsonTextWriter.WriteStartArray();
			foreach (var elem in Descriptions)
			{
				elem.WriteToJSON(context, typeof(MLocalizedDescription));
			}
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("nodes");
			context.JsonTextWriter.WriteStartArray();
			foreach (var elem in Nodes)
			{
				elem.WriteToJSON(context, typeof(MWFNode));
			}
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("arcs");
			context.JsonTextWriter.WriteStartArray();
			foreach (var elem in Arcs)
			{
				elem.WriteToJSON(context, typeof(MWFArc));
			}
			context.JsonTextWriter.WriteEndArray();

			ZalmeZa.Tools.JSONTools.WriteMessageInElement(FormDefinition, context, "formDefinition", typeof(MWFFormDefinition));
			context.JsonTextWriter.WritePropertyName("objectTypes");
			context.JsonTextWriter.WriteStartArray();
			foreach (var elem in ObjectTypes)
			{
				elem.WriteToJSON(context, typeof(MCode));
			}
			context.JsonTextWriter.WriteEndArray();
			ZalmeZa.Tools.JSONTools.WriteMandatoryStringInElement(UniqueForObject, context, "uniqueForObject");
			ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(ObjectMandatory, context, "objectMandatory");
			context.JsonTextWriter.WritePropertyName("creators");
			context.JsonTextWriter.WriteStartArray();
			foreach (var elem in Creators)
			{
				elem.WriteToJSON(context, typeof(MCode));
			}
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("creatorGroups");
			context.JsonTextWriter.WriteStartArray();
			foreach (var elem in CreatorGroups)
			{
				elem.WriteToJSON(context, typeof(MCode));
			}
			context.JsonTextWriter.WriteEndArray();

			ZalmeZa.Tools.JSONTools.WriteMessageInElement(DefaultOperator, context, "defaultOperator", typeof(MCode));
			context.JsonTextWriter.WritePropertyName("operators");
			context.JsonTextWriter.WriteStartArray();
			foreach (var elem in Operators)
			{
				elem.WriteToJSON(context, typeof(MCode));
			}
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("operatorGroups");
			context.JsonTextWriter.WriteStartArray();
			foreach (var elem in OperatorGroups)
			{
				elem.WriteToJSON(context, typeof(MCode));
			}
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("supervisors");
			context.JsonTextWriter.WriteStartArray();
			foreach (var elem in Supervisors)
			{
				elem.WriteToJSON(context, typeof(MCode));
			}
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("supervisorGroups");
			context.JsonTextWriter.WriteStartArray();
			foreach (var elem in SupervisorGroups)
			{
				elem.WriteToJSON(context, typeof(MCode));
			}
			context.JsonTextWriter.WriteEndArray();
		}

		/// <summary>
		/// The loop runs until the reader is on an EndObject token; if it starts on StartObject,
		/// the first pass just reads past it. For each property name the handler is tried, and if
		/// it declines, Skip moves past the whole value, including nested objects or arrays. The
		/// trailing Read then advances to the next token. A handler must leave the reader on the
		/// last token of its value; otherwise the Read would land inside that value and a nested
		/// EndObject could end this loop early.
		/// </summary>
		public virtual void ReadFromJSON(DeserializationContext context)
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

		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			// On a PropertyName token, Value holds the property name, which is matched against the
			// names WriteToJSONElem emits. List cases pass the reader to ListTools while it is
			// still on the name, whereas the two single-object cases first Read to step onto the
			// value.
			string value = context.JsonTextReader.Value.ToString();
			switch(value)
			{
				case "labels":
					ListTools<MLocalizedLabel>.ReadListInJsonElement(Labels, context, "label", typeof(MLocalizedLabel));
					return true;
				case "descriptions":
					ListTools<MLocalizedDescription>.ReadListInJsonElement(Descriptions, context, "description", typeof(MLocalizedDescription));
					return true;
				case "nodes":
					ListTools<MWFNode>.ReadListInJsonElement(Nodes, context, "node", typeof(MWFNode));
					return true;
				case "arcs":
					ListTools<MWFArc>.ReadListInJsonElement(Arcs, context, "arc", typeof(MWFArc));
					return true;
				case "formDefinition":
					context.JsonTextReader.Read();
					FormDefinition = (MWFFormDefinition)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MWFFormDefinition));
					return true;
				case "objectTypes":
					ListTools<MCode>.ReadListInJsonElement(ObjectTypes, context, "objectType", typeof(MCode));
					return true;
				case "uniqueForObject":
					UniqueForObject = ZalmeZa.Tools.JSONTools.ReadMandatoryStringInElement(context);
					return true;
				case "objectMandatory":
					ObjectMandatory = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
					return true;
				case "creators":
					ListTools<MCode>.ReadListInJsonElement(Creators, context, "creator", typeof(MCode));
					return true;
				case "creatorGroups":
					ListTools<MCode>.ReadListInJsonElement(CreatorGroups, context, "creatorGroup", typeof(MCode));
					return true;
				case "defaultOperator":
					context.JsonTextReader.Read();
					DefaultOperator = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "operators":
					ListTools<MCode>.ReadListInJsonElement(Operators, context, "operator", typeof(MCode));
					return true;
				case "operatorGroups":
					ListTools<MCode>.ReadListInJsonElement(OperatorGroups, context, "operatorGroup", typeof(MCode));
					return true;
				case "supervisors":
					ListTools<MCode>.ReadListInJsonElement(Supervisors, context, "supervisor", typeof(MCode));
					return true;
				case "supervisorGroups":
					ListTools<MCode>.ReadListInJsonElement(SupervisorGroups, context, "supervisorGroup", typeof(MCode));
					return true;
				default:
					return false;
			}
		}
		#endregion
	}
}
