/*
 * Holds a work form definition made of a code, an ordered list of field groups and an optional
 * adapt-form script, on top of the inherited form info, and moves it to and from XML and JSON.
 * Each public read or write method handles the surrounding element or object and passes the fields
 * to the matching Elem method. That method calls the base class first, so inherited fields are
 * written first and inherited tags are matched first on read. The copy constructor and the read
 * methods fill the same three fields that the write methods emit.
 */
namespace TorroVan.Messages {
using System;
using System.Collections.Generic;
using TorroVan.LowLevel;
using System.Xml;
using Newtonsoft.Json;
using ZalmeZa.Tools;

/// <summary>
/// Detailed work form definition
/// </summary>
[Serializable]
public class MWFFormDefinition: MFormInfo {

    #region fields

    public MCode Code;
	public string AdaptFormScript;
	public IList<MWFFieldGroupDefinition> Groups = new List<MWFFieldGroupDefinition>();
	#endregion

	//
	// CLASS CONSTRUCTION
	//
	
    /// <summary>
    /// Construction by initialization of the fields to a default value
    /// </summary>
    public MWFFormDefinition () {
		InitializeSpecificFields();
	}
	
    /// <summary>
    /// Copy constructor
    /// </summary>
    public MWFFormDefinition (MWFFormDefinition toCopy)  : base (toCopy) {
		// The copy of Code is built by invoking a constructor of its runtime type that takes the
		// source code object, so a subclass of MCode stays that subclass; a null Code stays null.
		Code = toCopy.Code != null ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null;
		// Only the list is new: the group objects inside are the same instances as in toCopy, so
		// editing a group affects both definitions, while adding or removing groups affects only
		// one.
		Groups = new List<MWFFieldGroupDefinition>(toCopy.Groups);
		AdaptFormScript  = toCopy.AdaptFormScript;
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
	    // Direct children sit one level below the start element; e.g. a form element at depth 2
	    // has its fields at depth 3 and its end tag back at depth 2, which ends the loop.
	    int childDepth = context.XmlTextReader.Depth + 1;
	    // A self-closing element has no children and no end tag, so reading on would run into the
	    // parent's nodes.
	    if (context.XmlTextReader.IsEmptyElement == true) return;
	    while (true) {
	        context.XmlTextReader.Read();
	        // Only elements at the child depth are dispatched; text, whitespace and deeper nodes
	        // left unread by a handler are passed over by the next Read.
	        if (context.XmlTextReader.Depth == childDepth && context.XmlTextReader.NodeType == XmlNodeType.Element) {
	            // The tag name is pushed so any warning or error from the handler is reported
	            // under this tag, and it is popped afterwards whether or not the tag was known.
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
        // Inherited tags are offered to the base class first; only tags it rejects reach the
        // switch, and false tells ReadFromXML to log an unknown tag.
        if( base.ReadFromXMLElem(context) ) {
            return true;
        }
		switch (context.XmlTextReader.Name) {
			case "code":
				Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
				return true;

			case "groups":
		        // Groups are read into the existing list object, with each entry expected as a
		        // group element.
		        ListTools<MWFFieldGroupDefinition>.ReadListInElement(Groups, context, "group", typeof(MWFFieldGroupDefinition));
			    return true;

			case "adaptFormScript":
				AdaptFormScript = XMLTools.ReadOptionalStringInElement(context);
				return true;
    	}
    	return false;
	}

    /// <inheritdoc/>
    public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
        if (rootTagOverride != null) { 
            context.XmlTextWriter.WriteStartElement(rootTagOverride);
        } else {
            context.XmlTextWriter.WriteStartElement("MWFFormDefinition");
        }
        // The sdstype attribute records the concrete class name only when the caller expects
        // another type, e.g. a subclass written where MWFFormDefinition is expected.
        if ((defaultType != null) && (defaultType.Equals(this.GetType()) == false)) {
            context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
        }
		
		WriteToXMLElem(context);

        context.XmlTextWriter.WriteEndElement(); // MWFFormDefinition
    }

    /// <inheritdoc/>
    protected override void WriteToXMLElem (SerializationContext context) {
        base.WriteToXMLElem(context);
		XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
		// The groups wrapper is always written, so an empty list appears as an empty element
		// rather than being left out.
		context.XmlTextWriter.WriteStartElement("groups");
		foreach (MWFFieldGroupDefinition dataVal in Groups) { dataVal.WriteToXML (context, "group", typeof(MWFFieldGroupDefinition)); }
		context.XmlTextWriter.WriteEndElement();
		XMLTools.WriteOptionalStringInElement(AdaptFormScript, context, "adaptFormScript");
    }

    /// <inheritdoc/>
    public override void WriteToJSON(SerializationContext context, Type defaultType) {
        // This overload writes a bare object with no property name, as needed for array items such
        // as the groups written below.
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
        // The property name is written before the object, so this overload must be called while an
        // enclosing object is open.
        if (rootTagOverride != null) { 
            context.JsonTextWriter.WritePropertyName(rootTagOverride);
        } else {
            context.JsonTextWriter.WritePropertyName("MWFFormDefinition");
        }
        context.JsonTextWriter.WriteStartObject();
        if ((defaultType != null) && (defaultType.Equals(this.GetType()) == false)) {
            context.JsonTextWriter.WritePropertyName("sdstype");
            context.JsonTextWriter.WriteValue(GetType().Name);
        }
		
		WriteToJSONElem(context);

        context.JsonTextWriter.WriteEndObject(); // MWFFormDefinition
    }

    /// <inheritdoc/>
    protected override void WriteToJSONElem (SerializationContext context) {
        base.WriteToJSONElem(context);
		JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
        context.JsonTextWriter.WritePropertyName("groups"); context.JsonTextWriter.WriteStartArray();
		foreach (MWFFieldGroupDefinition dataVal in Groups) { dataVal.WriteToJSON (context, typeof(MWFFieldGroupDefinition)); }
		context.JsonTextWriter.WriteEndArray();
		JSONTools.WriteOptionalStringInElement(AdaptFormScript, context, "adaptFormScript");
    }

    /// <inheritdoc/>
    public override void ReadFromJSON(DeserializationContext context) {
	    // The loop stops at this object's closing brace; properties no handler accepts are skipped
	    // together with their value, so the closing brace of a nested unknown object is not
	    // mistaken for this object's end.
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
		switch (context.JsonTextReader.Value.ToString()) {
			case "code":
		        // The reader is moved from the property name onto its value before the code object
		        // is read.
		        context.JsonTextReader.Read();
				Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			case "groups":
		        ListTools<MWFFieldGroupDefinition>.ReadListInJsonElement(Groups, context, "group", typeof(MWFFieldGroupDefinition));
			    return true;

			case "adaptFormScript":
				AdaptFormScript = JSONTools.ReadOptionalStringInElement(context);
				return true;
		}
	    return false;
	}

} // MWFFormDefinition
} // Messages
