/*
 * Holds a tree of tokens. Each token has optional ids and dates, node and attribute set codes, an
 * execution type, a list of attributes and a list of child tokens of the same class. Serialisation
 * to XML and JSON follows the common message pattern: a public method writes or reads the wrapping
 * element or object, and a protected per-field method handles fields by name. The child token list
 * makes both directions recursive, because each child is written through these same methods under
 * the nodeToken tag. Nullable fields go through the optional helpers, while ExecutionType goes
 * through the mandatory ones.
 */
using System;
using TorroVan.LowLevel;
using TorroVan.Messages;
using System.Collections.Generic;
using ZalmeZa.Tools;
using Newtonsoft.Json;
using System.Xml;

namespace TorroVan.Messages
{

	/// <summary>
	/// Serializable covers .NET runtime serialization only; the XML and JSON formats are produced
	/// by the methods below.
	/// </summary>
	[Serializable]
    public class MWFNodeToken : IMessage
    {
		//////////////////////// FIELDS ////////////////////////
		public long? Id;
		/// <summary>
		/// Both lists start empty rather than null, so readers have a list to fill and writers can
		/// loop without a null check. As a result, the wrapper elements and arrays are written even
		/// when there are no items.
		/// </summary>
		public IList<MWFAttribute> Attributes = new List<MWFAttribute>();
		public long? Execution;
		public MCode Node;
		public MCode AttributeSetId;
		/// <summary>
		/// Each child is itself an MWFNodeToken with its own NodeTokens, so the structure is a tree
		/// of any depth.
		/// </summary>
		public IList<MWFNodeToken> NodeTokens = new List<MWFNodeToken>();
		public DateTime? CreationDate;
		public String GuardAction;
		public String ExecutionType;
		public DateTime? CompletionDate;
		//////////////////////// CONSTRUCTORS ////////////////////////
		public MWFNodeToken()	: base()
		{
			InitializeSpecificFields();
		}

		public MWFNodeToken(MWFNodeToken toCopy) : base()
		{
			Id = toCopy.Id;
			// The copied lists are new, but they hold the same MWFAttribute and child MWFNodeToken
			// objects as the source. Editing an item through one copy shows in the other, while
			// adding or removing items does not.
			Attributes = new List<MWFAttribute>(toCopy.Attributes);
			Execution = toCopy.Execution;
			// Activator.CreateInstance runs the runtime type's constructor that takes the source,
			// so an MCode subclass stays that subclass; null stays null.
			Node = toCopy.Node==null ? null : (MCode) Activator.CreateInstance(toCopy.Node.GetType(), toCopy.Node);
			AttributeSetId = toCopy.AttributeSetId==null ? null : (MCode) Activator.CreateInstance(toCopy.AttributeSetId.GetType(), toCopy.AttributeSetId);
			NodeTokens = new List<MWFNodeToken>(toCopy.NodeTokens);
			CreationDate = toCopy.CreationDate;
			GuardAction = toCopy.GuardAction;
			ExecutionType = toCopy.ExecutionType;
			CompletionDate = toCopy.CompletionDate;
		}

		/// <summary>
		/// Reruns the per-class setup of the default constructor; the copy constructor does not
		/// call it.
		/// </summary>
		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}
		//////////////////////// SERIALIZATION ////////////////////////
		
		public virtual void ReadFromXML(DeserializationContext context)
		{
		    // The level is relative to wherever this element sits, so a token nested deep inside a
		    // parent's nodeTokens list still reads its own fields one level below itself.
		    int originalDepth = context.XmlTextReader.Depth + 1;
		    if (context.XmlTextReader.IsEmptyElement)
		    {
				return;
		    }
		    while(true)
		    {
		        context.XmlTextReader.Read();
		        // Items inside attributes and nodeTokens lie one level deeper. They are handed to
		        // the list helper at their wrapper element, and anything that helper leaves unread
		        // is passed over here by depth.
		        if (context.XmlTextReader.Depth == originalDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
		        {
		            // The context is pushed before the field is handled and popped after, whether
		            // or not the tag is known, so it stays balanced across every child.
		            context.ErrorBag.PushContext(context.XmlTextReader.Name);
		            if (!ReadFromXMLElem(context))
		                context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
		            context.ErrorBag.PopContext();
		        }
				else if (context.XmlTextReader.Depth < originalDepth)
					break;
		    }
		}

		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			// Dispatch is by name, so elements may arrive in any order; the order in
			// WriteToXMLElem only shapes the output. A repeated scalar tag overwrites the earlier
			// value.
			switch (context.XmlTextReader.Name) 
			{
				case "id":
					Id = XMLTools.ReadOptionalLongInElement(context);
					return true;
				case "execution":
					Execution = XMLTools.ReadOptionalLongInElement(context);
					return true;
				case "node":
					Node = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "attributeSetId":
					AttributeSetId = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "creationDate":
					CreationDate = XMLTools.ReadOptionalDateTimeInElement(context);
					return true;
				case "guardAction":
					GuardAction = XMLTools.ReadOptionalStringInElement(context);
					return true;
				case "executionType":
					// ExecutionType goes through the mandatory reader, unlike GuardAction above,
					// which goes through the optional one.
					ExecutionType = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				case "completionDate":
					CompletionDate = XMLTools.ReadOptionalDateTimeInElement(context);
					return true;
				case "attributes":
					// The existing list is passed in for the helper to fill, together with the
					// item tag name and the type expected for each item.
					ListTools<MWFAttribute>.ReadListInElement(Attributes, context, "attribute", typeof(MWFAttribute));
					return true;
				case "nodeTokens":
					ListTools<MWFNodeToken>.ReadListInElement(NodeTokens, context, "nodeToken", typeof(MWFNodeToken));
					return true;
				default:
					return false;
			}
		}
		
		/// <summary>
		/// Without an override, the element is named MWFNodeToken; the child tokens below pass
		/// nodeToken instead.
		/// </summary>
		public virtual void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
		{
		    if (rootTagOverride != null)
		        context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
		        context.XmlTextWriter.WriteStartElement("MWFNodeToken");
		    if (defaultType != null && !defaultType.Equals(GetType()))
		        context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
				
		    WriteToXMLElem(context);

		    context.XmlTextWriter.WriteEndElement();
		}

		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			// This sequence fixes the element order in the output; reading does not depend on it.
			XMLTools.WriteOptionalLongInElement(Id, context, "id");
			XMLTools.WriteOptionalLongInElement(Execution, context, "execution");
			XMLTools.WriteMessageInElement(Node, context, "node", typeof(MCode));
			XMLTools.WriteMessageInElement(AttributeSetId, context, "attributeSetId", typeof(MCode));
			XMLTools.WriteOptionalDateTimeInElement(CreationDate, context, "creationDate");
			XMLTools.WriteOptionalStringInElement(GuardAction, context, "guardAction");
			XMLTools.WriteMandatoryStringInElement(ExecutionType, context, "executionType");
			XMLTools.WriteOptionalDateTimeInElement(CompletionDate, context, "completionDate");
			// Each item is written under attribute with MWFAttribute as the declared type, so only
			// items of a subclass get an sdstype attribute.
			context.XmlTextWriter.WriteStartElement("attributes");
			foreach(var elem in Attributes)
				elem.WriteToXML(context, "attribute", typeof(MWFAttribute));
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("nodeTokens");
			foreach(var elem in NodeTokens)
				elem.WriteToXML(context, "nodeToken", typeof(MWFNodeToken));
			context.XmlTextWriter.WriteEndElement();
		}		

		/// <summary>
		/// Used for items of a JSON array, such as the entries of a parent's nodeTokens, which
		/// carry no property name.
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

		/// <summary>
		/// Writes the property name, defaulting to MWFNodeToken, then the object, for use inside an
		/// enclosing object that is already open.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType) {
			if (rootTagOverride != null) {
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
		  	}
			else {
				context.JsonTextWriter.WritePropertyName("MWFNodeToken");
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

		protected virtual void WriteToJSONElem(SerializationContext context)
	    {
			// Fields come out in the same order as in the XML writer.
			JSONTools.WriteOptionalLongInElement(Id, context, "id");
			JSONTools.WriteOptionalLongInElement(Execution, context, "execution");
			JSONTools.WriteMessageInElement(Node, context, "node", typeof(MCode));
			JSONTools.WriteMessageInElement(AttributeSetId, context, "attributeSetId", typeof(MCode));
			JSONTools.WriteOptionalDateTimeInElement(CreationDate, context, "creationDate");
			JSONTools.WriteOptionalStringInElement(GuardAction, context, "guardAction");
			JSONTools.WriteMandatoryStringInElement(ExecutionType, context, "executionType");
			JSONTools.WriteOptionalDateTimeInElement(CompletionDate, context, "completionDate");
			context.JsonTextWriter.WritePropertyName("attributes");
			// Array items use the unnamed WriteToJSON overload, since items carry no property
			// name; an empty list gives an empty array.
			context.JsonTextWriter.WriteStartArray();
			foreach(var elem in Attributes)
				elem.WriteToJSON(context, typeof(MWFAttribute));
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("nodeTokens");
			context.JsonTextWriter.WriteStartArray();
			foreach(var elem in NodeTokens)
				elem.WriteToJSON(context, typeof(MWFNodeToken));
			context.JsonTextWriter.WriteEndArray();
	    }
		
		public virtual void ReadFromJSON(DeserializationContext context) {
			// Each handler must leave the reader at the end of the value it read; otherwise an
			// EndObject inside a nested child token could stop this loop early.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
	        {
	            if (context.JsonTextReader.TokenType.Equals(JsonToken.PropertyName))
	            {
	                if (!ReadFromJSONElem(context))
	                    context.JsonTextReader.Skip();
	            }
				
	            context.JsonTextReader.Read();
			}
		}

		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			// On a PropertyName token, Value holds the property's name.
			switch (context.JsonTextReader.Value.ToString()) 
			{
				// Scalar helpers get the reader still on the property name, while the two MCode
				// cases below first move it onto the value.
				case "id":
					Id = JSONTools.ReadOptionalLongInElement(context);
					return true;
				case "execution":
					Execution = JSONTools.ReadOptionalLongInElement(context);
					return true;
				case "node":
					context.JsonTextReader.Read();
					Node = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "attributeSetId":
					context.JsonTextReader.Read();
					AttributeSetId = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "creationDate":
					CreationDate = JSONTools.ReadOptionalDateTimeInElement(context);
					return true;
				case "guardAction":
					GuardAction = JSONTools.ReadOptionalStringInElement(context);
					return true;
				case "executionType":
					ExecutionType = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				case "completionDate":
					CompletionDate = JSONTools.ReadOptionalDateTimeInElement(context);
					return true;
				case "attributes":
					// The list helpers also receive the reader on the property name, along with
					// the item tag and type used by the XML side.
					ListTools<MWFAttribute>.ReadListInJsonElement(Attributes, context, "attribute", typeof(MWFAttribute));
					return true;
				case "nodeTokens":
					ListTools<MWFNodeToken>.ReadListInJsonElement(NodeTokens, context, "nodeToken", typeof(MWFNodeToken));
					return true;
				default:
					return false;
			}
		}		
	}
}
