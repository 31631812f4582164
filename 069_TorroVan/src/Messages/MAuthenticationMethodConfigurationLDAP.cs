/*
 * Holds connection, credential and user-lookup settings as public fields, and copies them or moves
 * them to and from XML and JSON. The two readers walk the direct children of the current element
 * or object and pass each name to ReadFromXMLElem or ReadFromJSONElem. There the base class gets
 * the first try and this class matches the rest. The writers open an element or object, add an
 * sdstype marker when the runtime type differs from the declared one, write the base fields and
 * then these, and close it. Tag names in writers and readers must match exactly for a field to
 * survive a round trip.
 */
namespace TorroVan.Messages
{
	using System;
	using TorroVan.LowLevel;
	using System.Xml;
	using Newtonsoft.Json;
	using ZalmeZa.Tools;
	
	[System.Serializable]
	public class MAuthenticationMethodConfigurationLDAP : MAuthenticationMethodConfigurationBase
	{
		/// <summary>
		/// These constants are plain strings. The matching fields Referrals, AuthenticationLevel,
		/// Protocol and AliasDereference are stored and serialised as given, with no check in this
		/// class against these values.
		/// </summary>
		public static readonly string REFERRALS_FOLLOW = "follow";
		
		public static readonly string REFERRALS_IGNORE = "ignore";
		
		public static readonly string REFERRALS_THROW = "throw";
		
		/// <summary>
		/// Static initialisers run in text order, so this and the other ALL_ arrays must stay
		/// declared after the constants they list; otherwise they would capture nulls.
		/// </summary>
		public static readonly string[] ALL_REFERRALS = new string[] { REFERRALS_FOLLOW, REFERRALS_IGNORE, REFERRALS_THROW };
		
		public static readonly string AUTHENTICATIONLEVEL_NONE = "none";
		
		public static readonly string AUTHENTICATIONLEVEL_SIMPLE = "simple";
		
		public static readonly string AUTHENTICATIONLEVEL_STRONG = "strong";
		
		public static readonly string[] ALL_AUTHENTICATIONLEVEL = new string[] { AUTHENTICATIONLEVEL_NONE, AUTHENTICATIONLEVEL_SIMPLE, AUTHENTICATIONLEVEL_STRONG };
		
		public static readonly string PROTOCOL_SSL = "SSL";
		
		public static readonly string[] ALL_PROTOCOL = new string[] { PROTOCOL_SSL };
		
		public static readonly string ALIASDEREFERENCE_ALWAYS = "always";
		
		public static readonly string ALIASDEREFERENCE_NEVER = "never";
		
		public static readonly string ALIASDEREFERENCE_FINDING = "finding";
		
		public static readonly string ALIASDEREFERENCE_SEARCHING = "searching";
		
		public static readonly string[] ALL_ALIASDEREFERENCE = new string[] { ALIASDEREFERENCE_ALWAYS, ALIASDEREFERENCE_NEVER, ALIASDEREFERENCE_FINDING, ALIASDEREFERENCE_SEARCHING };
		
		/// <summary>
		/// ConnectionMainServer, ConnectionMainPort, ConnectionUser, ConnectionPassword and
		/// UserRoot go through the Mandatory helpers in both formats, and every other field uses
		/// the Optional ones.
		/// </summary>
		public System.String ConnectionMainServer;
		
		/// <summary>
		/// A plain Int32, so an instance that never read this element holds 0, while
		/// ConnectionAlternatePort stays null.
		/// </summary>
		public System.Int32 ConnectionMainPort;
		
		public System.String ConnectionAlternateServer;
		
		/// <summary>
		/// Nullable, so null stays distinct from any real port number; it travels through the
		/// Optional int helpers.
		/// </summary>
		public System.Nullable<System.Int32> ConnectionAlternatePort;
		
		public System.String ConnectionUser;
		
		public System.String ConnectionPassword;
		
		public System.String UserRoot;
		
		public System.String UserQuery;
		
		/// <summary>
		/// Nullable bool with three states: null when unset, true or false.
		/// </summary>
		public System.Nullable<System.Boolean> UserSubtree;
		
		public System.String UserPattern;
		
		public System.String UserAttributePassword;
		
		public System.String UserAttributePasswordDigest;
		
		public System.String UserAttributePasswordDigestEncoding;
		
		public System.String Referrals;
		
		public System.String AuthenticationLevel;
		
		public System.String Protocol;
		
		public System.String AliasDereference;
		
		public System.String ContextFactory;
		
		/// <summary>
		/// Fields keep their defaults (null, or 0 for ConnectionMainPort) because
		/// InitializeSpecificFields has an empty body.
		/// </summary>
		public MAuthenticationMethodConfigurationLDAP()
		{
			InitializeSpecificFields();
		}
		
		/// <summary>
		/// The base copy constructor copies the inherited fields, then each field of this class is
		/// assigned. Strings are immutable and the nullables are copied by value, so the copy does
		/// not change when toCopy does.
		/// </summary>
		public MAuthenticationMethodConfigurationLDAP(MAuthenticationMethodConfigurationLDAP toCopy):base(toCopy)
		{
			ConnectionMainServer = toCopy.ConnectionMainServer;
			ConnectionMainPort = toCopy.ConnectionMainPort;
			ConnectionAlternateServer = toCopy.ConnectionAlternateServer;
			ConnectionAlternatePort = toCopy.ConnectionAlternatePort;
			ConnectionUser = toCopy.ConnectionUser;
			ConnectionPassword = toCopy.ConnectionPassword;
			UserRoot = toCopy.UserRoot;
			UserQuery = toCopy.UserQuery;
			UserSubtree = toCopy.UserSubtree;
			UserPattern = toCopy.UserPattern;
			UserAttributePassword = toCopy.UserAttributePassword;
			UserAttributePasswordDigest = toCopy.UserAttributePasswordDigest;
			UserAttributePasswordDigestEncoding = toCopy.UserAttributePasswordDigestEncoding;
			Referrals = toCopy.Referrals;
			AuthenticationLevel = toCopy.AuthenticationLevel;
			Protocol = toCopy.Protocol;
			AliasDereference = toCopy.AliasDereference;
			ContextFactory = toCopy.ContextFactory;
		}
		
		/// <summary>
		/// Runs base.Initialize before InitializeSpecificFields; the latter is empty, so only the
		/// base call can change state here.
		/// </summary>
		public override void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}
		
		void InitializeSpecificFields()
		{
		}
		
		/// <summary>
		/// Expects the reader on this object's start element; its direct children are one level
		/// deeper. Example: a root at depth 2 gives rootDepth 3, so only elements at depth 3 are
		/// dispatched and deeper nodes are stepped over.
		/// </summary>
		public override void ReadFromXML(DeserializationContext context)
		{
			int rootDepth = (context.XmlTextReader.Depth + 1);
			// A self-closing element has no children and no end tag, so without this return the
			// loop would read past it into the parent's nodes.
			if (context.XmlTextReader.IsEmptyElement)
				return ;
			while (true)
			{
				context.XmlTextReader.Read();
				// Only element nodes exactly one level below the root are dispatched; text,
				// whitespace and end tags at that depth fall to the else branch and are passed
				// over.
				if ((context.XmlTextReader.Depth == rootDepth) & (context.XmlTextReader.NodeType == XmlNodeType.Element))
				{
					// The child's tag name is pushed so entries logged while reading it are filed
					// under that name; PopContext below restores the previous context.
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!(ReadFromXMLElem(context)))
					{
						// An unrecognised child only adds a warning; its inner nodes lie deeper
						// than rootDepth, so the loop steps over them.
						context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					context.ErrorBag.PopContext();
				}
				else
				{
					// A node shallower than the children is the root's end tag. With rootDepth 3
					// the loop stops on the EndElement at depth 2 and leaves the reader there.
					if (context.XmlTextReader.Depth < rootDepth)
						break;
				}
			}
		}
		
		/// <summary>
		/// Returns true when the base or this switch recognised the element name and read its
		/// value; false makes ReadFromXML log the warning. The match is case-sensitive, so
		/// "ConnectionMainServer" would not match.
		/// </summary>
		override protected bool ReadFromXMLElem(DeserializationContext context)
		{
			// The base is asked first, so an inherited tag sharing a name with a case below is
			// consumed there and never reaches this switch.
			if (base.ReadFromXMLElem(context))
			{
				return true;
			}
			switch (context.XmlTextReader.Name)
			{
				case "connectionMainServer":
				{
					// Read with the Mandatory helper, matching WriteMandatoryStringInElement for
					// the same tag in WriteToXMLElem.
					ConnectionMainServer = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				}
				case "connectionMainPort":
				{
					ConnectionMainPort = XMLTools.ReadMandatoryIntInElement(context);
					return true;
				}
				case "connectionAlternateServer":
				{
					ConnectionAlternateServer = XMLTools.ReadOptionalStringInElement(context);
					return true;
				}
				case "connectionAlternatePort":
				{
					ConnectionAlternatePort = XMLTools.ReadOptionalIntInElement(context);
					return true;
				}
				case "connectionUser":
				{
					ConnectionUser = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				}
				case "connectionPassword":
				{
					ConnectionPassword = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				}
				case "userRoot":
				{
					UserRoot = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				}
				case "userQuery":
				{
					UserQuery = XMLTools.ReadOptionalStringInElement(context);
					return true;
				}
				case "userSubtree":
				{
					UserSubtree = XMLTools.ReadOptionalBoolInElement(context);
					return true;
				}
				case "userPattern":
				{
					UserPattern = XMLTools.ReadOptionalStringInElement(context);
					return true;
				}
				case "userAttributePassword":
				{
					UserAttributePassword = XMLTools.ReadOptionalStringInElement(context);
					return true;
				}
				case "userAttributePasswordDigest":
				{
					UserAttributePasswordDigest = XMLTools.ReadOptionalStringInElement(context);
					return true;
				}
				case "userAttributePasswordDigestEncoding":
				{
					UserAttributePasswordDigestEncoding = XMLTools.ReadOptionalStringInElement(context);
					return true;
				}
				case "referrals":
				{
					Referrals = XMLTools.ReadOptionalStringInElement(context);
					return true;
				}
				case "authenticationLevel":
				{
					AuthenticationLevel = XMLTools.ReadOptionalStringInElement(context);
					return true;
				}
				case "protocol":
				{
					Protocol = XMLTools.ReadOptionalStringInElement(context);
					return true;
				}
				case "aliasDereference":
				{
					AliasDereference = XMLTools.ReadOptionalStringInElement(context);
					return true;
				}
				case "contextFactory":
				{
					ContextFactory = XMLTools.ReadOptionalStringInElement(context);
					return true;
				}
				// Unknown names return false without moving the reader. The XML caller logs a
				// warning and the JSON caller skips the value.
				default:
				{
					return false;
				}
			}
		}
		
		/// <summary>
		/// Writes one element named rootTagOverride, or the class name when the override is null,
		/// with every field as a child element.
		/// </summary>
		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if ((rootTagOverride != null))
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MAuthenticationMethodConfigurationLDAP");
			}
			// The marker is added only when defaultType is given and is not exactly the runtime
			// type. Example: defaultType MAuthenticationMethodConfigurationBase with this instance
			// writes sdstype="MAuthenticationMethodConfigurationLDAP". A null or equal defaultType
			// writes nothing.
			if ((defaultType != null) && (!(defaultType.Equals(GetType()))))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			}
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		
		/// <summary>
		/// Inherited fields come first, then these in declaration order; readers match by name, so
		/// the order only shapes the output.
		/// </summary>
		override protected void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
			XMLTools.WriteMandatoryStringInElement(ConnectionMainServer, context, "connectionMainServer");
			XMLTools.WriteMandatoryIntInElement(ConnectionMainPort, context, "connectionMainPort");
			XMLTools.WriteOptionalStringInElement(ConnectionAlternateServer, context, "connectionAlternateServer");
			XMLTools.WriteOptionalIntInElement(ConnectionAlternatePort, context, "connectionAlternatePort");
			XMLTools.WriteMandatoryStringInElement(ConnectionUser, context, "connectionUser");
			XMLTools.WriteMandatoryStringInElement(ConnectionPassword, context, "connectionPassword");
			XMLTools.WriteMandatoryStringInElement(UserRoot, context, "userRoot");
			XMLTools.WriteOptionalStringInElement(UserQuery, context, "userQuery");
			XMLTools.WriteOptionalBoolInElement(UserSubtree, context, "userSubtree");
			XMLTools.WriteOptionalStringInElement(UserPattern, context, "userPattern");
			XMLTools.WriteOptionalStringInElement(UserAttributePassword, context, "userAttributePassword");
			XMLTools.WriteOptionalStringInElement(UserAttributePasswordDigest, context, "userAttributePasswordDigest");
			XMLTools.WriteOptionalStringInElement(UserAttributePasswordDigestEncoding, context, "userAttributePasswordDigestEncoding");
			XMLTools.WriteOptionalStringInElement(Referrals, context, "referrals");
			XMLTools.WriteOptionalStringInElement(AuthenticationLevel, context, "authenticationLevel");
			XMLTools.WriteOptionalStringInElement(Protocol, context, "protocol");
			XMLTools.WriteOptionalStringInElement(AliasDereference, context, "aliasDereference");
			XMLTools.WriteOptionalStringInElement(ContextFactory, context, "contextFactory");
		}
		
		/// <summary>
		/// Writes an unnamed object, for places where no property name comes before the value, such
		/// as an array item.
		/// </summary>
		public override void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType != null) && (!(defaultType.Equals(GetType()))))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		
		/// <summary>
		/// Writes a property name before the object, so the JSON writer must already be inside an
		/// enclosing object.
		/// </summary>
		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if ((rootTagOverride != null))
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MAuthenticationMethodConfigurationLDAP");
			}
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType != null) && (!(defaultType.Equals(GetType()))))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		
		/// <summary>
		/// Mirrors WriteToXMLElem field for field with the same key names.
		/// </summary>
		override protected void WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);
			JSONTools.WriteMandatoryStringInElement(ConnectionMainServer, context, "connectionMainServer");
			JSONTools.WriteMandatoryIntInElement(ConnectionMainPort, context, "connectionMainPort");
			JSONTools.WriteOptionalStringInElement(ConnectionAlternateServer, context, "connectionAlternateServer");
			JSONTools.WriteOptionalIntInElement(ConnectionAlternatePort, context, "connectionAlternatePort");
			JSONTools.WriteMandatoryStringInElement(ConnectionUser, context, "connectionUser");
			JSONTools.WriteMandatoryStringInElement(ConnectionPassword, context, "connectionPassword");
			JSONTools.WriteMandatoryStringInElement(UserRoot, context, "userRoot");
			JSONTools.WriteOptionalStringInElement(UserQuery, context, "userQuery");
			JSONTools.WriteOptionalBoolInElement(UserSubtree, context, "userSubtree");
			JSONTools.WriteOptionalStringInElement(UserPattern, context, "userPattern");
			JSONTools.WriteOptionalStringInElement(UserAttributePassword, context, "userAttributePassword");
			JSONTools.WriteOptionalStringInElement(UserAttributePasswordDigest, context, "userAttributePasswordDigest");
			JSONTools.WriteOptionalStringInElement(UserAttributePasswordDigestEncoding, context, "userAttributePasswordDigestEncoding");
			JSONTools.WriteOptionalStringInElement(Referrals, context, "referrals");
			JSONTools.WriteOptionalStringInElement(AuthenticationLevel, context, "authenticationLevel");
			JSONTools.WriteOptionalStringInElement(Protocol, context, "protocol");
			JSONTools.WriteOptionalStringInElement(AliasDereference, context, "aliasDereference");
			JSONTools.WriteOptionalStringInElement(ContextFactory, context, "contextFactory");
		}
		
		/// <summary>
		/// Steps token by token until the EndObject that closes this object. A PropertyName token
		/// goes to ReadFromJSONElem, and if it is not recognised, Skip moves past its whole value,
		/// so a nested EndObject never ends the loop. Any other token is just passed by Read.
		/// </summary>
		public override void ReadFromJSON(DeserializationContext context)
		{
			while ((context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject))
			{
				if ((
							(context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName) 
							&& (!(ReadFromJSONElem(context)))))
				{
					context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}
		
		/// <summary>
		/// Called only on a PropertyName token, whose Value is the key matched below.
		/// </summary>
		override protected bool ReadFromJSONElem(DeserializationContext context)
		{
			// Base keys are tried first, as in ReadFromXMLElem.
			if (base.ReadFromJSONElem(context))
			{
				return true;
			}
			switch (context.JsonTextReader.Value.ToString())
			{
				case "connectionMainServer":
				{
					ConnectionMainServer = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				}
				case "connectionMainPort":
				{
					ConnectionMainPort = JSONTools.ReadMandatoryIntInElement(context);
					return true;
				}
				case "connectionAlternateServer":
				{
					ConnectionAlternateServer = JSONTools.ReadOptionalStringInElement(context);
					return true;
				}
				case "connectionAlternatePort":
				{
					ConnectionAlternatePort = JSONTools.ReadOptionalIntInElement(context);
					return true;
				}
				case "connectionUser":
				{
					ConnectionUser = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				}
				case "connectionPassword":
				{
					ConnectionPassword = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				}
				case "userRoot":
				{
					UserRoot = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				}
				case "userQuery":
				{
					UserQuery = JSONTools.ReadOptionalStringInElement(context);
					return true;
				}
				case "userSubtree":
				{
					UserSubtree = JSONTools.ReadOptionalBoolInElement(context);
					return true;
				}
				case "userPattern":
				{
					UserPattern = JSONTools.ReadOptionalStringInElement(context);
					return true;
				}
				case "userAttributePassword":
				{
					UserAttributePassword = JSONTools.ReadOptionalStringInElement(context);
					return true;
				}
				case "userAttributePasswordDigest":
				{
					UserAttributePasswordDigest = JSONTools.ReadOptionalStringInElement(context);
					return true;
				}
				case "userAttributePasswordDigestEncoding":
				{
					UserAttributePasswordDigestEncoding = JSONTools.ReadOptionalStringInElement(context);
					return true;
				}
				case "referrals":
				{
					Referrals = JSONTools.ReadOptionalStringInElement(context);
					return true;
				}
				case "authenticationLevel":
				{
					AuthenticationLevel = JSONTools.ReadOptionalStringInElement(context);
					return true;
				}
				case "protocol":
				{
					Protocol = JSONTools.ReadOptionalStringInElement(context);
					return true;
				}
				case "aliasDereference":
				{
					AliasDereference = JSONTools.ReadOptionalStringInElement(context);
					return true;
				}
				case "contextFactory":
				{
					ContextFactory = JSONTools.ReadOptionalStringInElement(context);
					return true;
				}
				default:
				{
					return false;
				}
			}
		}
	}
}
