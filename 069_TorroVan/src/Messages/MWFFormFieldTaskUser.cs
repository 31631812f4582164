/*
 * Describes a task user identified through form fields, holding two lists of MCode entries for
 * user fields and user group fields besides what MWFTaskUser holds, and serializes them to and
 * from XML and JSON. The public read and write methods handle the enclosing element or object and
 * pass the fields to the Elem methods. Those call the base class before handling their own fields,
 * so inherited fields are written first and inherited tags are matched first.
 */
namespace TorroVan.Messages {
using System;
using System.Collections.Generic;
using TorroVan.LowLevel;
using System.Xml;
using Newtonsoft.Json;
using ZalmeZa.Tools;

/// <summary>
/// Task user which is defined by a certain fields such as reporter or owner of some work form
/// </summary>
[Serializable]
public class MWFFormFieldTaskUser: MWFTaskUser {
    #region fields

	/// <summary>
	/// Both lists start empty, so writing an object with no entries still produces the wrapper
	/// elements and empty arrays.
	/// </summary>
	public IList<MCode> UserFields = new List<MCode>();
	public IList<MCode> UserGroupFields = new List<MCode>();
	#endregion

	//
	// CLASS CONSTRUCTION
	//
	
    /// <summary>
    /// Construction by initialization of the fields to a default value
    /// </summary>
    public MWFFormFieldTaskUser () {
		InitializeSpecificFields();
	}
	
    /// <summary>
    /// Copy constructor
    /// </summary>
    public MWFFormFieldTaskUser (MWFFormFieldTaskUser toCopy)  : base (toCopy) {
		// The lists are new but their MCode entries are the same instances as in toCopy, unlike
		// the Code of MWFFormDefinition, which its copy constructor duplicates.
		UserFields = new List<MCode>(toCopy.UserFields);
		UserGroupFields = new List<MCode>(toCopy.UserGroupFields);
    }

    /// <inheritdoc/>
    public override void Initialize() {
        base.Initialize();
		InitializeSpecificFields();
	}
	
    /// <inheritdoc/>
    private void InitializeSpecificFields() {
		}
        
	//
	// CLASS SERIALIZATION
	//
	
    /// <inheritdoc/>
	public override void ReadFromXML (DeserializationContext context) {
	    // Child elements lie one depth below the start tag; once the reader climbs back to the
	    // start tag's depth, the end tag is reached and the loop stops.
	    int childDepth = context.XmlTextReader.Depth + 1;
	    // A self-closing element has no content to read, and looping would consume the parent's
	    // nodes.
	    if (context.XmlTextReader.IsEmptyElement == true) return;
	    while (true) {
	        context.XmlTextReader.Read();
	        if (context.XmlTextReader.Depth == childDepth && context.XmlTextReader.NodeType == XmlNodeType.Element) {
	            // Each child's name becomes the error context, so the unknown-tag warning and any
	            // handler errors name the tag they belong to.
	            context.ErrorBag.PushContext(context.XmlTextReader.Name);
	            if (ReadFromXMLElem(context) == false) {
	                context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
	            }
	            context.ErrorBag.PopContext(); // Name
	        } else if (context.XmlTextReader.Depth < childDepth) {
	            break;
	        }
	    }
	}

    /// <inheritdoc/>
    protected override bool ReadFromXMLElem (DeserializationContext context) {
        // Base-class tags are tried first; false from here makes ReadFromXML log an unknown tag.
        if( base.ReadFromXMLElem(context) ) {
            return true;
        }
		switch (context.XmlTextReader.Name) {

			case "userFields":
		        // Each entry of userFields is expected as a userField element and read as an MCode
		        // into the existing list.
		        ListTools<MCode>.ReadListInElement(UserFields, context, "userField", typeof(MCode));
			    return true;

			case "userGroupFields":
		        ListTools<MCode>.ReadListInElement(UserGroupFields, context, "userGroupField", typeof(MCode));
			    return true;
    	}
    	return false;
	}

    /// <inheritdoc/>
    public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
        if (rootTagOverride != null) { 
            context.XmlTextWriter.WriteStartElement(rootTagOverride);
        } else {
            context.XmlTextWriter.WriteStartElement("MWFFormFieldTaskUser");
        }
        // sdstype is written only when a default type is given and differs from the runtime type,
        // naming the concrete subclass in the output.
        if ((defaultType != null) && (defaultType.Equals(this.GetType()) == false)) {
            context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
        }
		
		WriteToXMLElem(context);

        context.XmlTextWriter.WriteEndElement(); // MWFFormFieldTaskUser
    }

    /// <inheritdoc/>
    protected override void WriteToXMLElem (SerializationContext context) {
        base.WriteToXMLElem(context);
		context.XmlTextWriter.WriteStartElement("userFields");
		// Entries are written with MCode as the default type, so an entry of a subclass of MCode
		// carries its own sdstype attribute.
		foreach (MCode dataVal in UserFields) { dataVal.WriteToXML (context, "userField", typeof(MCode)); }
		context.XmlTextWriter.WriteEndElement();
		context.XmlTextWriter.WriteStartElement("userGroupFields");
		foreach (MCode dataVal in UserGroupFields) { dataVal.WriteToXML (context, "userGroupField", typeof(MCode)); }
		context.XmlTextWriter.WriteEndElement();
    }

    /// <inheritdoc/>
    public override void WriteToJSON(SerializationContext context, Type defaultType) {
        // Writes an unnamed object, the form used for items inside a JSON array.
        context.JsonTextWriter.WriteStartObject();
        if ((defaultType != null) && (defaultType.Equals(this.GetType()) == false)) {
            context.JsonTextWriter.WritePropertyName("sdstype");
            context.JsonTextWriter.WriteValue(GetType().Name);
        }

		WriteToJSONElem(context);

	    context.JsonTextWriter.WriteEndObject();
	}

    /// <inheritdoc/>
    public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
        // Writes a named property holding the object, so an enclosing object must already be open.
        if (rootTagOverride != null) { 
            context.JsonTextWriter.WritePropertyName(rootTagOverride);
        } else {
            context.JsonTextWriter.WritePropertyName("MWFFormFieldTaskUser");
        }
        context.JsonTextWriter.WriteStartObject();
        if ((defaultType != null) && (defaultType.Equals(this.GetType()) == false)) {
            context.JsonTextWriter.WritePropertyName("sdstype");
            context.JsonTextWriter.WriteValue(GetType().Name);
        }
		
		WriteToJSONElem(context);

        context.JsonTextWriter.WriteEndObject(); // MWFFormFieldTaskUser
    }

    /// <inheritdoc/>
    protected override void WriteToJSONElem (SerializationContext context) {
        base.WriteToJSONElem(context);
        context.JsonTextWriter.WritePropertyName("userFields"); context.JsonTextWriter.WriteStartArray();
		foreach (MCode dataVal in UserFields) { dataVal.WriteToJSON (context, typeof(MCode)); }
		context.JsonTextWriter.WriteEndArray();
        context.JsonTextWriter.WritePropertyName("userGroupFields"); context.JsonTextWriter.WriteStartArray();
		foreach (MCode dataVal in UserGroupFields) { dataVal.WriteToJSON (context, typeof(MCode)); }
		context.JsonTextWriter.WriteEndArray();
    }

    /// <inheritdoc/>
    public override void ReadFromJSON(DeserializationContext context) {
	    // Scans properties until this object's closing brace; an unrecognized property is skipped
	    // together with its value, and Read then moves to the next token.
	    while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
	        if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
	            if (ReadFromJSONElem(context) == false) {
	                context.JsonTextReader.Skip();
	            }
	        }
	        context.JsonTextReader.Read();
	    }
	}

    /// <inheritdoc/>
    protected override bool ReadFromJSONElem (DeserializationContext context) {
        if( base.ReadFromJSONElem(context) ) {
            return true;
        }
		// On a PropertyName token the reader's Value is the property name, which selects the
		// field.
		switch (context.JsonTextReader.Value.ToString()) {
			case "userFields":
		        ListTools<MCode>.ReadListInJsonElement(UserFields, context, "userField", typeof(MCode));
			    return true;
			case "userGroupFields":
		        ListTools<MCode>.ReadListInJsonElement(UserGroupFields, context, "userGroupField", typeof(MCode));
			    return true;
		}
	    return false;
	}

} // MWFFormFieldTaskUser
} // Messages
