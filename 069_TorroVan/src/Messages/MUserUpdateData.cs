/*
 * Adds an authentication method code, an index card, a list of user group codes and a list of
 * security rules on top of MUserBaseData, with XML and JSON readers and writers in the same
 * pattern. Each overridden dispatcher and field writer runs the base version first and then these
 * four fields, so every level of the chain is covered. Output puts the inherited fields first,
 * then userGroups, securityRules, authenticationMethod and indexCard. Reading matches by name, so
 * input order does not matter.
 */
using System;
using System.Collections.Generic;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using System.Xml;

namespace TorroVan.Messages
{

	[System.Serializable]
	public class MUserUpdateData : MUserBaseData
	{

		public MCode AuthenticationMethod;
		public MIndexCard IndexCard;
		public IList<MCode> UserGroups = new List<MCode>();
		public IList<MSecurityRule> SecurityRules = new List<MSecurityRule>();
		public MUserUpdateData() : base()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// The base copy constructor copies the inherited fields. The lists are rebuilt with the
		/// source's elements. AuthenticationMethod and IndexCard are cloned through their runtime
		/// type's constructor, which keeps subclass types, and nulls stay null.
		/// </summary>
		public MUserUpdateData(MUserUpdateData toCopy) : base(toCopy)
		{
			UserGroups = new List<MCode>(toCopy.UserGroups);
			SecurityRules = new List<MSecurityRule>(toCopy.SecurityRules);
			AuthenticationMethod = (toCopy.AuthenticationMethod  != null) ? (MCode)Activator.CreateInstance(toCopy.AuthenticationMethod.GetType(), toCopy.AuthenticationMethod) : null;
			IndexCard = (toCopy.IndexCard  != null) ? (MIndexCard)Activator.CreateInstance(toCopy.IndexCard.GetType(), toCopy.IndexCard) : null;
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
		/// Example: with the element at depth 1, childDepth is 2. The userGroups wrapper at depth 2
		/// is dispatched, its userGroup items at depth 3 are not, and this element's end tag stops
		/// the loop.
		/// </summary>
		public override void ReadFromXML(DeserializationContext context)
		{
			// Read all children in this element
			int childDepth = context.XmlTextReader.Depth + 1;
			// A self-closing element has no children and no end tag, so the loop must not start.
			if (context.XmlTextReader.IsEmptyElement) return;
			
			while (true)
			{
				context.XmlTextReader.Read();
				// If we found a child node
				if (context.XmlTextReader.Depth == childDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!ReadFromXMLElem(context))
					{
						// An unrecognised tag only adds a warning under its own name, and reading
						// carries on with the next sibling.
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < childDepth)
				{
					break;
				}
			}
		}

		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			// Inherited names are tried first. A base match returns at once without checking the
			// cases below.
			if (base.ReadFromXMLElem(context)) return true;

			switch (context.XmlTextReader.Name)
			{
				case "userGroups":
					ListTools<MCode>.ReadListInElement(UserGroups, context, "userGroup", typeof(MCode));
					return true;
				case "securityRules":
					ListTools<MSecurityRule>.ReadListInElement(SecurityRules, context, "securityRule", typeof(MSecurityRule));
					return true;
				case "authenticationMethod":
					AuthenticationMethod = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "indexCard":
					IndexCard = (MIndexCard)XMLTools.ReadCompatibleObject(context, typeof(MIndexCard));
					return true;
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
				context.XmlTextWriter.WriteStartElement("MUserUpdateData");
			}

			// Example: a MUserCreateData instance written with defaultType MUserUpdateData gets
			// sdstype="MUserCreateData". With a null defaultType, no attribute is written.
			if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}

			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected override void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
			// The wrappers are written even when a list is empty. Each item gets its item tag and
			// the list's declared type as default, so only subclass items carry sdstype.
			context.XmlTextWriter.WriteStartElement("userGroups");
			foreach (MCode el in UserGroups)
			{
				el.WriteToXML(context, "userGroup", typeof(MCode));
			}
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("securityRules");
			foreach (MSecurityRule el in SecurityRules)
			{
				el.WriteToXML(context, "securityRule", typeof(MSecurityRule));
			}
			context.XmlTextWriter.WriteEndElement();
			XMLTools.WriteMessageInElement(AuthenticationMethod, context, "authenticationMethod", typeof(MCode));
			XMLTools.WriteMessageInElement(IndexCard, context, "indexCard", typeof(MIndexCard));
		}

		public override void WriteToJSON(SerializationContext context, Type defaultType )
		{
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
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
				context.JsonTextWriter.WritePropertyName("MUserUpdateData");
			}
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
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
			context.JsonTextWriter.WritePropertyName("userGroups");
			context.JsonTextWriter.WriteStartArray();
			foreach (MCode el in UserGroups)
			{
				el.WriteToJSON(context, typeof(MCode));
			}
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("securityRules");
			context.JsonTextWriter.WriteStartArray();
			foreach (MSecurityRule el in SecurityRules)
			{
				el.WriteToJSON(context, typeof(MSecurityRule));
			}
			context.JsonTextWriter.WriteEndArray();
			JSONTools.WriteMessageInElement(AuthenticationMethod, context, "authenticationMethod", typeof(MCode));
			JSONTools.WriteMessageInElement(IndexCard, context, "indexCard", typeof(MIndexCard));
		}
		/// <summary>
		/// Every pass ends with Read, so each handled property must leave the reader on the last
		/// token of its value. The loop exits on this object's EndObject.
		/// </summary>
		public override void ReadFromJSON(DeserializationContext context)
		{
			// go inside
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				// Skip consumes the whole value of an unknown property, so a nested object inside
				// it cannot be mistaken for this object's end.
				if ((context.JsonTextReader.TokenType == JsonToken.PropertyName) && (!ReadFromJSONElem(context)))
				{
					// if we get here, then the current element was not processed
					context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}

		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context)) return true;
			switch (context.JsonTextReader.Value.ToString())
			{
				case "userGroups": 
					// Lists are read while the reader is still on the property name. The single
					// objects below first step onto their value with Read.
					ListTools<MCode>.ReadListInJsonElement(UserGroups, context, "userGroup", typeof(MCode));
					return true;
				case "securityRules": 
					ListTools<MSecurityRule>.ReadListInJsonElement(SecurityRules, context, "securityRule", typeof(MSecurityRule));
					return true;
				case "authenticationMethod": 
					context.JsonTextReader.Read();
					AuthenticationMethod = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "indexCard": 
					context.JsonTextReader.Read();
					IndexCard = (MIndexCard)JSONTools.ReadCompatibleObject(context, typeof(MIndexCard));
					return true;
			}
			return false;
		}
	}
}
