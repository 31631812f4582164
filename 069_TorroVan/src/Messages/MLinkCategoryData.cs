/*
 * Defines link-category messages and how each is written to and read back from XML and JSON.
 * MLinkCategoryData holds the shared fields, MLinkCategoryCreateData adds Code, MLinkCategoryInfo
 * adds State, and MLinkCategoryRule is the element type of the Rules list. Each public writer
 * opens the wrapper element or object, marks the runtime type with "sdstype" when needed, and
 * calls a virtual *Elem method; overrides call base first and then append their own field. Each
 * reader walks the children of the current element or object and dispatches by name to a virtual
 * *Elem method, which tries the base class's names before its own.
 */
using System;
using System.Xml;
using System.Collections.Generic;
using TorroVan.Messages;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	/// <summary>
	/// Base message for a link category: four flags plus localized descriptions, inverse
	/// descriptions and rules, all as public fields.
	/// </summary>
	[Serializable]
	public class MLinkCategoryData : IMessage
	{
		public bool AppearsInTreeview;
		public bool InverseAppearsInTreeview;
		public bool Directional;
		public bool ConstraintFree;
		/// <summary>
		/// The three lists are created here so that a default-constructed instance can be written
		/// at once; the writers iterate them with foreach, which would throw on null.
		/// </summary>
		public IList<MLocalizedDescription> Descriptions = new List<MLocalizedDescription>();
		public IList<MLocalizedDescription> InverseDescriptions = new List<MLocalizedDescription>();
		public IList<MLinkCategoryRule> Rules = new List<MLinkCategoryRule>();

		public MLinkCategoryData() 
		{
			InitializeSpecificFields();
		}


		/// <summary>
		/// Gives the copy its own list objects, so adding or removing entries does not affect the
		/// source. The entries themselves are added as they are, without calling their copy
		/// constructors, unlike Code and State in the subclasses. A null toCopy throws on the first
		/// line.
		/// </summary>
		public MLinkCategoryData(MLinkCategoryData toCopy)
		{
			Descriptions = new List<MLocalizedDescription>(toCopy.Descriptions);
			InverseDescriptions = new List<MLocalizedDescription>(toCopy.InverseDescriptions);
			AppearsInTreeview = toCopy.AppearsInTreeview;
			InverseAppearsInTreeview = toCopy.InverseAppearsInTreeview;
			Directional = toCopy.Directional;
			ConstraintFree = toCopy.ConstraintFree;
			Rules = new List<MLinkCategoryRule>(toCopy.Rules);
		}


		/// <summary>
		/// Calls this class's own InitializeSpecificFields, which is private and not virtual;
		/// overrides call base.Initialize() first, so each layer runs its own version from the base
		/// downward.
		/// </summary>
		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}


		private void InitializeSpecificFields()
		{
		}


		/// <summary>
		/// Expects the reader to be on this message's start tag. iNestingDepth is the depth of its
		/// direct children: a start tag at depth 2 gives 3. An empty element has no content, so it
		/// returns without moving the reader.
		/// </summary>
		public virtual void ReadFromXML(DeserializationContext context)
		{
			int iNestingDepth = context.XmlTextReader.Depth+1;
			if(context.XmlTextReader.IsEmptyElement)
				return;

			// Reads node by node. Direct child elements are dispatched; nodes deeper than
			// iNestingDepth, such as the inside of an unknown tag, are passed over without action.
			// The loop stops on the first node shallower than the children, which is this
			// element's end tag.
			while(true)
			{ // Read msg content:
				context.XmlTextReader.Read();
				if(context.XmlTextReader.Depth == iNestingDepth  &&  context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					// The tag name is pushed so any entry added while reading this child is
					// recorded under it; the pop after dispatch keeps push and pop paired even
					// when the tag is unknown.
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if(!ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
					continue;
				}
				if(context.XmlTextReader.Depth < iNestingDepth) // while /msg/xyz
					break;
			}
		}


		/// <summary>
		/// Returns true when the tag belongs to this class and has been read; false lets an
		/// override try its own names or makes the caller log the tag as unknown. Names match
		/// exactly and case-sensitively. If a tag repeats, the later value of a flag replaces the
		/// earlier one.
		/// </summary>
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			switch(context.XmlTextReader.Name)
			{
			case "descriptions":
				// The existing list is passed in, with "description" as the tag of each item
				// inside the wrapper element.
				ListTools<MLocalizedDescription>.ReadListInElement(Descriptions, context, "description", typeof(MLocalizedDescription));
				return true;
			case "inverseDescriptions":
				ListTools<MLocalizedDescription>.ReadListInElement(InverseDescriptions, context, "inverseDescription", typeof(MLocalizedDescription));
				return true;
			case "appearsInTreeview": // bool
				AppearsInTreeview = XMLTools.ReadMandatoryBoolInElement(context);
				return true;
			case "inverseAppearsInTreeview": // bool
				InverseAppearsInTreeview = XMLTools.ReadMandatoryBoolInElement(context);
				return true;
			case "directional": // bool
				Directional = XMLTools.ReadMandatoryBoolInElement(context);
				return true;
			case "constraintFree": // bool
				ConstraintFree = XMLTools.ReadMandatoryBoolInElement(context);
				return true;
			case "rules":
				ListTools<MLinkCategoryRule>.ReadListInElement(Rules, context, "rule", typeof(MLinkCategoryRule));
				return true;
			}
			return false;
		}


		/// <summary>
		/// rootTagOverride lets an enclosing message choose the element name; null uses the class
		/// name. Because WriteToXMLElem is virtual, a subclass instance written through this method
		/// still emits all of its fields.
		/// </summary>
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MLinkCategoryData");

			// "sdstype" is written only when a declared type is given and differs from the runtime
			// type. Example: an MLinkCategoryInfo written where MLinkCategoryData is declared gets
			// sdstype="MLinkCategoryInfo". A null defaultType never writes it.
			if (defaultType != null  &&  !defaultType.Equals(GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

			WriteToXMLElem(context);

			context.XmlTextWriter.WriteEndElement();
		}


		/// <summary>
		/// Writes descriptions, inverse descriptions, the four flags and rules, in that order. An
		/// empty list still produces its empty wrapper element. The reader dispatches by name, so
		/// it does not depend on this order.
		/// </summary>
		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			context.XmlTextWriter.WriteStartElement("descriptions");
			foreach(MLocalizedDescription obj in Descriptions)
				obj.WriteToXML(context, "description", typeof(MLocalizedDescription));
			context.XmlTextWriter.WriteEndElement();

			context.XmlTextWriter.WriteStartElement("inverseDescriptions");
			foreach(MLocalizedDescription obj in InverseDescriptions)
				obj.WriteToXML(context, "inverseDescription", typeof(MLocalizedDescription));
			context.XmlTextWriter.WriteEndElement();

			XMLTools.WriteMandatoryBoolInElement(AppearsInTreeview, context, "appearsInTreeview");
			XMLTools.WriteMandatoryBoolInElement(InverseAppearsInTreeview, context, "inverseAppearsInTreeview");
			XMLTools.WriteMandatoryBoolInElement(Directional, context, "directional");
			XMLTools.WriteMandatoryBoolInElement(ConstraintFree, context, "constraintFree");

			context.XmlTextWriter.WriteStartElement("rules");
			foreach(MLinkCategoryRule obj in Rules)
				obj.WriteToXML(context, "rule", typeof(MLinkCategoryRule));
			context.XmlTextWriter.WriteEndElement();
		}


		/// <summary>
		/// Writes an unnamed object, as needed for an array element. The list writers in
		/// WriteToJSONElem use this overload, while the one taking rootTagOverride writes a
		/// property name first, for a member of an enclosing object.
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
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MLinkCategoryData");

			context.JsonTextWriter.WriteStartObject();

			if (defaultType != null  &&  !defaultType.Equals(GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
			}

			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();
		}


		/// <summary>
		/// JSON counterpart of WriteToXMLElem, with the same field order. Each list becomes a named
		/// array whose elements are unnamed objects.
		/// </summary>
		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			context.JsonTextWriter.WritePropertyName("descriptions");
            context.JsonTextWriter.WriteStartArray();
			foreach(MLocalizedDescription obj in Descriptions)
				obj.WriteToJSON(context, typeof(MLocalizedDescription));
			context.JsonTextWriter.WriteEndArray();

			context.JsonTextWriter.WritePropertyName("inverseDescriptions");
            context.JsonTextWriter.WriteStartArray();
			foreach(MLocalizedDescription obj in InverseDescriptions)
				obj.WriteToJSON(context, typeof(MLocalizedDescription));
			context.JsonTextWriter.WriteEndArray();

			JSONTools.WriteMandatoryBoolInElement(AppearsInTreeview, context, "appearsInTreeview");
			JSONTools.WriteMandatoryBoolInElement(InverseAppearsInTreeview, context, "inverseAppearsInTreeview");
			JSONTools.WriteMandatoryBoolInElement(Directional, context, "directional");
			JSONTools.WriteMandatoryBoolInElement(ConstraintFree, context, "constraintFree");

			context.JsonTextWriter.WritePropertyName("rules");
            context.JsonTextWriter.WriteStartArray();
			foreach(MLinkCategoryRule obj in Rules)
				obj.WriteToJSON(context, typeof(MLinkCategoryRule));
			context.JsonTextWriter.WriteEndArray();
		}


		/// <summary>
		/// Loops until the current token is the object's EndObject, handling each property name. An
		/// unknown property is passed to Skip, which on a property-name token reads past the
		/// property's whole value, nested objects included. The Read at the end of each pass then
		/// moves to the next token, so the loop never tests the same property twice.
		/// </summary>
		public virtual void ReadFromJSON(DeserializationContext context)
		{
			while(context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if(context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{ // Read msg content:
					if (!ReadFromJSONElem(context))
					{
                        context.JsonTextReader.Skip();
					}
				}
                context.JsonTextReader.Read();
            }
        }


		/// <summary>
		/// The property name is the token's Value. The list and flag helpers receive the reader
		/// still on the property name, while the object-valued cases in the subclasses and in
		/// MLinkCategoryRule first call Read to move onto the value.
		/// </summary>
		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			switch(context.JsonTextReader.Value.ToString())
			{
			case "descriptions":
				ListTools<MLocalizedDescription>.ReadListInJsonElement(Descriptions, context, "description", typeof(MLocalizedDescription));
				return true;
			case "inverseDescriptions":
				ListTools<MLocalizedDescription>.ReadListInJsonElement(InverseDescriptions, context, "inverseDescription", typeof(MLocalizedDescription));
				return true;
			case "appearsInTreeview": // bool
				AppearsInTreeview = JSONTools.ReadMandatoryBoolInElement(context);
				return true;
			case "inverseAppearsInTreeview": // bool
				InverseAppearsInTreeview = JSONTools.ReadMandatoryBoolInElement(context);
				return true;
			case "directional": // bool
				Directional = JSONTools.ReadMandatoryBoolInElement(context);
				return true;
			case "constraintFree": // bool
				ConstraintFree = JSONTools.ReadMandatoryBoolInElement(context);
				return true;
			case "rules":
				ListTools<MLinkCategoryRule>.ReadListInJsonElement(Rules, context, "rule", typeof(MLinkCategoryRule));
				return true;
			}
			return false;
		}
	}

	/// <summary>
	/// Adds Code to the base fields. Construction runs the base constructor first, which runs the
	/// base's private InitializeSpecificFields, and then this class's.
	/// </summary>
	[Serializable]
	public class MLinkCategoryCreateData : MLinkCategoryData
	{
		public MCode Code;

		public MLinkCategoryCreateData() : base()
		{
			InitializeSpecificFields();
		}


		public MLinkCategoryCreateData(MLinkCategoryCreateData toCopy) : base(toCopy)
		{
			// Activator.CreateInstance calls the constructor of Code's runtime type that takes one
			// argument of that type. The copy therefore keeps the subclass of the original, and a
			// null Code stays null.
			Code = toCopy.Code != null ? (MCode) Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null;
		}


		public override void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}


		private void InitializeSpecificFields()
		{
		}


		/// <summary>
		/// Same traversal as the base version. In both versions ReadFromXMLElem resolves to the
		/// most derived override, so "code" is recognized either way.
		/// </summary>
		public override void ReadFromXML(DeserializationContext context)
		{
			int iNestingDepth = context.XmlTextReader.Depth+1;
			if(context.XmlTextReader.IsEmptyElement)
				return;

			while(true)
			{ // Read msg content:
				context.XmlTextReader.Read();
				if(context.XmlTextReader.Depth == iNestingDepth  &&  context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if(!ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
					continue;
				}
				if(context.XmlTextReader.Depth < iNestingDepth) // while /msg/xyz
					break;
			}
		}


		/// <summary>
		/// Base names are tried first, so only a tag the base does not know reaches the "code"
		/// case. Any other tag returns false, which lets a further override try it or makes the
		/// caller log it as unknown.
		/// </summary>
		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			if(base.ReadFromXMLElem(context))
				return true;
			switch(context.XmlTextReader.Name)
			{
			case "code":
				// ReadCompatibleObject is given MCode as the expected type.
				Code = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			}
			return false;
		}


		/// <summary>
		/// Same structure as the base writer; only the default element name differs.
		/// </summary>
		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MLinkCategoryCreateData");

			if (defaultType != null  &&  !defaultType.Equals(GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

			WriteToXMLElem(context);

			context.XmlTextWriter.WriteEndElement();
		}


		/// <summary>
		/// Code is written after every base element, so the output is the base fields followed by
		/// "code".
		/// </summary>
		protected override void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
			XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
		}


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
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MLinkCategoryCreateData");

			context.JsonTextWriter.WriteStartObject();

			if (defaultType != null  &&  !defaultType.Equals(GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
			}

			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();
		}


		/// <summary>
		/// Mirrors the XML order: the base properties, then "code".
		/// </summary>
		protected override void WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);
			JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
		}


		public override void ReadFromJSON(DeserializationContext context)
		{
			while(context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if(context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{ // Read msg content:
					if (!ReadFromJSONElem(context))
					{
                        context.JsonTextReader.Skip();
					}
				}
                context.JsonTextReader.Read();
            }
        }


		/// <summary>
		/// After the base cases fail, "code" is the only extra name. The Read moves the reader from
		/// the property name onto the value before the object is read.
		/// </summary>
		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if(base.ReadFromJSONElem(context))
				return true;
			switch(context.JsonTextReader.Value.ToString())
			{
			case "code":
				context.JsonTextReader.Read();
				Code = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			}
			return false;
		}
	}

	/// <summary>
	/// Adds State on top of MLinkCategoryCreateData. Each layer's *Elem methods call base first, so
	/// output order is the base fields, then code, then state.
	/// </summary>
	[Serializable]
	public class MLinkCategoryInfo : MLinkCategoryCreateData
	{
		public MState State;

		public MLinkCategoryInfo() : base()
		{
			InitializeSpecificFields();
		}


		public MLinkCategoryInfo(MLinkCategoryInfo toCopy) : base(toCopy)
		{
			// Copies State the same way Code is copied: through the runtime type's one-argument
			// constructor, with null kept as null.
			State = toCopy.State != null ? (MState) Activator.CreateInstance(toCopy.State.GetType(), toCopy.State) : null;
		}


		public override void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}


		private void InitializeSpecificFields()
		{
		}


		/// <summary>
		/// Same traversal as the base version. Dispatch reaches the MLinkCategoryData names first,
		/// then "code", then "state".
		/// </summary>
		public override void ReadFromXML(DeserializationContext context)
		{
			int iNestingDepth = context.XmlTextReader.Depth+1;
			if(context.XmlTextReader.IsEmptyElement)
				return;

			while(true)
			{ // Read msg content:
				context.XmlTextReader.Read();
				if(context.XmlTextReader.Depth == iNestingDepth  &&  context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if(!ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
					continue;
				}
				if(context.XmlTextReader.Depth < iNestingDepth) // while /msg/xyz
					break;
			}
		}


		/// <summary>
		/// Lookup chain: MLinkCategoryData tags, then "code" in the parent class, then "state"
		/// here; anything else returns false.
		/// </summary>
		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			if(base.ReadFromXMLElem(context))
				return true;
			switch(context.XmlTextReader.Name)
			{
			case "state":
				State = (MState) XMLTools.ReadCompatibleObject(context, typeof(MState));
				return true;
			}
			return false;
		}


		/// <summary>
		/// Same as the parent writers except for the default element name.
		/// </summary>
		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MLinkCategoryInfo");

			if (defaultType != null  &&  !defaultType.Equals(GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

			WriteToXMLElem(context);

			context.XmlTextWriter.WriteEndElement();
		}


		protected override void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
			XMLTools.WriteMessageInElement(State, context, "state", typeof(MState));
		}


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
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MLinkCategoryInfo");

			context.JsonTextWriter.WriteStartObject();

			if (defaultType != null  &&  !defaultType.Equals(GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
			}

			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();
		}


		/// <summary>
		/// The "state" property follows all properties written by the parent chain.
		/// </summary>
		protected override void WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);
			JSONTools.WriteMessageInElement(State, context, "state", typeof(MState));
		}


		public override void ReadFromJSON(DeserializationContext context)
		{
			while(context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if(context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{ // Read msg content:
					if (!ReadFromJSONElem(context))
					{
                        context.JsonTextReader.Skip();
					}
				}
                context.JsonTextReader.Read();
            }
        }


		/// <summary>
		/// Like "code", "state" advances past the property name before reading the object. Any name
		/// not matched by the parent chain or here returns false, so ReadFromJSON skips it.
		/// </summary>
		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if(base.ReadFromJSONElem(context))
				return true;
			switch(context.JsonTextReader.Value.ToString())
			{
			case "state":
				context.JsonTextReader.Read();
				State = (MState) JSONTools.ReadCompatibleObject(context, typeof(MState));
				return true;
			}
			return false;
		}
	}

	/// <summary>
	/// One entry of MLinkCategoryData.Rules, pairing a source and a destination MCode. It
	/// implements IMessage directly and has no subclass here.
	/// </summary>
	[Serializable]
	public class MLinkCategoryRule : IMessage
	{
		public MCode SourceObjectType;
		public MCode DestinationObjectType;

		public MLinkCategoryRule() 
		{
			InitializeSpecificFields();
		}


		public MLinkCategoryRule(MLinkCategoryRule toCopy)
		{
			// Each code is copied through its runtime type's one-argument constructor; a null code
			// stays null.
			SourceObjectType = toCopy.SourceObjectType != null ? (MCode) Activator.CreateInstance(toCopy.SourceObjectType.GetType(), toCopy.SourceObjectType) : null;
			DestinationObjectType = toCopy.DestinationObjectType != null ? (MCode) Activator.CreateInstance(toCopy.DestinationObjectType.GetType(), toCopy.DestinationObjectType) : null;
		}


		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}


		private void InitializeSpecificFields()
		{
		}


		/// <summary>
		/// Same child-element traversal as MLinkCategoryData.ReadFromXML.
		/// </summary>
		public virtual void ReadFromXML(DeserializationContext context)
		{
			int iNestingDepth = context.XmlTextReader.Depth+1;
			if(context.XmlTextReader.IsEmptyElement)
				return;

			while(true)
			{ // Read msg content:
				context.XmlTextReader.Read();
				if(context.XmlTextReader.Depth == iNestingDepth  &&  context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if(!ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
					continue;
				}
				if(context.XmlTextReader.Depth < iNestingDepth) // while /msg/xyz
					break;
			}
		}


		/// <summary>
		/// Recognizes only the two code tags; anything else returns false and is logged by the
		/// caller as an unknown tag.
		/// </summary>
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			switch(context.XmlTextReader.Name)
			{
			case "sourceObjectType": // MCode
				SourceObjectType = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			case "destinationObjectType": // MCode
				DestinationObjectType = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			}
			return false;
		}


		/// <summary>
		/// The parent writes each rule with tag "rule" and default type MLinkCategoryRule, so for a
		/// plain rule "sdstype" is left out.
		/// </summary>
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MLinkCategoryRule");

			if (defaultType != null  &&  !defaultType.Equals(GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

			WriteToXMLElem(context);

			context.XmlTextWriter.WriteEndElement();
		}


		/// <summary>
		/// Source is written before destination; either is passed to the helper even when null.
		/// </summary>
		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			XMLTools.WriteMessageInElement(SourceObjectType, context, "sourceObjectType", typeof(MCode));
			XMLTools.WriteMessageInElement(DestinationObjectType, context, "destinationObjectType", typeof(MCode));
		}


		/// <summary>
		/// The unnamed-object overload used for elements of the parent's "rules" array.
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
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MLinkCategoryRule");

			context.JsonTextWriter.WriteStartObject();

			if (defaultType != null  &&  !defaultType.Equals(GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
			}

			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();
		}


		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			JSONTools.WriteMessageInElement(SourceObjectType, context, "sourceObjectType", typeof(MCode));
			JSONTools.WriteMessageInElement(DestinationObjectType, context, "destinationObjectType", typeof(MCode));
		}


		/// <summary>
		/// Same property loop as MLinkCategoryData.ReadFromJSON. Unknown names are skipped with
		/// their values.
		/// </summary>
		public virtual void ReadFromJSON(DeserializationContext context)
		{
			while(context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if(context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{ // Read msg content:
					if (!ReadFromJSONElem(context))
					{
                        context.JsonTextReader.Skip();
					}
				}
                context.JsonTextReader.Read();
            }
        }


		/// <summary>
		/// Both cases move onto the value before ReadCompatibleObject, matching the "code" and
		/// "state" cases of the message classes.
		/// </summary>
		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			switch(context.JsonTextReader.Value.ToString())
			{
			case "sourceObjectType": // MCode
				context.JsonTextReader.Read();
				SourceObjectType = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			case "destinationObjectType": // MCode
				context.JsonTextReader.Read();
				DestinationObjectType = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			}
			return false;
		}
	}
}
