/*
 * Holds outgoing mail settings and converts them to and from XML and JSON: server host and
 * optional port, TLS and SSL flags, credentials, sender address and sender mode, receipt request,
 * web application URL, temporary link validity values and a mail-object flag. Each format has
 * public entry points that write the wrapping element or object and an optional sdstype marker,
 * then hand off to a protected per-field method. Reading loops over child elements or properties
 * and dispatches each one by its tag name. The protected methods are virtual, so a subclass can
 * add fields by calling the base version first. Both formats use the same tag names.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using Newtonsoft.Json.Converters;

namespace TorroVan.Messages
{
	[Serializable()]
	public class MDatabaseMailOutOptions : IMessage
	{								
		/// <summary>
		/// These are the three sender mode codes, and ALL_SENDERMODE collects them in the order
		/// none, reply-to, from. SenderMode itself is read and written as a plain string.
		/// </summary>
		public static readonly string SENDERMODE_NONE = "N";
	
		public static readonly string SENDERMODE_REPLYTO = "R";
	
		public static readonly string SENDERMODE_FROM = "F";
	
		public static readonly string[] ALL_SENDERMODE = new string[] { SENDERMODE_NONE, SENDERMODE_REPLYTO, SENDERMODE_FROM };
	
		public String Host;
	
		/// <summary>
		/// Port is nullable so it can be absent, and it goes through the optional int helpers,
		/// unlike the two validity counts, which are plain ints.
		/// </summary>
		public Nullable<int> Port;
	
		public bool UseTLS;
	
		public bool UseSSL;
	
		public String Username;
	
		public String Password;
	
		public String Email;
	
		public String SenderMode;
	
		public bool AskForReceipt;
	
		public String WebApplicationURL;
	
		/// <summary>
		/// No unit is given here, and this class never compares the default with the maximum.
		/// </summary>
		public int TemporaryLinkValidityDefault;
	
		public int TemporaryLinkValidityMaximum;
	
		public bool AllowMailObject;
	
		/// <summary>
		/// Default ctor
		/// </summary>
		public MDatabaseMailOutOptions() : base()
		{
			// InitializeSpecificFields has an empty body, so a new instance keeps the language
			// defaults: null strings and Port, false flags and zero validity counts.
			InitializeSpecificFields();
		}
		
		/// <summary>
		/// Copy ctor
		/// </summary>
		public MDatabaseMailOutOptions(MDatabaseMailOutOptions toCopy)
		{
			// The fields are copied one by one and InitializeSpecificFields is not run. The
			// strings are immutable and the other fields are value types, so the copy shares
			// nothing mutable with its source.
			Host = toCopy.Host;
			Port = toCopy.Port;
			UseTLS = toCopy.UseTLS;
			UseSSL = toCopy.UseSSL;
			Username = toCopy.Username;
			Password = toCopy.Password;
			Email = toCopy.Email;
			SenderMode = toCopy.SenderMode;
			AskForReceipt = toCopy.AskForReceipt;
			WebApplicationURL = toCopy.WebApplicationURL;
			TemporaryLinkValidityDefault = toCopy.TemporaryLinkValidityDefault;
			TemporaryLinkValidityMaximum = toCopy.TemporaryLinkValidityMaximum;
			AllowMailObject = toCopy.AllowMailObject;
		}
		
		/// <summary>
		/// Intialize this message to default content
		/// </summary>
		public virtual void Initialize()  
		{
			// No field is reset here, so values already set survive a call.
			InitializeSpecificFields();
		}
		
		/// <summary>
		/// Initialize fields specific to this message
		/// </summary>
		private void InitializeSpecificFields()
		{

		}		
	
		
		/// <summary>
		/// Read contents of this message from an XML node
		/// </summary>
		public virtual void ReadFromXML(DeserializationContext context)
		{			
			// Children of the element under the reader sit one level deeper. With the root at
			// depth 0, nodeDepth is 1: <host> at depth 1 is dispatched, text inside it at depth 2
			// matches neither branch and is passed over, and the closing tag at depth 0 ends the
			// loop.
			int nodeDepth = context.XmlTextReader.Depth + 1;
			
			// A self-closing element has no end tag, so reading on would walk into whatever
			// follows it. Returning here leaves every field unchanged.
			if (context.XmlTextReader.IsEmptyElement)
			{
				// Nothing to read.
				return;
			}
			
			// Loop until we find a node at the same depth as the one at enty
			while (true)
			{
				context.XmlTextReader.Read();
				
				if (context.XmlTextReader.Depth == nodeDepth)
				{
					// We found a node at the correct depth... Is it an element?
					if (context.XmlTextReader.NodeType == XmlNodeType.Element)
					{
						// The tag name is pushed before dispatch and popped afterwards for known
						// and unknown tags alike, which keeps the error context balanced across
						// children.
						context.ErrorBag.PushContext(context.XmlTextReader.Name);
						
						// Read known field
						if (!ReadFromXMLElem(context))
						{
							// If we can't find the element here then we might not know about it! Push a warning
							context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read" );
						}
						
						context.ErrorBag.PopContext();
					}
				}
				else if (context.XmlTextReader.Depth < nodeDepth)
				{
					// We went below our base depth. We are done.
					break;
				}
			}
		}

		/// <summary>
		/// Read contents of the element currently pointed at in the XmlTextReader
		/// </summary>
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			// Matching is by element name only, so children may come in any order. A repeated tag
			// overwrites the earlier value, and an unlisted tag returns false so the caller adds a
			// warning.
			String tagName = context.XmlTextReader.Name;
			
			switch (tagName)
			{
				case "host": Host = XMLTools.ReadMandatoryStringInElement(context); break;
				// Each field uses the same mandatory or optional helper kind here as in
				// WriteToXMLElem.
				case "port": Port = XMLTools.ReadOptionalIntInElement(context); break;
				case "useTLS": UseTLS = XMLTools.ReadMandatoryBoolInElement(context); break;
				case "useSSL": UseSSL = XMLTools.ReadMandatoryBoolInElement(context); break;
				case "username": Username = XMLTools.ReadOptionalStringInElement(context); break;
				case "password": Password = XMLTools.ReadOptionalStringInElement(context); break;
				case "email": Email = XMLTools.ReadMandatoryStringInElement(context); break;
				case "senderMode": SenderMode = XMLTools.ReadMandatoryStringInElement(context); break;
				case "askForReceipt": AskForReceipt = XMLTools.ReadMandatoryBoolInElement(context); break;
				case "webApplicationURL": WebApplicationURL = XMLTools.ReadMandatoryStringInElement(context); break;
				case "temporaryLinkValidityDefault": TemporaryLinkValidityDefault = XMLTools.ReadMandatoryIntInElement(context); break;
				case "temporaryLinkValidityMaximum": TemporaryLinkValidityMaximum = XMLTools.ReadMandatoryIntInElement(context); break;
				case "allowMailObject": AllowMailObject = XMLTools.ReadMandatoryBoolInElement(context); break;
				default: return false;
			}
			
			// Field found and read
			return true;
		}
		
		/// <summary>
		/// Writes this message as XML
		/// </summary>
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			// In case the message name needs to be overriden
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MDatabaseMailOutOptions");
			
			// The sdstype attribute is written only when defaultType is given and differs from the
			// runtime type, for example a subclass instance written where this class is expected.
			// It must come right after the start tag, before any child element.
			if (defaultType != null && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			
			// The fields go between the start and end tags, so a subclass override adds its
			// elements inside the same wrapper.
			this.WriteToXMLElem(context);
			
			context.XmlTextWriter.WriteEndElement();
		}
		
		/// <summary>
		/// Write contents of message in XML (as elements)
		/// </summary>
		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			// The element order here is fixed, but the reader matches by name, so input in another
			// order is still accepted.
			XMLTools.WriteMandatoryStringInElement(Host, context, "host");
			XMLTools.WriteOptionalIntInElement(Port, context, "port");
			XMLTools.WriteMandatoryBoolInElement(UseTLS, context, "useTLS");
			XMLTools.WriteMandatoryBoolInElement(UseSSL, context, "useSSL");
			XMLTools.WriteOptionalStringInElement(Username, context, "username");
			XMLTools.WriteOptionalStringInElement(Password, context, "password");
			XMLTools.WriteMandatoryStringInElement(Email, context, "email");
			XMLTools.WriteMandatoryStringInElement(SenderMode, context, "senderMode");
			XMLTools.WriteMandatoryBoolInElement(AskForReceipt, context, "askForReceipt");
			XMLTools.WriteMandatoryStringInElement(WebApplicationURL, context, "webApplicationURL");
			XMLTools.WriteMandatoryIntInElement(TemporaryLinkValidityDefault, context, "temporaryLinkValidityDefault");
			XMLTools.WriteMandatoryIntInElement(TemporaryLinkValidityMaximum, context, "temporaryLinkValidityMaximum");
			XMLTools.WriteMandatoryBoolInElement(AllowMailObject, context, "allowMailObject");
		}	
		/// <summary>
		/// Writes this message as JSON
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, Type defaultType)
		{
			// This overload writes an unnamed object, for a spot where a property name is already
			// written or none is needed, such as an array entry.
			context.JsonTextWriter.WriteStartObject();


			// When present, sdstype is the first property. ReadFromJSONElem has no case for it, so
			// on input it is skipped.
			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}


			this.WriteToJSONElem(context);
			
			context.JsonTextWriter.WriteEndObject();
		}
		
		/// <summary>
		/// Writes this message as JSON
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			// In case the message name needs to be overriden
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MDatabaseMailOutOptions");

			// The property name has to come first so the object becomes that property's value.
			context.JsonTextWriter.WriteStartObject();

			
			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			
			this.WriteToJSONElem(context);
			
			context.JsonTextWriter.WriteEndObject();
		}
		
		/// <summary>
		/// Write contents of message in JSON (as attributes)
		/// </summary>
		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			// The property names match the XML tag names.
			JSONTools.WriteMandatoryStringInElement(Host, context, "host");
			JSONTools.WriteOptionalIntInElement(Port, context, "port");
			JSONTools.WriteMandatoryBoolInElement(UseTLS, context, "useTLS");
			JSONTools.WriteMandatoryBoolInElement(UseSSL, context, "useSSL");
			JSONTools.WriteOptionalStringInElement(Username, context, "username");
			JSONTools.WriteOptionalStringInElement(Password, context, "password");
			JSONTools.WriteMandatoryStringInElement(Email, context, "email");
			JSONTools.WriteMandatoryStringInElement(SenderMode, context, "senderMode");
			JSONTools.WriteMandatoryBoolInElement(AskForReceipt, context, "askForReceipt");
			JSONTools.WriteMandatoryStringInElement(WebApplicationURL, context, "webApplicationURL");
			JSONTools.WriteMandatoryIntInElement(TemporaryLinkValidityDefault, context, "temporaryLinkValidityDefault");
			JSONTools.WriteMandatoryIntInElement(TemporaryLinkValidityMaximum, context, "temporaryLinkValidityMaximum");
			JSONTools.WriteMandatoryBoolInElement(AllowMailObject, context, "allowMailObject");
		}
		/// <summary>
		/// Read contents of this message from JSON
		/// </summary>
		public virtual void ReadFromJSON(DeserializationContext context)
		{
			// The loop stops on this object's EndObject and leaves the reader there. Starting on
			// StartObject does no harm, since it is not a PropertyName and the loop just reads
			// past it.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					// An unknown property is passed to JsonReader.Skip, which moves past its value
					// and any nested content, so the next Read lands on the following property or
					// on the closing token.
					if (!ReadFromJSONElem(context))
						context.JsonTextReader.Skip();
				}
				
				context.JsonTextReader.Read();
			}
		}

		/// <summary>
		/// Read contents of the element currently pointed at in the JsonTextReader
		/// </summary>
		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			// Value only holds the name on a PropertyName token, which ReadFromJSON checks before
			// calling.
			String tagName = context.JsonTextReader.Value.ToString();
			
			switch (tagName)
			{
				case "host": Host = JSONTools.ReadMandatoryStringInElement(context); break;
				case "port": Port = JSONTools.ReadOptionalIntInElement(context); break;
				case "useTLS": UseTLS = JSONTools.ReadMandatoryBoolInElement(context); break;
				case "useSSL": UseSSL = JSONTools.ReadMandatoryBoolInElement(context); break;
				case "username": Username = JSONTools.ReadOptionalStringInElement(context); break;
				case "password": Password = JSONTools.ReadOptionalStringInElement(context); break;
				case "email": Email = JSONTools.ReadMandatoryStringInElement(context); break;
				case "senderMode": SenderMode = JSONTools.ReadMandatoryStringInElement(context); break;
				case "askForReceipt": AskForReceipt = JSONTools.ReadMandatoryBoolInElement(context); break;
				case "webApplicationURL": WebApplicationURL = JSONTools.ReadMandatoryStringInElement(context); break;
				case "temporaryLinkValidityDefault": TemporaryLinkValidityDefault = JSONTools.ReadMandatoryIntInElement(context); break;
				case "temporaryLinkValidityMaximum": TemporaryLinkValidityMaximum = JSONTools.ReadMandatoryIntInElement(context); break;
				case "allowMailObject": AllowMailObject = JSONTools.ReadMandatoryBoolInElement(context); break;
				// Returning false hands the property back to ReadFromJSON to be skipped.
				default:
					return false;
			}			
			// Field found and read
			return true;
		}
	}
}
