/*
 * Holds optional criteria for searching object types on top of the inherited MSearchCriteria
 * fields, and converts them to and from XML and JSON. Every criterion of this class starts as null
 * after construction or Initialize. The readers walk the child elements or properties of the
 * current node and hand each one to ReadFromXMLElem or ReadFromJSONElem. Those give the base class
 * the first chance, then match the name to a field. The writers open an element or object, and add
 * an sdstype marker when the runtime type differs from the expected one. They then write the base
 * fields followed by this class's fields in a fixed order. The copy constructor deep-copies each
 * object-valued field through the copy constructor of that field's runtime type.
 */
using System;
using Newtonsoft.Json;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

#pragma warning disable 1591

namespace TorroVan.Messages
{
	/// <summary>
	/// Serializable, and also carries its own hand-written XML and JSON conversion below.
	/// </summary>
	[Serializable]
	public class MDCObjectTypeSearchCriteria : MSearchCriteria
	{
		/// <summary>
		/// Names of the four sortable columns; they are also collected in ALL_SORTING_SORTCOLUMN.
		/// </summary>
		public const string SORTING_SORTCOLUMN_CODE = "CODE";
		public const string SORTING_SORTCOLUMN_LABEL = "LABEL";
		public const string SORTING_SORTCOLUMN_DESCRIPTION = "DESCRIPTION";
		public const string SORTING_SORTCOLUMN_CLASS = "CLASS";

		/// <summary>
		/// Text criteria, copied by reference in the copy constructor because strings are
		/// immutable.
		/// </summary>
		public string CodeContaining;
		public string LabelContaining;
		public string DescriptionContaining;
		/// <summary>
		/// Object-valued criteria. The copy constructor and both readers create a fresh instance
		/// for each of these rather than sharing one.
		/// </summary>
		public MCode OfClass;
		public MDCObjectSearchFilterGroup FilterOnIndexCard;
		/// <summary>
		/// Nullable so that an unset flag stays distinct from an explicit false through copying and
		/// serialization.
		/// </summary>
		public bool? IsRoot;
		public bool? IsOrphan;
		public bool? CanBeCreatedAnywhere;
		public bool? CanBeQuicksearched;
		public bool? CanHaveCrossLinks;
		public bool? CanHaveSavedQueryData;
		public bool? HasShortcutData;
		public MCode ParentsOf;
		public MCode ChildrenOf;
		public MCode RelatedToIndexModel;
		public MCode UsingDefaultACL;

		/// <summary>
		/// This is an instance field, not a static one, so each object gets a fresh array of the
		/// four constants from this initializer, including copies. Neither serializer writes it.
		/// </summary>
		public string[] ALL_SORTING_SORTCOLUMN = new string[] { 
			SORTING_SORTCOLUMN_CODE,
			SORTING_SORTCOLUMN_LABEL,
			SORTING_SORTCOLUMN_DESCRIPTION,
			SORTING_SORTCOLUMN_CLASS};

		/// <summary>
		/// Default constructor, zeroing all fields
		/// </summary>
		public MDCObjectTypeSearchCriteria()
		{
			// Resets only this class's fields; Initialize is the call that also resets the base
			// fields.
			InitializeSpecificFields();
		}
		
		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="toCopy">Object to copy</param>
		public MDCObjectTypeSearchCriteria(MDCObjectTypeSearchCriteria toCopy) :
			base(toCopy)
		{
			// The strings and nullable bools below are plain value or immutable copies, so no deep
			// copy is needed for them.
			CodeContaining = toCopy.CodeContaining;
			LabelContaining = toCopy.LabelContaining;
			DescriptionContaining = toCopy.DescriptionContaining;
			// Activator.CreateInstance looks up a constructor of the runtime type that takes the
			// original as its one argument, so a subclass of MCode stays that subclass in the
			// copy. For example, if OfClass holds a subtype X of MCode, the copy is built as new
			// X(original). A runtime type without such a constructor makes this throw
			// MissingMethodException. A null source stays null.
			OfClass = toCopy.OfClass != null ? (MCode) Activator.CreateInstance( toCopy.OfClass.GetType(), toCopy.OfClass ) : null;
			// Same runtime-type deep copy for the filter group, so the copy and the original never
			// share one group instance.
			FilterOnIndexCard = toCopy.FilterOnIndexCard != null ? (MDCObjectSearchFilterGroup) Activator.CreateInstance( toCopy.FilterOnIndexCard.GetType(), toCopy.FilterOnIndexCard ) : null;
			IsRoot = toCopy.IsRoot;
			IsOrphan = toCopy.IsOrphan;
			CanBeCreatedAnywhere = toCopy.CanBeCreatedAnywhere;
			CanBeQuicksearched = toCopy.CanBeQuicksearched;
			CanHaveCrossLinks = toCopy.CanHaveCrossLinks;
			CanHaveSavedQueryData = toCopy.CanHaveSavedQueryData;
			HasShortcutData = toCopy.HasShortcutData;
			// The four relation codes are deep-copied the same way as OfClass.
			ParentsOf = toCopy.ParentsOf != null ? (MCode) Activator.CreateInstance( toCopy.ParentsOf.GetType(), toCopy.ParentsOf ) : null;
			ChildrenOf = toCopy.ChildrenOf != null ? (MCode) Activator.CreateInstance( toCopy.ChildrenOf.GetType(), toCopy.ChildrenOf ) : null;
			RelatedToIndexModel = toCopy.RelatedToIndexModel != null ? (MCode) Activator.CreateInstance( toCopy.RelatedToIndexModel.GetType(), toCopy.RelatedToIndexModel ) : null;
			UsingDefaultACL = toCopy.UsingDefaultACL != null ? (MCode) Activator.CreateInstance( toCopy.UsingDefaultACL.GetType(), toCopy.UsingDefaultACL ) : null;
		}
		
		/// <summary>
		/// Zeros all fields (override for each generated type)
		/// </summary>
		public override void Initialize()
		{
			// The base fields are reset first, then this class's own fields.
			base.Initialize();
			InitializeSpecificFields();
		}
		
		/// <summary>
		/// Resets every field of this type to null, meaning the
		/// criterion is not applied.
		/// </summary>
		private void InitializeSpecificFields()
		{
			CodeContaining = null;
			LabelContaining = null;
			DescriptionContaining = null;
			OfClass = null;
			FilterOnIndexCard = null;
			IsRoot = null;
			IsOrphan = null;
			CanBeCreatedAnywhere = null;
			CanBeQuicksearched = null;
			CanHaveCrossLinks = null;
			CanHaveSavedQueryData = null;
			HasShortcutData = null;
			ParentsOf = null;
			ChildrenOf = null;
			RelatedToIndexModel = null;
			UsingDefaultACL = null;
		}
		
		/// <summary>
		/// Read from XML the child(ren) of this element
		/// </summary>
		/// <param name="context">Deserialization context</param>
		public override void ReadFromXML(DeserializationContext context)
		{
			// Expects the reader to be on this object's start element. Direct children sit one
			// level deeper: if this element is at depth 2, fields are read only at depth 3.
			// Anything nested at depth 4 or more that the field reader leaves behind is passed
			// over by the loop.
			int myDepth = context.XmlTextReader.Depth + 1;
			// A self-closing element has no children and no end tag, so reading on would walk into
			// the following siblings.
			if (context.XmlTextReader.IsEmptyElement)
			{
				return;
			}
			
			// Each pass advances one node. The loop stops once the depth drops below myDepth,
			// which is this element's own end tag.
			while (true)
			{
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == myDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					// Pushes the tag name so that any warning raised while reading this child is
					// reported under that element.
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (ReadFromXMLElem(context) == false)
					{
						// An unknown tag only adds a warning; its nested nodes are then passed
						// over by the loop, and reading goes on with the next sibling.
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < myDepth)
				{
					break;
				}
			}
		}
		
		/// <summary>
		/// Read from XML an element of this class
		/// </summary>
		/// <param name="context">Deserialization context</param>
		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			// The base class is asked first, so a tag name it knows is never handled by the switch
			// below.
			if (base.ReadFromXMLElem(context))
			{
				return true;
			}
			else
			{
				// Dispatch is an exact, case-sensitive match on the element's local tag name, so
				// the order of child elements in the input does not matter.
				switch (context.XmlTextReader.Name)
				{
					case "codeContaining": // APIField
					{
						CodeContaining = XMLTools.ReadOptionalStringInElement(context);
						return true;
					}
					case "labelContaining": // APIField
					{
						LabelContaining = XMLTools.ReadOptionalStringInElement(context);
						return true;
					}
					case "descriptionContaining": // APIField
					{
						DescriptionContaining = XMLTools.ReadOptionalStringInElement(context);
						return true;
					}
					case "ofClass": // APIField
					{
						// The expected type MCode is passed to the reader. If the object it
						// returns is not an MCode, the cast throws InvalidCastException.
						OfClass = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
						return true;
					}
					case "filterOnIndexCard": // APIField
					{
						FilterOnIndexCard = (MDCObjectSearchFilterGroup) XMLTools.ReadCompatibleObject(context, typeof(MDCObjectSearchFilterGroup));
						return true;
					}
					case "isRoot": // APIField
					{
						// Flags are read as nullable bools, so an element that carries no value
						// can leave the flag null.
						IsRoot = XMLTools.ReadOptionalBoolInElement(context);
						return true;
					}
					case "isOrphan": // APIField
					{
						IsOrphan = XMLTools.ReadOptionalBoolInElement(context);
						return true;
					}
					case "canBeCreatedAnywhere": // APIField
					{
						CanBeCreatedAnywhere = XMLTools.ReadOptionalBoolInElement(context);
						return true;
					}
					case "canBeQuicksearched": // APIField
					{
						CanBeQuicksearched = XMLTools.ReadOptionalBoolInElement(context);
						return true;
					}
					case "canHaveCrossLinks": // APIField
					{
						CanHaveCrossLinks = XMLTools.ReadOptionalBoolInElement(context);
						return true;
					}
					case "canHaveSavedQueryData": // APIField
					{
						CanHaveSavedQueryData = XMLTools.ReadOptionalBoolInElement(context);
						return true;
					}
					case "hasShortcutData": // APIField
					{
						HasShortcutData = XMLTools.ReadOptionalBoolInElement(context);
						return true;
					}
					case "parentsOf": // APIField
					{
						ParentsOf = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
						return true;
					}
					case "childrenOf": // APIField
					{
						ChildrenOf = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
						return true;
					}
					case "relatedToIndexModel": // APIField
					{
						RelatedToIndexModel = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
						return true;
					}
					case "usingDefaultACL": // APIField
					{
						UsingDefaultACL = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
						return true;
					}
					default:
					{
						// Returning false makes ReadFromXML log the "Unknown tag read" warning for
						// this element.
						return false;
					}
				}
			}
		}
		
		/// <summary>
		/// Write as XML
		/// </summary>
		/// <param name="context">Serialization context</param>
		/// <param name="rootTagOverride">The XML root tag to override the default tag</param>
		/// <param name="defaultType">The default type in the XML message</param>
		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			// A non-null override replaces the default element name. The content written inside is
			// the same either way.
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MDCObjectTypeSearchCriteria");
			}
			// The type marker is written only when an expected type is given and differs from the
			// runtime type. For example, if the expected type is MSearchCriteria and the object is
			// this class, the output is sdstype="MDCObjectTypeSearchCriteria". A null expected
			// type gives no marker. Only the short type name is written.
			if (defaultType != null && defaultType.Equals((GetType()) ) == false)
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", (GetType()).Name);
			}
			
			// Base fields are written before this class's fields. Because the reader matches by
			// name, this order does not have to be kept on input.
			WriteToXMLElem(context);
			
			context.XmlTextWriter.WriteEndElement();
		}
		
		/// <summary>
		/// Write an element of this class to XML
		/// </summary>
		/// <param name="context">Serialization context</param>
		protected override void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
			XMLTools.WriteOptionalStringInElement(CodeContaining, context, "codeContaining");
			XMLTools.WriteOptionalStringInElement(LabelContaining, context, "labelContaining");
			XMLTools.WriteOptionalStringInElement(DescriptionContaining, context, "descriptionContaining");
			// The declared type passed here is the same type that ReadFromXMLElem gives to
			// ReadCompatibleObject for this tag.
			XMLTools.WriteMessageInElement(OfClass, context, "ofClass", typeof(MCode));
			XMLTools.WriteMessageInElement(FilterOnIndexCard, context, "filterOnIndexCard", typeof(MDCObjectSearchFilterGroup));
			XMLTools.WriteOptionalBoolInElement(IsRoot, context, "isRoot");
			XMLTools.WriteOptionalBoolInElement(IsOrphan, context, "isOrphan");
			XMLTools.WriteOptionalBoolInElement(CanBeCreatedAnywhere, context, "canBeCreatedAnywhere");
			XMLTools.WriteOptionalBoolInElement(CanBeQuicksearched, context, "canBeQuicksearched");
			XMLTools.WriteOptionalBoolInElement(CanHaveCrossLinks, context, "canHaveCrossLinks");
			XMLTools.WriteOptionalBoolInElement(CanHaveSavedQueryData, context, "canHaveSavedQueryData");
			XMLTools.WriteOptionalBoolInElement(HasShortcutData, context, "hasShortcutData");
			XMLTools.WriteMessageInElement(ParentsOf, context, "parentsOf", typeof(MCode));
			XMLTools.WriteMessageInElement(ChildrenOf, context, "childrenOf", typeof(MCode));
			XMLTools.WriteMessageInElement(RelatedToIndexModel, context, "relatedToIndexModel", typeof(MCode));
			XMLTools.WriteMessageInElement(UsingDefaultACL, context, "usingDefaultACL", typeof(MCode));
		}
		
		/// <summary>
		/// Write as JSON
		/// </summary>
		/// <param name="context">Serialization context</param>
		/// <param name="defaultType">The default type of the message</param>
		public override void WriteToJSON(SerializationContext context, Type defaultType)
		{
			// Writes a bare object with no property name, so the caller must be at a point in the
			// JSON where a value is allowed.
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && defaultType.Equals((GetType()) ) == false)
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue((GetType()).Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		
		/// <summary>
		/// Write as JSON
		/// </summary>
		/// <param name="context">Serialization context</param>
		/// <param name="rootTagOverride">The message name to override the default tag</param>
		/// <param name="defaultType">The default type of the message</param>
		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			// Writes a property name first, so the caller must be positioned inside an enclosing
			// object.
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MDCObjectTypeSearchCriteria");
			}
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && defaultType.Equals((GetType()) ) == false)
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue((GetType()).Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		
		/// <summary>
		/// Write an element of this class to JSON
		/// </summary>
		/// <param name="context">Serialization context</param>
		protected override void WriteToJSONElem(SerializationContext context)
		{
			// Uses the same property names and order as WriteToXMLElem, so both formats carry the
			// same fields.
			base.WriteToJSONElem(context);
			JSONTools.WriteOptionalStringInElement(CodeContaining, context, "codeContaining");
			JSONTools.WriteOptionalStringInElement(LabelContaining, context, "labelContaining");
			JSONTools.WriteOptionalStringInElement(DescriptionContaining, context, "descriptionContaining");
			JSONTools.WriteMessageInElement(OfClass, context, "ofClass", typeof(MCode));
			JSONTools.WriteMessageInElement(FilterOnIndexCard, context, "filterOnIndexCard", typeof(MDCObjectSearchFilterGroup));
			JSONTools.WriteOptionalBoolInElement(IsRoot, context, "isRoot");
			JSONTools.WriteOptionalBoolInElement(IsOrphan, context, "isOrphan");
			JSONTools.WriteOptionalBoolInElement(CanBeCreatedAnywhere, context, "canBeCreatedAnywhere");
			JSONTools.WriteOptionalBoolInElement(CanBeQuicksearched, context, "canBeQuicksearched");
			JSONTools.WriteOptionalBoolInElement(CanHaveCrossLinks, context, "canHaveCrossLinks");
			JSONTools.WriteOptionalBoolInElement(CanHaveSavedQueryData, context, "canHaveSavedQueryData");
			JSONTools.WriteOptionalBoolInElement(HasShortcutData, context, "hasShortcutData");
			JSONTools.WriteMessageInElement(ParentsOf, context, "parentsOf", typeof(MCode));
			JSONTools.WriteMessageInElement(ChildrenOf, context, "childrenOf", typeof(MCode));
			JSONTools.WriteMessageInElement(RelatedToIndexModel, context, "relatedToIndexModel", typeof(MCode));
			JSONTools.WriteMessageInElement(UsingDefaultACL, context, "usingDefaultACL", typeof(MCode));
		}
		
		/// <summary>
		/// Read as JSON the child(ren) of this element
		/// </summary>
		/// <param name="context">Deserialization context</param>
		public override void ReadFromJSON(DeserializationContext context)
		{
			// Runs until the closing brace of this object. Each field reader must leave the reader
			// on the last token of its value, so that the Read at the bottom of the loop lands on
			// the next property name or the end.
			while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName )
				{
					if (ReadFromJSONElem(context) == false) // JSONField
					{
						// For an unknown property, Skip passes over its whole value, including
						// nested objects, before the loop's next Read.
						context.JsonTextReader.Skip();
					}
				}
				context.JsonTextReader.Read();
			}
		}
		
		/// <summary>
		/// Read from JSON an element of this class
		/// </summary>
		/// <param name="context">Deserialization context</param>
		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context))
			{
				return true;
			}
			else
			{
				// On a PropertyName token, Value holds the property name; matching is exact and
				// case-sensitive.
				switch (context.JsonTextReader.Value.ToString())
				{
					case "codeContaining":
					{
						CodeContaining = JSONTools.ReadOptionalStringInElement(context);
						return true;
					}
					case "labelContaining":
					{
						LabelContaining = JSONTools.ReadOptionalStringInElement(context);
						return true;
					}
					case "descriptionContaining":
					{
						DescriptionContaining = JSONTools.ReadOptionalStringInElement(context);
						return true;
					}
					case "ofClass":
					{
						// Object-valued fields first step from the property name onto the value
						// token before calling ReadCompatibleObject. The string and bool helpers
						// are called while still on the property name.
						context.JsonTextReader.Read();
						OfClass = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
						return true;
					}
					case "filterOnIndexCard":
					{
						context.JsonTextReader.Read();
						FilterOnIndexCard = (MDCObjectSearchFilterGroup) JSONTools.ReadCompatibleObject(context, typeof(MDCObjectSearchFilterGroup));
						return true;
					}
					case "isRoot":
					{
						IsRoot = JSONTools.ReadOptionalBoolInElement(context);
						return true;
					}
					case "isOrphan":
					{
						IsOrphan = JSONTools.ReadOptionalBoolInElement(context);
						return true;
					}
					case "canBeCreatedAnywhere":
					{
						CanBeCreatedAnywhere = JSONTools.ReadOptionalBoolInElement(context);
						return true;
					}
					case "canBeQuicksearched":
					{
						CanBeQuicksearched = JSONTools.ReadOptionalBoolInElement(context);
						return true;
					}
					case "canHaveCrossLinks":
					{
						CanHaveCrossLinks = JSONTools.ReadOptionalBoolInElement(context);
						return true;
					}
					case "canHaveSavedQueryData":
					{
						CanHaveSavedQueryData = JSONTools.ReadOptionalBoolInElement(context);
						return true;
					}
					case "hasShortcutData":
					{
						HasShortcutData = JSONTools.ReadOptionalBoolInElement(context);
						return true;
					}
					case "parentsOf":
					{
						context.JsonTextReader.Read();
						ParentsOf = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
						return true;
					}
					case "childrenOf":
					{
						context.JsonTextReader.Read();
						ChildrenOf = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
						return true;
					}
					case "relatedToIndexModel":
					{
						context.JsonTextReader.Read();
						RelatedToIndexModel = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
						return true;
					}
					case "usingDefaultACL":
					{
						context.JsonTextReader.Read();
						UsingDefaultACL = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
						return true;
					}
					default:
					{
						// Returning false makes ReadFromJSON skip this property's value.
						return false;
					}
				}
			}
		}
	}
}
