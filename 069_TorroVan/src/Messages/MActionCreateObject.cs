/*
 * Represents one "create object" action as a message and converts it to and from XML and JSON.
 * Each format has a reader loop that walks the child elements or properties and hands each name to
 * a per-name dispatcher. The dispatcher first lets the base MAction claim the name and otherwise
 * stores the value in the matching field. The writers emit the base fields first, then this
 * class's fields in a fixed order. The copy constructor gives a new instance its own copies of the
 * nested message objects.
 */
using System;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;
using System.Collections.Generic;

using Newtonsoft.Json;

using TorroVan.Messages;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
	/// <summary>
	/// Plain data holder whose public fields are filled by the readers below and emitted by the
	/// writers; the string constants define the code values the mode-like string fields are meant
	/// to carry, but nothing in this class checks a field against them.
	/// </summary>
	[Serializable]
	public class MActionCreateObject : MAction
	{
		/// <summary>
		/// Holds one of the ALL_ACTIONMODE codes; it is written and read through the Mandatory
		/// string helpers, unlike most other strings here.
		/// </summary>
		public string ActionMode;

		public string ObjectCodeExpression;

		public MCode ObjectType;

		public string ParentExpression;

		/// <summary>
		/// Holds one of the ALL_ORDERINPARENT codes and, like ActionMode, goes through the
		/// Mandatory string helpers in both formats.
		/// </summary>
		public string OrderInParent;

		/// <summary>
		/// Created at declaration so the readers can fill this same instance and the writers can
		/// iterate it without a null check; setting it to null would make every writer and the copy
		/// constructor throw.
		/// </summary>
		public IList<MLocalizedString> DescriptionsExpression = new List<MLocalizedString>();

		public MIndexCard CardExpression;

		/// <summary>
		/// Holds one of the ALL_BINARYCONTENTMODE codes, where "m" and "M" are different modes, so
		/// any comparison against these codes must be case-sensitive.
		/// </summary>
		public string BinaryContentMode;

		public MCode BinaryContentObjectType;

		public string BinaryContentMinRange;

		public string BinaryContentMaxRange;

		/// <summary>
		/// Holds one of the ALL_BINARYCONTENTEXPRESSIONMODE codes.
		/// </summary>
		public string BinaryContentExpressionMode;

		public string BinaryContentExpressionBase;

		public string BinaryContentExpression;

		public string BinaryContentMimeTypeExpression;

		public string BinaryContentLanguageExpression;

		public MRenditionOptions BinaryContentRenditionOptions;

		public string PriorityExpression;

		public MActionSecuritySettings SecuritySettings;

		public string ResultVariableName;

		/// <summary>
		/// Holds one of the ALL_RETENTIONTYPE codes; the fixed code pairs with RetentionFixed and
		/// the expression code with RetentionExpression.
		/// </summary>
		public string RetentionType;

		public MCode RetentionFixed;

		public string RetentionExpression;

		/// <summary>
		/// Nullable so that "not given" (null) can be kept apart from an explicit false when it
		/// goes through the Optional bool helpers.
		/// </summary>
		public bool? RetVerStarted;

		public bool? RetentionHold;

		public bool? RetentionRecursive;

		public static readonly string ACTIONMODE_CREATE_OR_UPDATE = "CU";

		/// <summary>
		/// Shares the text "FC" with ORDERINPARENT_FIRST_CHILD_OF, which is harmless only because
		/// the two sets of codes are used in different fields.
		/// </summary>
		public static readonly string ACTIONMODE_FORCE_CREATE = "FC";

		public static readonly string ACTIONMODE_TRY_CREATE = "TC";

		public static readonly string ACTIONMODE_FORCE_UPDATE = "FU";

		public static readonly string ACTIONMODE_TRY_UPDATE = "TU";

		/// <summary>
		/// Lists all five action mode codes, so code that checks a value can test membership in
		/// this array rather than naming each constant.
		/// </summary>
		public static readonly string[] ALL_ACTIONMODE = {ACTIONMODE_CREATE_OR_UPDATE, ACTIONMODE_FORCE_CREATE, ACTIONMODE_TRY_CREATE, ACTIONMODE_FORCE_UPDATE, ACTIONMODE_TRY_UPDATE};

		public static readonly string ORDERINPARENT_FIRST_CHILD_OF = "FC";

		public static readonly string ORDERINPARENT_LAST_CHILD_OF = "LC";

		public static readonly string ORDERINPARENT_LABEL_SORTED_CHILD_OF = "LS";

		public static readonly string[] ALL_ORDERINPARENT = {ORDERINPARENT_FIRST_CHILD_OF, ORDERINPARENT_LAST_CHILD_OF, ORDERINPARENT_LABEL_SORTED_CHILD_OF};

		public static readonly string BINARYCONTENTMODE_ADD_CHILDREN = "c";

		public static readonly string BINARYCONTENTMODE_MINOR = "m";

		public static readonly string BINARYCONTENTMODE_MAJOR = "M";

		public static readonly string BINARYCONTENTMODE_TRANSLATION = "T";

		public static readonly string[] ALL_BINARYCONTENTMODE = {BINARYCONTENTMODE_ADD_CHILDREN, BINARYCONTENTMODE_MINOR, BINARYCONTENTMODE_MAJOR, BINARYCONTENTMODE_TRANSLATION};

		public static readonly string BINARYCONTENTEXPRESSIONMODE_RELATIVE_BATCH = "R";

		public static readonly string BINARYCONTENTEXPRESSIONMODE_RELATIVE_BASE = "B";

		public static readonly string BINARYCONTENTEXPRESSIONMODE_ABSOLUTE = "A";

		public static readonly string[] ALL_BINARYCONTENTEXPRESSIONMODE = {BINARYCONTENTEXPRESSIONMODE_RELATIVE_BATCH, BINARYCONTENTEXPRESSIONMODE_RELATIVE_BASE, BINARYCONTENTEXPRESSIONMODE_ABSOLUTE};

		public static readonly string RETENTIONTYPE_FIXED = "F";

		public static readonly string RETENTIONTYPE_EXPRESSION = "E";

		public static readonly string[] ALL_RETENTIONTYPE = {RETENTIONTYPE_FIXED, RETENTIONTYPE_EXPRESSION};

		/// <summary>
		/// Builds an empty action; base() runs first, then this class's own defaults are applied.
		/// </summary>
		public MActionCreateObject(): base()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// Deep-copies the nested message objects and copies the strings and nullable bools by
		/// value, so later edits to toCopy's nested objects do not show up in the copy.
		/// </summary>
		public MActionCreateObject(MActionCreateObject toCopy): base(toCopy)
		{
			this.ActionMode = toCopy.ActionMode;
			this.ObjectCodeExpression = toCopy.ObjectCodeExpression;
			// Activator.CreateInstance on the runtime type with the source as its only argument
			// calls that type's one-argument constructor, so a subclass of MCode stays that
			// subclass in the copy; a null source stays null.
			this.ObjectType = toCopy.ObjectType != null ? ((MCode)Activator.CreateInstance(toCopy.ObjectType.GetType(), toCopy.ObjectType)) : null;
			this.ParentExpression = toCopy.ParentExpression;
			this.OrderInParent = toCopy.OrderInParent;
			// Copies the list itself but not its items, so both instances share the same
			// MLocalizedString objects; a null source list throws ArgumentNullException here.
			this.DescriptionsExpression = new List<MLocalizedString>(toCopy.DescriptionsExpression);
			this.CardExpression = toCopy.CardExpression != null ? ((MIndexCard)Activator.CreateInstance(toCopy.CardExpression.GetType(), toCopy.CardExpression)) : null;
			this.BinaryContentMode = toCopy.BinaryContentMode;
			this.BinaryContentObjectType = toCopy.BinaryContentObjectType != null ? ((MCode)Activator.CreateInstance(toCopy.BinaryContentObjectType.GetType(), toCopy.BinaryContentObjectType)) : null;
			this.BinaryContentMinRange = toCopy.BinaryContentMinRange;
			this.BinaryContentMaxRange = toCopy.BinaryContentMaxRange;
			this.BinaryContentExpressionMode = toCopy.BinaryContentExpressionMode;
			this.BinaryContentExpressionBase = toCopy.BinaryContentExpressionBase;
			this.BinaryContentExpression = toCopy.BinaryContentExpression;
			this.BinaryContentMimeTypeExpression = toCopy.BinaryContentMimeTypeExpression;
			this.BinaryContentLanguageExpression = toCopy.BinaryContentLanguageExpression;
			this.BinaryContentRenditionOptions = toCopy.BinaryContentRenditionOptions != null ? ((MRenditionOptions)Activator.CreateInstance(toCopy.BinaryContentRenditionOptions.GetType(), toCopy.BinaryContentRenditionOptions)) : null;
			this.PriorityExpression = toCopy.PriorityExpression;
			this.SecuritySettings = toCopy.SecuritySettings != null ? ((MActionSecuritySettings)Activator.CreateInstance(toCopy.SecuritySettings.GetType(), toCopy.SecuritySettings)) : null;
			this.ResultVariableName = toCopy.ResultVariableName;
			this.RetentionType = toCopy.RetentionType;
			this.RetentionFixed = toCopy.RetentionFixed != null ? ((MCode)Activator.CreateInstance(toCopy.RetentionFixed.GetType(), toCopy.RetentionFixed)) : null;
			this.RetentionExpression = toCopy.RetentionExpression;
			this.RetVerStarted = toCopy.RetVerStarted;
			this.RetentionHold = toCopy.RetentionHold;
			this.RetentionRecursive = toCopy.RetentionRecursive;
		}

		/// <summary>
		/// Resets the base state and then this class's own defaults; the order matters because
		/// base.Initialize may touch shared fields first.
		/// </summary>
		public override void Initialize()
		{
			base.Initialize();
			this.InitializeSpecificFields();
		}

		/// <summary>
		/// Has no statements, so Initialize resets only what the base resets, and
		/// DescriptionsExpression keeps whatever items it already holds.
		/// </summary>
		private void InitializeSpecificFields()
		{
		}

		/// <summary>
		/// Expects the reader on this message's start tag; it consumes all child elements up to and
		/// including the matching end tag.
		/// </summary>
		public override void ReadFromXML(DeserializationContext context)
		{
			// Direct children sit one level deeper than the start tag; for example, a start tag at
			// depth 3 gives elementDepth 4, so only elements at depth 4 are dispatched.
			int elementDepth = context.XmlTextReader.Depth + 1;
			// A self-closing tag has no children and no separate end tag, so reading on would run
			// into the parent's content.
			if (context.XmlTextReader.IsEmptyElement)
				return;
			while(true)
			{
				// Each pass moves one node forward; nodes deeper than elementDepth, such as the
				// inside of an unknown child, and end tags at elementDepth fall through both
				// branches and are passed over.
				context.XmlTextReader.Read();
				if(context.XmlTextReader.Depth == elementDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					// Pushing the child's name before dispatch labels any error or warning raised
					// while reading it, and the Pop afterwards keeps the context stack balanced
					// for the next sibling.
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if(!ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if(context.XmlTextReader.Depth < elementDepth)
				{
					// A depth below elementDepth means the reader has reached this message's own
					// end tag (depth 3 in the example above), so the element is complete.
					break;
				}
			}
		}


		/// <summary>
		/// Returns true when the current element's name was consumed by the base class or by a case
		/// below; false tells ReadFromXML to report an unknown tag.
		/// </summary>
		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			// The base class gets the first chance, so a base field whose name matched one used
			// here would shadow the case below.
			if(base.ReadFromXMLElem(context))
				return true;
			
			switch(context.XmlTextReader.Name)
			{
				case "actionMode":
					this.ActionMode = XMLTools.ReadMandatoryStringInElement(context);
					return true;
			
			
				case "objectCodeExpression":
					this.ObjectCodeExpression = XMLTools.ReadOptionalStringInElement(context);
					return true;
			
			
				case "objectType":
					// ReadCompatibleObject is given the declared type MCode, which this class then
					// casts to; the object returned may be of a subclass.
					this.ObjectType = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
			
			
				case "parentExpression":
					this.ParentExpression = XMLTools.ReadOptionalStringInElement(context);
					return true;
			
			
				case "orderInParent":
					this.OrderInParent = XMLTools.ReadMandatoryStringInElement(context);
					return true;
			
			
				case "descriptionsExpression":
					// The existing list is passed in and no new list is assigned, so its items are
					// added to this instance's list under "expr" item tags.
					ListTools<MLocalizedString>.ReadListInElement(this.DescriptionsExpression, context, "expr", typeof(MLocalizedString));
					return true;
			
			
				case "cardExpression":
					this.CardExpression = (MIndexCard)XMLTools.ReadCompatibleObject(context, typeof(MIndexCard));
					return true;
			
			
				case "binaryContentMode":
					this.BinaryContentMode = XMLTools.ReadOptionalStringInElement(context);
					return true;
			
			
				case "binaryContentObjectType":
					this.BinaryContentObjectType = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
			
			
				case "binaryContentMinRange":
					this.BinaryContentMinRange = XMLTools.ReadOptionalStringInElement(context);
					return true;
			
			
				case "binaryContentMaxRange":
					this.BinaryContentMaxRange = XMLTools.ReadOptionalStringInElement(context);
					return true;
			
			
				case "binaryContentExpressionMode":
					this.BinaryContentExpressionMode = XMLTools.ReadOptionalStringInElement(context);
					return true;
			
			
				case "binaryContentExpressionBase":
					this.BinaryContentExpressionBase = XMLTools.ReadOptionalStringInElement(context);
					return true;
			
			
				case "binaryContentExpression":
					this.BinaryContentExpression = XMLTools.ReadOptionalStringInElement(context);
					return true;
			
			
				case "binaryContentMimeTypeExpression":
					this.BinaryContentMimeTypeExpression = XMLTools.ReadOptionalStringInElement(context);
					return true;
			
			
				case "binaryContentLanguageExpression":
					this.BinaryContentLanguageExpression = XMLTools.ReadOptionalStringInElement(context);
					return true;
			
			
				case "binaryContentRenditionOptions":
					this.BinaryContentRenditionOptions = (MRenditionOptions)XMLTools.ReadCompatibleObject(context, typeof(MRenditionOptions));
					return true;
			
			
				case "priorityExpression":
					this.PriorityExpression = XMLTools.ReadOptionalStringInElement(context);
					return true;
			
			
				case "securitySettings":
					this.SecuritySettings = (MActionSecuritySettings)XMLTools.ReadCompatibleObject(context, typeof(MActionSecuritySettings));
					return true;
			
			
				case "resultVariableName":
					this.ResultVariableName = XMLTools.ReadOptionalStringInElement(context);
					return true;
			
			
				case "retentionType":
					this.RetentionType = XMLTools.ReadOptionalStringInElement(context);
					return true;
			
			
				case "retentionFixed":
					this.RetentionFixed = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
			
			
				case "retentionExpression":
					this.RetentionExpression = XMLTools.ReadOptionalStringInElement(context);
					return true;
			
			
				case "retVerStarted":
					this.RetVerStarted = XMLTools.ReadOptionalBoolInElement(context);
					return true;
			
			
				case "retentionHold":
					this.RetentionHold = XMLTools.ReadOptionalBoolInElement(context);
					return true;
			
			
				case "retentionRecursive":
					this.RetentionRecursive = XMLTools.ReadOptionalBoolInElement(context);
					return true;
			
				// Unknown names are not consumed here; the caller decides how to report them.
				default:
					return false;
			}
		}

		/// <summary>
		/// Writes the whole message as one element; rootTagOverride lets a containing message name
		/// the element after its own field, otherwise the class name is used.
		/// </summary>
		public override void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
		{
			if(rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MActionCreateObject");
			}

			// The "sdstype" attribute is written only when the runtime type differs from the type
			// the container declared; for example, a field declared as MActionCreateObject that
			// holds a subclass gets the subclass name here.
			if(defaultType != null && !defaultType.Equals(this.GetType())) {
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}


		/// <summary>
		/// Writes base fields first and then this class's fields; the order has no effect on
		/// ReadFromXMLElem, which dispatches on the element name.
		/// </summary>
		protected override void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
			XMLTools.WriteMandatoryStringInElement(this.ActionMode, context, "actionMode");

			XMLTools.WriteOptionalStringInElement(this.ObjectCodeExpression, context, "objectCodeExpression");

			XMLTools.WriteMessageInElement(this.ObjectType, context, "objectType", typeof(MCode));

			XMLTools.WriteOptionalStringInElement(this.ParentExpression, context, "parentExpression");

			XMLTools.WriteMandatoryStringInElement(this.OrderInParent, context, "orderInParent");

			// The descriptions wrapper element is always written, even for an empty list, with one
			// "expr" element per item, matching the item tag the reader expects.
			context.XmlTextWriter.WriteStartElement("descriptionsExpression");
			foreach(MLocalizedString currentItem in this.DescriptionsExpression)
			{
				currentItem.WriteToXML(context, "expr", typeof(MLocalizedString));
			}
			context.XmlTextWriter.WriteEndElement();

			XMLTools.WriteMessageInElement(this.CardExpression, context, "cardExpression", typeof(MIndexCard));

			XMLTools.WriteOptionalStringInElement(this.BinaryContentMode, context, "binaryContentMode");

			XMLTools.WriteMessageInElement(this.BinaryContentObjectType, context, "binaryContentObjectType", typeof(MCode));

			XMLTools.WriteOptionalStringInElement(this.BinaryContentMinRange, context, "binaryContentMinRange");

			XMLTools.WriteOptionalStringInElement(this.BinaryContentMaxRange, context, "binaryContentMaxRange");

			XMLTools.WriteOptionalStringInElement(this.BinaryContentExpressionMode, context, "binaryContentExpressionMode");

			XMLTools.WriteOptionalStringInElement(this.BinaryContentExpressionBase, context, "binaryContentExpressionBase");

			XMLTools.WriteOptionalStringInElement(this.BinaryContentExpression, context, "binaryContentExpression");

			XMLTools.WriteOptionalStringInElement(this.BinaryContentMimeTypeExpression, context, "binaryContentMimeTypeExpression");

			XMLTools.WriteOptionalStringInElement(this.BinaryContentLanguageExpression, context, "binaryContentLanguageExpression");

			XMLTools.WriteMessageInElement(this.BinaryContentRenditionOptions, context, "binaryContentRenditionOptions", typeof(MRenditionOptions));

			XMLTools.WriteOptionalStringInElement(this.PriorityExpression, context, "priorityExpression");

			XMLTools.WriteMessageInElement(this.SecuritySettings, context, "securitySettings", typeof(MActionSecuritySettings));

			XMLTools.WriteOptionalStringInElement(this.ResultVariableName, context, "resultVariableName");

			XMLTools.WriteOptionalStringInElement(this.RetentionType, context, "retentionType");

			XMLTools.WriteMessageInElement(this.RetentionFixed, context, "retentionFixed", typeof(MCode));

			XMLTools.WriteOptionalStringInElement(this.RetentionExpression, context, "retentionExpression");

			XMLTools.WriteOptionalBoolInElement(this.RetVerStarted, context, "retVerStarted");

			XMLTools.WriteOptionalBoolInElement(this.RetentionHold, context, "retentionHold");

			XMLTools.WriteOptionalBoolInElement(this.RetentionRecursive, context, "retentionRecursive");

		}

		/// <summary>
		/// Writes the message as a bare JSON object with no property name, for places such as array
		/// items where the value stands alone.
		/// </summary>
		public override void WriteToJSON(SerializationContext context, Type defaultType) 
		{
			context.JsonTextWriter.WriteStartObject();
			if(defaultType != null && !defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Writes a property name followed by the object, the JSON counterpart of the XML root tag;
		/// rootTagOverride falls back to the class name.
		/// </summary>
		public override void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType) 
		{
			if(rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MActionCreateObject");
			}
			context.JsonTextWriter.WriteStartObject();
			// Same sdstype rule as the XML writer, but here it is written as the object's first
			// property rather than as an attribute.
			if(defaultType != null && !defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}


		/// <summary>
		/// Uses the same field names and order as WriteToXMLElem, so a message gets the same names
		/// in both formats.
		/// </summary>
		protected override void WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);
			JSONTools.WriteMandatoryStringInElement(this.ActionMode, context, "actionMode");
			JSONTools.WriteOptionalStringInElement(this.ObjectCodeExpression, context, "objectCodeExpression");
			JSONTools.WriteMessageInElement(this.ObjectType, context, "objectType", typeof(MCode));
			JSONTools.WriteOptionalStringInElement(this.ParentExpression, context, "parentExpression");
			JSONTools.WriteMandatoryStringInElement(this.OrderInParent, context, "orderInParent");
			// The descriptions are written as an array of bare objects, with no per-item name,
			// even when the list is empty.
			context.JsonTextWriter.WritePropertyName("descriptionsExpression");
			context.JsonTextWriter.WriteStartArray();
			foreach(MLocalizedString currentItem in this.DescriptionsExpression)
			{
				currentItem.WriteToJSON(context, typeof(MLocalizedString));
			}
			context.JsonTextWriter.WriteEndArray();
			JSONTools.WriteMessageInElement(this.CardExpression, context, "cardExpression", typeof(MIndexCard));
			JSONTools.WriteOptionalStringInElement(this.BinaryContentMode, context, "binaryContentMode");
			JSONTools.WriteMessageInElement(this.BinaryContentObjectType, context, "binaryContentObjectType", typeof(MCode));
			JSONTools.WriteOptionalStringInElement(this.BinaryContentMinRange, context, "binaryContentMinRange");
			JSONTools.WriteOptionalStringInElement(this.BinaryContentMaxRange, context, "binaryContentMaxRange");
			JSONTools.WriteOptionalStringInElement(this.BinaryContentExpressionMode, context, "binaryContentExpressionMode");
			JSONTools.WriteOptionalStringInElement(this.BinaryContentExpressionBase, context, "binaryContentExpressionBase");
			JSONTools.WriteOptionalStringInElement(this.BinaryContentExpression, context, "binaryContentExpression");
			JSONTools.WriteOptionalStringInElement(this.BinaryContentMimeTypeExpression, context, "binaryContentMimeTypeExpression");
			JSONTools.WriteOptionalStringInElement(this.BinaryContentLanguageExpression, context, "binaryContentLanguageExpression");
			JSONTools.WriteMessageInElement(this.BinaryContentRenditionOptions, context, "binaryContentRenditionOptions", typeof(MRenditionOptions));
			JSONTools.WriteOptionalStringInElement(this.PriorityExpression, context, "priorityExpression");
			JSONTools.WriteMessageInElement(this.SecuritySettings, context, "securitySettings", typeof(MActionSecuritySettings));
			JSONTools.WriteOptionalStringInElement(this.ResultVariableName, context, "resultVariableName");
			JSONTools.WriteOptionalStringInElement(this.RetentionType, context, "retentionType");
			JSONTools.WriteMessageInElement(this.RetentionFixed, context, "retentionFixed", typeof(MCode));
			JSONTools.WriteOptionalStringInElement(this.RetentionExpression, context, "retentionExpression");
			JSONTools.WriteOptionalBoolInElement(this.RetVerStarted, context, "retVerStarted");
			JSONTools.WriteOptionalBoolInElement(this.RetentionHold, context, "retentionHold");
			JSONTools.WriteOptionalBoolInElement(this.RetentionRecursive, context, "retentionRecursive");
		}


		/// <summary>
		/// Reads properties until the end of the current object; the reader may start on
		/// StartObject, which is not a property name and is simply read past.
		/// </summary>
		public override void ReadFromJSON(DeserializationContext context)
		{
			while(context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if(context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					// Skip, called on a property name, passes over that property's value,
					// including any nested object or array, so an unknown property does not upset
					// the loop.
					if(!ReadFromJSONElem(context))
						context.JsonTextReader.Skip();
				}
				// Advances past the last token a handler consumed; the loop then stops once the
				// object's EndObject is reached.
				context.JsonTextReader.Read();
			}
		}


		/// <summary>
		/// Dispatches on the current property name token and returns false if neither the base nor
		/// this class knows it.
		/// </summary>
		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if(base.ReadFromJSONElem(context))
				return true;
			
			// The reader is on a PropertyName token here, so Value holds the property name.
			switch(context.JsonTextReader.Value.ToString())
			{
				case "actionMode":
					this.ActionMode = JSONTools.ReadMandatoryStringInElement(context);
					return true;
			
			
				case "objectCodeExpression":
					this.ObjectCodeExpression = JSONTools.ReadOptionalStringInElement(context);
					return true;
			
			
				// Nested message fields first move the reader from the property name onto the
				// value's StartObject before ReadCompatibleObject reads it; the string and bool
				// helpers are instead called while still on the property name.
				case "objectType":
					context.JsonTextReader.Read();
					this.ObjectType = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
			
			
				case "parentExpression":
					this.ParentExpression = JSONTools.ReadOptionalStringInElement(context);
					return true;
			
			
				case "orderInParent":
					this.OrderInParent = JSONTools.ReadMandatoryStringInElement(context);
					return true;
			
			
				case "descriptionsExpression":
					// As in the XML path, the existing list instance is filled, not replaced.
					ListTools<MLocalizedString>.ReadListInJsonElement(this.DescriptionsExpression, context, "expr", typeof(MLocalizedString));
					return true;
			
			
				case "cardExpression":
					context.JsonTextReader.Read();
					this.CardExpression = (MIndexCard)JSONTools.ReadCompatibleObject(context, typeof(MIndexCard));
					return true;
			
			
				case "binaryContentMode":
					this.BinaryContentMode = JSONTools.ReadOptionalStringInElement(context);
					return true;
			
			
				case "binaryContentObjectType":
					context.JsonTextReader.Read();
					this.BinaryContentObjectType = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
			
			
				case "binaryContentMinRange":
					this.BinaryContentMinRange = JSONTools.ReadOptionalStringInElement(context);
					return true;
			
			
				case "binaryContentMaxRange":
					this.BinaryContentMaxRange = JSONTools.ReadOptionalStringInElement(context);
					return true;
			
			
				case "binaryContentExpressionMode":
					this.BinaryContentExpressionMode = JSONTools.ReadOptionalStringInElement(context);
					return true;
			
			
				case "binaryContentExpressionBase":
					this.BinaryContentExpressionBase = JSONTools.ReadOptionalStringInElement(context);
					return true;
			
			
				case "binaryContentExpression":
					this.BinaryContentExpression = JSONTools.ReadOptionalStringInElement(context);
					return true;
			
			
				case "binaryContentMimeTypeExpression":
					this.BinaryContentMimeTypeExpression = JSONTools.ReadOptionalStringInElement(context);
					return true;
			
			
				case "binaryContentLanguageExpression":
					this.BinaryContentLanguageExpression = JSONTools.ReadOptionalStringInElement(context);
					return true;
			
			
				case "binaryContentRenditionOptions":
					context.JsonTextReader.Read();
					this.BinaryContentRenditionOptions = (MRenditionOptions)JSONTools.ReadCompatibleObject(context, typeof(MRenditionOptions));
					return true;
			
			
				case "priorityExpression":
					this.PriorityExpression = JSONTools.ReadOptionalStringInElement(context);
					return true;
			
			
				case "securitySettings":
					context.JsonTextReader.Read();
					this.SecuritySettings = (MActionSecuritySettings)JSONTools.ReadCompatibleObject(context, typeof(MActionSecuritySettings));
					return true;
			
			
				case "resultVariableName":
					this.ResultVariableName = JSONTools.ReadOptionalStringInElement(context);
					return true;
			
			
				case "retentionType":
					this.RetentionType = JSONTools.ReadOptionalStringInElement(context);
					return true;
			
			
				case "retentionFixed":
					context.JsonTextReader.Read();
					this.RetentionFixed = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
			
			
				case "retentionExpression":
					this.RetentionExpression = JSONTools.ReadOptionalStringInElement(context);
					return true;
			
			
				case "retVerStarted":
					this.RetVerStarted = JSONTools.ReadOptionalBoolInElement(context);
					return true;
			
			
				case "retentionHold":
					this.RetentionHold = JSONTools.ReadOptionalBoolInElement(context);
					return true;
			
			
				case "retentionRecursive":
					this.RetentionRecursive = JSONTools.ReadOptionalBoolInElement(context);
					return true;
			
				// Unconsumed names fall back to ReadFromJSON, which skips their value.
				default:
					return false;
			}
		}

	}

}
