using System;
using System.Collections.Generic;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using System.Xml;

namespace TorroVan.Messages
{
	/// <summary xml:lang="en">
	/// <para>Embedded container for an ACL entry rule (MAccessControlListEntry).</para>
	/// <para>The ACL entry declares the access right for an actor. In all editions, an actor is either a user or a group. 
	/// In the Extended and the Max editions, an actor can also be a role.</para>
	/// <para>Correspondence between user/group/role and MCode is the following:</para>
	/// <para> - World: no user specified, no group specified, and no role specified</para>
	/// <para> - Role: no user specified, no group specified, and a role specified</para>
	/// <para> - User: a user specified, no group specified, and no role specified</para>
	/// <para> - Group: no user specified, a group specified, and no role specified</para>
	/// <para>Since it derives from MSecurityRule, this message may embed access rights for all Admin, Object and ObjectClass/ObjectType resources.</para>
	/// </summary> 
	[Serializable]
	public class MAccessControlListEntryData : MSecurityRule
	{
		/// <summary xml:lang='en'> World access (Anonymous access) on the AccessControlList</summary>
		public static readonly string TYPE_WORLD = "W";
		/// <summary xml:lang='en'> Role based access on the AccessControlList</summary>
		public static readonly string TYPE_ROLE = "R";
		/// <summary xml:lang='en'> Group based access on the AccessControlList</summary>
		public static readonly string TYPE_USER_GROUP = "G";
		/// <summary xml:lang='en'> User based access on the AccessControlList</summary>
		public static readonly string TYPE_USER = "U";
		/// <summary xml:lang='en'> List of all expected values for {@link #type}</summary>
		public static readonly string[] ALL_TYPE = new string[] { TYPE_WORLD, TYPE_ROLE, TYPE_USER_GROUP, TYPE_USER };

		/// <summary xml:lang="en">Access control list entry type. If W then the ACL entry defines the WORLD/ANONYMOUS access rights for the ACL, and 'user', 'group' and 'role' are omitted. If R then the ACL entry defines the ROLES access rights for the ACL, and 'user' and 'group' must be omitted but 'role' MUST be filled. If G then the ACL entry defines the GROUPS access rights for the ACL, and 'role' must be omitted but 'user' and 'group' MUST be filled. If U then the ACL entry defines the USERS access rights for the ACL, and 'user' MUST be filled while 'group' and 'role' can be omitted. Values : W; R; G; U.</summary>
		public string Type;	// enum
		/// <summary xml:lang="en">
		/// <para>Object identifier of a user. The user must exist in the access control slot.</para>
		/// <para>Depending on the ‘type’, this value may or may not be provided.</para>
		/// </summary> 
		public MCode User;
		/// <summary xml:lang="en">
		/// <para>Object identifier of a user group. The user group must exist in the access control slot.</para>
		/// <para>Depending on the ‘type’, this value may or may not be provided.</para>
		/// </summary> 
		public MCode Group;
		/// <summary xml:lang="en">
		/// <para>Object identifier of a specific role. The role must exist in the access control slot.</para>
		/// <para>Depending on the ‘type’, this value may or may not be provided.</para>
		/// </summary> 
		public MCode Role;

		/// <summary>
		/// This constructor initializes all the attributes to their default values.
		/// </summary>
		public MAccessControlListEntryData() : base()
		{
			// This is empty and private, so each class resets only its own fields, while the base
			// constructor handles the base fields.
			InitializeSpecificFields();
		}

		/// <summary>
		/// This constructor initializes all the attributes from a given instance
		/// </summary>
		/// <param name="toCopy">This instance is read and its attributes are recursively copied.</param>
		public MAccessControlListEntryData(MAccessControlListEntryData toCopy) : base(toCopy)
		{
			Type = toCopy.Type;
			// The copy is created with the runtime type of the source, so subclasses of MCode keep
			// their type. That type must have a constructor taking one instance of itself. A null
			// source stays null.
			User = toCopy.User != null ? (MCode) Activator.CreateInstance(toCopy.User.GetType(), new object[] {toCopy.User}) : null;
			Group = toCopy.Group != null ? (MCode) Activator.CreateInstance(toCopy.Group.GetType(), new object[] {toCopy.Group}) : null;
			Role = toCopy.Role != null ? (MCode) Activator.CreateInstance(toCopy.Role.GetType(), new object[] {toCopy.Role}) : null;
		}

		/// <summary>
		/// This method initializes all the attributes of the message
		/// </summary>
		public override void Initialize()
		{
			// Base fields are reset first, then this class's fields.
			base.Initialize();
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}

		/// <summary>
		/// This method reads the message and its attributes from an XML parser
		/// </summary>
		/// <param name="context">Provides the XML parser along with the parsing context.</param>
		public override void ReadFromXML(DeserializationContext context)
		{
			// Children of this element sit one level deeper than the reader's current node. For
			// example, if the element is at depth 2, its fields are read at depth 3 and its end
			// tag returns the reader to depth 2.
			int subtreeLevel = context.XmlTextReader.Depth + 1;
			// A self-closing element has no end tag and no children, so the loop below would read
			// past it into the parent's content.
			if (context.XmlTextReader.IsEmptyElement)
				return;

			// This exits only when the reader drops below the child level, which means it is on
			// this element's end tag. If the reader hits the end of the input, its depth falls to
			// 0 and the loop also ends.
			while (true)
			{
				context.XmlTextReader.Read();
				// Only direct children are dispatched. Nodes nested deeper, such as the content of
				// an unknown tag, are passed over by later iterations because their depth never
				// equals the child level.
				if (context.XmlTextReader.Depth == subtreeLevel && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					// The tag name is pushed so that any warning or error raised while reading
					// this field is reported under the field's name. It is popped even when the
					// tag is unknown.
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < subtreeLevel)
				{
					break;
				}
			}
		}

		/// <summary>
		/// This method tries to read an XML element. If the name of the element is unknown, nothing is read and false is returned.
		/// </summary>
		/// <param name="context">Provides the XML parser along with the parsing context.</param>
		/// <returns>true if the element has been read. false otherwise.</returns>
		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			// Base fields are tried first. If a tag name matches both a base field and a field
			// here, the base field takes the value.
			if (base.ReadFromXMLElem(context))
				return true;

			switch (context.XmlTextReader.Name)
			{
				case "type": 
					// The value is taken as read. Nothing here checks it against ALL_TYPE or
					// checks that User, Group and Role match the chosen type.
					Type = XMLTools.ReadMandatoryStringInElement(context);
					return true;

				case "user":
					User = (MCode) XMLTools.ReadCompatibleObject(context, typeof (MCode));
					return true;

				case "group":
					Group = (MCode) XMLTools.ReadCompatibleObject(context, typeof (MCode));
					return true;

				case "role":
					Role = (MCode) XMLTools.ReadCompatibleObject(context, typeof (MCode));
					return true;
			}
			return false;
		}

		/// <summary>
		/// This method serializes the message and its attributes to an XML writer
		/// </summary>
		/// <param name="context">Provide the XML writer along with the serialization context.</param>
		/// <param name='rootTagOverride'>Null.</param>
		/// <param name='defaultType'>A value if <code>!defaultType.Equals(getClass())</code>, null otherwise.</param>
		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MAccessControlListEntryData");

			// The runtime class name is written only when the caller's expected type differs. This
			// lets a reader rebuild the subclass instead of the declared type.
			if (defaultType != null && (!defaultType.Equals(GetType())))
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// This method serializes the message attributes to an XML writer
		/// </summary>
		/// <param name="context">Provide the XML writer along with the serialization context.</param>
		protected override void WriteToXMLElem(SerializationContext context)
		{
			// Base fields are written before the entry's own fields. The readers accept either
			// order, because they dispatch on the tag name.
			base.WriteToXMLElem(context);
			XMLTools.WriteMandatoryStringInElement(Type, context, "type");
			XMLTools.WriteMessageInElement(User, context, "user", typeof (MCode));
			XMLTools.WriteMessageInElement(Group, context, "group", typeof (MCode));
			XMLTools.WriteMessageInElement(Role, context, "role", typeof (MCode));
		}

		/// <summary>
		/// This method serializes the message and its attributes to a JSON Writer
		/// </summary>
		/// <param name="context">Provide the JSON Writer along with the serialization context.</param>
		/// <param name='defaultType'>defaultType A value if <code>!defaultType.Equals(getClass())</code>, null otherwise.</param>
		public override void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && (!defaultType.Equals(GetType())))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}

			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// This method serializes the message and its attributes to a JSON Writer with a name in parameter
		/// </summary>
		/// <param name="context">Provide the JSON Writer along with the serialization context.</param>
		/// <param name='rootTagOverride'>Null.</param>
		/// <param name='defaultType'>defaultType A value if <code>!defaultType.Equals(getClass())</code>, null otherwise.</param>
		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			// A property name is emitted first, so the writer must already be inside a JSON object
			// when this overload is called.
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MAccessControlListEntryData");

			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && (!defaultType.Equals(GetType())))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}

			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// This method serializes the message attributes to a JSON Writer
		/// </summary>
		/// <param name="context">Provide the JSON Writer along with the serialization context.</param>
		protected override void WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);
			JSONTools.WriteMandatoryStringInElement(Type, context, "type");
			JSONTools.WriteMessageInElement(User, context, "user", typeof (MCode));
			JSONTools.WriteMessageInElement(Group, context, "group", typeof (MCode));
			JSONTools.WriteMessageInElement(Role, context, "role", typeof (MCode));
		}

		/// <summary>
		/// This method reads the message and its attributes from a JSON Reader
		/// </summary>
		/// <param name="context">Provides the Json Reader along with the parsing context.</param>
		public override void ReadFromJSON(DeserializationContext context)
		{
			// The reader is expected to be positioned inside this object. The loop stops on the
			// object's closing token, and the caller is left on that token.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				// Only property names are dispatched. For an unknown property, Skip passes over
				// its whole value, including any nested object or array, so none of its tokens are
				// read as fields of this entry.
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
					if (!ReadFromJSONElem(context))
						context.JsonTextReader.Skip();

				context.JsonTextReader.Read();
			}
		}

		/// <summary>
		/// This method tries to read an JSON element. If the name of the element is unknown, nothing is read and false is returned.
		/// </summary>
		/// <param name="context">Provides the Json Reader along with the parsing context.</param>
		/// <returns>true if the element has been read. false otherwise.</returns>
		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context))
				return true;

			// The value of a PropertyName token is the property's name.
			switch (context.JsonTextReader.Value.ToString())
			{
				case "type": 
					Type = JSONTools.ReadMandatoryStringInElement(context);
					return true;

				case "user":
					// The reader moves from the property name onto the start of the value before
					// the nested object is read. The "type" case does not do this, so the string
					// helper must advance on its own.
					context.JsonTextReader.Read();
					User = (MCode) JSONTools.ReadCompatibleObject(context, typeof (MCode));
					return true;

				case "group":
					context.JsonTextReader.Read();
					Group = (MCode) JSONTools.ReadCompatibleObject(context, typeof (MCode));
					return true;

				case "role":
					context.JsonTextReader.Read();
					Role = (MCode) JSONTools.ReadCompatibleObject(context, typeof (MCode));
					return true;
			}
			return false;
		}
	} // class
} // namespace
