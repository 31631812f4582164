/*
 * Holds notification settings for a thesaurus concept: two flags for narrower and broader terms,
 * plus optional codes for a user and a user group. It converts them to and from XML and JSON
 * through the context objects. The read methods visit each child element or property and pass its
 * name to an overridable handler that sets the matching field. The write methods open a root, add
 * an "sdstype" marker when the runtime type differs from the expected one, and call an element
 * writer that emits the four fields in a fixed order. The two code fields are nested messages read
 * and written with MCode as their expected type, so subclass instances can pass through.
 */
using System;
using System.Linq;
using System.Xml;
using Newtonsoft.Json;

using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
	[Serializable]
	public class MThesaurusConceptNotification: IMessage
	{
		
		// Constructor : "all-initialized by default"
		public MThesaurusConceptNotification()
		{
			this.InitializeSpecificFields();
		}
		
		// Constructor : "field-by-field copy"
		public MThesaurusConceptNotification(MThesaurusConceptNotification toCopy)
		{
			// The flags are copied by value; the code objects are rebuilt below rather than
			// shared.
			this.NotifyNarrowerTerm = toCopy.NotifyNarrowerTerm;
			this.NotifyBroaderTerm = toCopy.NotifyBroaderTerm;
			// Creates a new instance of the source's runtime type, passing the source object as
			// the constructor argument, so a subclass stays a subclass. The runtime type needs a
			// constructor that accepts that object, or CreateInstance throws; a null code stays
			// null.
			this.UserToNotify = ((toCopy.UserToNotify == null) ? null : (MCode)Activator.CreateInstance(toCopy.UserToNotify.GetType(), toCopy.UserToNotify));
			this.UsergroupsToNotify = ((toCopy.UsergroupsToNotify == null) ? null : (MCode)Activator.CreateInstance(toCopy.UsergroupsToNotify.GetType(), toCopy.UsergroupsToNotify));
		}
		
		// Field Initializer implementation.
		public virtual void Initialize()
		{
			this.InitializeSpecificFields();
		}
		
		private void InitializeSpecificFields()
		{
		}
		
		// XML parser implementation.
		public virtual void ReadFromXML(DeserializationContext context)
		{
			// The loop handles only direct children, one level below the current element, and
			// stops when the reader returns to the root's depth at its closing tag.
			var rootXmlDepth = context.XmlTextReader.Depth + 1;
			
			// An empty root has no closing tag to stop on, so the method returns before reading
			// anything.
			if (context.XmlTextReader.IsEmptyElement)
			{
				return ;
			}
			
			while (true)
			{
				context.XmlTextReader.Read();
				
				if ((context.XmlTextReader.Depth == rootXmlDepth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					
					// overridable content reading
					if(!this.ReadFromXMLElem(context))
					{
						// The warning is recorded under the element name pushed above, and reading
						// goes on with the next nodes.
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					
					context.ErrorBag.PopContext();
				}
				else if(context.XmlTextReader.Depth < rootXmlDepth)
				{
					break;
				}
			}
		}
		
		// allow to override the default xml reading content of the class, such as sub element reading.
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			switch(context.XmlTextReader.Name)
			{
				case "notifyNarrowerTerm":
					// A repeated flag element overwrites the value read earlier; a missing one
					// leaves the field as it was.
					this.NotifyNarrowerTerm = XMLTools.ReadMandatoryBoolInElement(context);
					return true;
				case "notifyBroaderTerm":
					this.NotifyBroaderTerm = XMLTools.ReadMandatoryBoolInElement(context);
					return true;
				case "userToNotify":
					// The element content is read as an object compatible with MCode and cast back
					// to MCode, so the result may be a subclass instance.
					this.UserToNotify = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "usergroupsToNotify":
					this.UsergroupsToNotify = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				default:
					break;
			}
			
			return false;
		}
		
		// XML write implementation.
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if(rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MThesaurusConceptNotification");
			}
			
			// With a null defaultType the marker is never written; otherwise only an instance
			// whose type differs from defaultType gets it.
			if((defaultType != null) && !defaultType.Equals(this.GetType()))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}
			
			this.WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		
		// allow to override the default xml write content of the class. Usefull to add new xml elements, such as sub elements.
		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			// Element order here fixes the written order: narrowerTerm, broaderTerm, user, then
			// user group.
			XMLTools.WriteMandatoryBoolInElement(this.NotifyNarrowerTerm, context, "notifyNarrowerTerm");
			XMLTools.WriteMandatoryBoolInElement(this.NotifyBroaderTerm, context, "notifyBroaderTerm");
			XMLTools.WriteMessageInElement(this.UserToNotify, context, "userToNotify", typeof(MCode));
			XMLTools.WriteMessageInElement(this.UsergroupsToNotify, context, "usergroupsToNotify", typeof(MCode));
		}
		
		// Json dumper implementation.
		public virtual void WriteToJSON(SerializationContext context, Type defaultType)
		{
			// Unnamed variant, for array items or top-level values; the overload below writes the
			// property name itself.
			context.JsonTextWriter.WriteStartObject();
			
			if((defaultType != null) && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			
			this.WriteToJSONElem(context);
			
			context.JsonTextWriter.WriteEndObject();
		}
		
		// Json dumper implementation with variable rootTag.
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if(rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MThesaurusConceptNotification");
			}
			
			context.JsonTextWriter.WriteStartObject();
			
			if((defaultType != null) && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			
			this.WriteToJSONElem(context);
			
			context.JsonTextWriter.WriteEndObject();
		}
		
		// allow to override the default json write content of the class. Usefull to add new xml elements, such as subelements.
		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			JSONTools.WriteMandatoryBoolInElement(this.NotifyNarrowerTerm, context, "notifyNarrowerTerm");
			JSONTools.WriteMandatoryBoolInElement(this.NotifyBroaderTerm, context, "notifyBroaderTerm");
			// Written with MCode as the expected type, the same type the readers below request.
			JSONTools.WriteMessageInElement(this.UserToNotify, context, "userToNotify", typeof(MCode));
			JSONTools.WriteMessageInElement(this.UsergroupsToNotify, context, "usergroupsToNotify", typeof(MCode));
		}
		
		// JSON parser implementation.
		public virtual void ReadFromJSON(DeserializationContext context)
		{
			// Runs until this object's closing brace; unknown properties have their value skipped
			// and Read then moves to the next token.
			while(context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if(context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					// overridable content reading
					if(!this.ReadFromJSONElem(context))
					{
						context.JsonTextReader.Skip();
					}
				}
				context.JsonTextReader.Read();
			}
		}
		
		// allow to override the default json reading content of the class, such as sub element reading.
		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			// Value is the property name while the reader sits on a PropertyName token.
			switch(context.JsonTextReader.Value.ToString())
			{
				case "notifyNarrowerTerm":
					this.NotifyNarrowerTerm = JSONTools.ReadMandatoryBoolInElement(context);
					return true;
				case "notifyBroaderTerm":
					this.NotifyBroaderTerm = JSONTools.ReadMandatoryBoolInElement(context);
					return true;
				case "userToNotify":
					// Unlike the XML path, the reader is first moved off the property name onto
					// its value before the object is read.
					context.JsonTextReader.Read();
					this.UserToNotify = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "usergroupsToNotify":
					context.JsonTextReader.Read();
					this.UsergroupsToNotify = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				default:
					break;
			}
			
			return false;
		}
		
		/// <summary>
		/// Flags default to false when never read.
		/// </summary>
		public bool NotifyNarrowerTerm;
		public bool NotifyBroaderTerm;
		/// <summary>
		/// Both code fields start null; the copy constructor and writers pass null along unchanged.
		/// </summary>
		public MCode UserToNotify = null;
		public MCode UsergroupsToNotify = null;
	}
}
