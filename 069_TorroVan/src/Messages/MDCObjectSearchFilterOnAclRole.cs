/*
 * A search filter that pairs an MCode value, Acl, with a list of per-role-and-user sub-filters. It
 * plugs into the filter tree through MDCObjectSearchFilterBase, and its XML and JSON readers and
 * writers follow the same base-first element dispatch. Acl is read and written as a polymorphic
 * MCode. Each list entry goes through its own writer with MDCObjectSearchFilterOnAclRoleUser as
 * the expected type. computeSimplifiedCopy returns null when both fields are empty, which lets an
 * enclosing group drop it.
 */
using System;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using System.Collections.Generic;

namespace TorroVan.Messages
{
	#pragma warning disable 1591

	[System.SerializableAttribute()]
	public class MDCObjectSearchFilterOnAclRole : MDCObjectSearchFilterBase
	{	
		public MCode Acl;
		public IList<MDCObjectSearchFilterOnAclRoleUser> RoleAndUserFilters = new List<MDCObjectSearchFilterOnAclRoleUser>();

		public MDCObjectSearchFilterOnAclRole() : base()
		{
			InitializeSpecificFields();
		}

		public MDCObjectSearchFilterOnAclRole(MDCObjectSearchFilterOnAclRole toCopy) : base(toCopy)
		{
			// Acl is cloned by constructing a new instance of its runtime type with the old one as
			// the only constructor argument, so a subclass of MCode stays that subclass; Activator
			// throws if that type has no public constructor accepting it.
			Acl = toCopy.Acl == null ? null : (MCode)Activator.CreateInstance(toCopy.Acl.GetType(), toCopy.Acl);
			// Only the list is new; its entries are the same objects as in toCopy.
			RoleAndUserFilters = new List<MDCObjectSearchFilterOnAclRoleUser>(toCopy.RoleAndUserFilters);
		}

		public override void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}


		//
		// XML methods
		//


		public override void ReadFromXML (DeserializationContext context)
		{
			int wholeMessageLevel = context.XmlTextReader.Depth+1;

			// if no content, return
			if (context.XmlTextReader.IsEmptyElement == true)
				return;

			while(true) // should end through return or break
			{
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == wholeMessageLevel && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element) 
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (ReadFromXMLElem(context) == false)
					{
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					context.ErrorBag.PopContext();
				}
				else
				{
					if (context.XmlTextReader.Depth < wholeMessageLevel) // we have left the current tag
						break;
				}
			}
		}

		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			if (base.ReadFromXMLElem(context)) return true;
			switch(context.XmlTextReader.Name)
			{
				case "acl":
					 // ReadCompatibleObject is given MCode as the expected type, and the cast back
					 // throws if the object it builds is not an MCode.
					 Acl = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "roleAndUserFilters":
					ListTools<MDCObjectSearchFilterOnAclRoleUser>.ReadListInElement(RoleAndUserFilters, context, "roleAndUserFilter", typeof(MDCObjectSearchFilterOnAclRoleUser));
					return true;
			}
			return false;
		}

		public override void WriteToXML (SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MDCObjectSearchFilterOnAclRole");
			if (defaultType != null && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected override void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
			// Acl is written with MCode as the expected type, the same type the readers pass.
			XMLTools.WriteMessageInElement(Acl, context, "acl", typeof(MCode));
			// The wrapper element is always written, with one roleAndUserFilter element per entry,
			// even when the list is empty.
			context.XmlTextWriter.WriteStartElement("roleAndUserFilters");
			foreach(IMessage elem in RoleAndUserFilters)
			{
				elem.WriteToXML(context, "roleAndUserFilter", typeof(MDCObjectSearchFilterOnAclRoleUser));
			}
			context.XmlTextWriter.WriteEndElement();
		}

		//
		// Json methods
		//

		public override void WriteToJSON(SerializationContext context, System.Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		public override void WriteToJSON (SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (rootTagOverride != null) // in case we need to override the class name as it is known
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MDCObjectSearchFilterOnAclRole");
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(this.GetType()))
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
			JSONTools.WriteMessageInElement(Acl, context, "acl", typeof(MCode));
			
			context.JsonTextWriter.WritePropertyName("roleAndUserFilters");
			context.JsonTextWriter.WriteStartArray();
			foreach(IMessage elem in RoleAndUserFilters)
			{
				// Uses the overload without a property name, because array entries have none.
				elem.WriteToJSON(context, typeof(MDCObjectSearchFilterOnAclRoleUser));
			}
			context.JsonTextWriter.WriteEndArray();
		}

		public override void ReadFromJSON (DeserializationContext context)
		{
			while(context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject) // check for end of current object
			{
				if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
				{
					if (ReadFromJSONElem(context) == false)
						context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}

		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context)) return true;
			switch(context.JsonTextReader.Value.ToString())
			{
				case "acl": {
					// Unlike the list case, this one moves the reader off the property name onto
					// its value before ReadCompatibleObject runs.
					context.JsonTextReader.Read();
					Acl = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true; }
				case "roleAndUserFilters":
					ListTools<MDCObjectSearchFilterOnAclRoleUser>.ReadListInJsonElement(RoleAndUserFilters, context, "roleAndUserFilter", typeof(MDCObjectSearchFilterOnAclRoleUser));
					return true;
			}
			return false;
		}

		public override MDCObjectSearchFilterBase computeSimplifiedCopy()
		{
			// Null only when there is neither an Acl nor any role-and-user filter; either one
			// alone keeps the filter, and a null list counts as empty.
			if (this.Acl == null && (this.RoleAndUserFilters == null || this.RoleAndUserFilters.Count == 0))
				return null;

			// The copy refers to the same Acl object and the same list instance as this filter,
			// not to copies, so a change made to either through the copy is seen by the original
			// too.
			MDCObjectSearchFilterOnAclRole newFilter = new MDCObjectSearchFilterOnAclRole()
			{
				Acl = this.Acl,
				RoleAndUserFilters = this.RoleAndUserFilters
			};
			
			return newFilter;
		}
	}

	#pragma warning restore 1591
}
