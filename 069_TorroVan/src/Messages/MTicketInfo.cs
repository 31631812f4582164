using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{

/// <summary>
/// Ticket details plus a Code; reading and writing defer to the base class first, so the base
/// members always come before "code" in the output.
/// </summary>
[Serializable]
public class MTicketInfo : MTicketCreateData
{
   /// <summary>
   /// The code identifier for which the opice is requested. The identifier can have length 6 or 13 and is subject to an integrity checksum check. The integrity checksum must match.
   /// </summary>
   public string Code;

   //
   // INIT METHODS
   
   /// <summary>
   /// Default constructor initializing the object. See also <seealso cref="Initialize"/> method.
   /// </summary>
   public MTicketInfo()
   {
      // Only this class's own fields are set up here; the base default constructor runs first by
      // language rule.
      this.InitializeSpecificFields();
   }
   
   /// <summary>
   /// Copy constructor for this class.
   /// </summary>
   public MTicketInfo(MTicketInfo toCopy) : base(toCopy)
   {
      // Strings are immutable, so sharing the reference gives an independent copy of Code.
      Code = toCopy.Code;
   }

   /// <summary>
   /// Initializes this object, to be used after construction to adjust the object's state (when inheriting from this class, don't forget to call your base class's method if you overload this method in your derived class).
   /// </summary>
   public override void Initialize()
   {
      // Base state must be reset before this class's fields, so derived setup can rely on it.
      base.Initialize();
      this.InitializeSpecificFields();
   }
   
   //
   // INTERNAL METHODS 
   
   
   private void InitializeSpecificFields()
   {
   }


   //
   // READING METHODS
   //
   
   /// <summary>
	/// Reads data for this class from the specified XML context (see ).
	/// This method's current mode of operation cannot be overridden 
	/// (it is called recursively to read members of this object as well.
	/// </summary>
   /// <param name="context">The <see cref="DeserializationContext"/> to use to read the data with.</param>
	public override void ReadFromXML(DeserializationContext context)
	{
		// what is the current depth? We'll need this to know when to stop parsing.
		int startDepth = context.XmlTextReader.Depth + 1;

		// if we have nothing to do here, simply exit--
		if (context.XmlTextReader.IsEmptyElement)
		{
			// A self-closing element has no end tag, so reading on would walk into the next
			// sibling and consume data that is not ours.
			return;
		}

		// sweep through the XML data...
		while (true)
		{
			// Each pass advances one node; the loop relies on the reader reaching a shallower
			// depth to stop, so a truncated document ends in a reader exception, not here.
			context.XmlTextReader.Read();

			// Only direct children are dispatched; deeper nodes are skipped over because their own
			// readers consume them.
			if (context.XmlTextReader.Depth == startDepth &&
				 context.XmlTextReader.NodeType == XmlNodeType.Element)
			{
				// The tag name is pushed so any warning or error raised while reading this child
				// is attributed to it.
				context.ErrorBag.PushContext(context.XmlTextReader.Name);
				if (!ReadFromXMLElem(context))
				{
					// Unknown tags are reported but not fatal, so extra elements from newer
					// senders do not abort the read.
					context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
				}
				// Must balance the push above on every path, or later entries get the wrong
				// context.
				context.ErrorBag.PopContext();
			}
			else if (context.XmlTextReader.Depth < startDepth)
			{
				// this means we're done--we can simply exit here.
				break;
			}
		}
		// no return necessary, we've handled our element...
	}

	/// <summary>
	/// Reads an element for this class from an XML context.
	/// </summary>
   /// <param name="context">Context in which the deserialization takes place, 
   /// and which is to be used for deserialization of this element.</param>
	/// <returns>True if the element was read, False if the element is unknown.</returns>
	protected override bool ReadFromXMLElem(DeserializationContext context)
	{
       // Base members take priority: a base tag named "code" would never reach this switch.
       if (base.ReadFromXMLElem(context)) return true;
		switch (context.XmlTextReader.Name)
		{
			case "code":
				// A missing or empty value is handled inside the mandatory-string reader, not
				// here.
				Code = XMLTools.ReadMandatoryStringInElement(context);
				return true;
		}
		// False lets the caller log the tag as unknown.
		return false;
	}

   //
   // WRITING METHODS
   //
   
	/// <summary>
   /// Writes XML data for this class into the specified XML context (<seealso cref="SerializationContext.XmlTextWriter"/>).
   /// .
	/// This method's current mode of operation cannot be overridden 
	/// (it is called recursively to write members of this object as well.
	/// </summary>
   /// <param name="context">The <see cref="SerializationContext"/> to use to write the data with.</param>
   /// <param name="rootTagOverride">The root tag to use (will modify the output data).</param>
   /// <param name="defaultType">The default type to use for serialization: if null, no type attribute will be written. Otherwise, unmatched types will result in WARNING entries added to the context</param>
	public override void WriteToXML(SerializationContext context, 
                                   string              rootTagOverride,
                                   System.Type         defaultType)
	{
		// write the root element
		if (rootTagOverride != null)
		{
			context.XmlTextWriter.WriteStartElement(rootTagOverride);
		}
		else
		{
			// The default tag is the fixed class name, not GetType().Name, so a derived type
			// without an override still writes "MTicketInfo".
			context.XmlTextWriter.WriteStartElement("MTicketInfo");
		}

		// write a type attribute, if necessary
		if (defaultType != null && !defaultType.Equals(this.GetType()))
      {
         // The runtime type name is written only when it differs from what the reader expects, so
         // readers can pick the right subclass.
         context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
      }

      // write the actual data
      this.WriteToXMLElem(context);

		// write closing tag of root element
		context.XmlTextWriter.WriteEndElement();
	}

	/// <summary>
   /// Writes XML data for this class's members (as defined in the Specification).
	/// This method's current mode of operation cannot be overridden 
	/// (it is called recursively to write members of this object as well.
	/// </summary>
   /// <param name="context">The <see cref="SerializationContext"/> to use to write the data with.</param>
	protected override void WriteToXMLElem(SerializationContext context)
	{
       base.WriteToXMLElem(context);
		// Base members first, then "code", matching the read order.
		XMLTools.WriteMandatoryStringInElement(Code, context, "code");
	}

	/// <summary>
	/// Writes an unnamed object, for use as an array element or where the property name is already
	/// written.
	/// </summary>
	public override void WriteToJSON(SerializationContext context, System.Type defaultType)
	{
		// The caller must have positioned the writer where a value is allowed.
		context.JsonTextWriter.WriteStartObject();

		// Same type tagging as the XML form, so polymorphic JSON can be read back.
		if (defaultType != null && !defaultType.Equals(this.GetType()))
      {
         context.JsonTextWriter.WritePropertyName("sdstype");
         context.JsonTextWriter.WriteValue(this.GetType().Name);
      }

      // write the actual data
      this.WriteToJSONElem(context);

		// Closes the object opened above; the writer is left after the value.
		context.JsonTextWriter.WriteEndObject();
	}

    /// <summary>
    /// Writes XML data (in JSON format) for this class into the specified JSON context (<seealso cref="SerializationContext.JsonTextWriter"/>).
    /// .
    /// This method's current mode of operation cannot be overridden 
    /// (it is called recursively to write members of this object as well.
    /// </summary>
    /// <param name="context">The <see cref="SerializationContext"/> to use to write the data with.</param>
    /// <param name="rootTagOverride">The root tag to use (will modify the output data).</param>
    /// <param name="defaultType">The default type to use for serialization: if null, no type attribute will be written. Otherwise, unmatched types will result in WARNING entries added to the context</param>
    public override void WriteToJSON(SerializationContext context,
                                    string rootTagOverride,
                                    System.Type defaultType)
    {
        // write the root element
        if (rootTagOverride != null)
        {
            // This overload writes its own property name, so it must be called inside an open
            // object.
            context.JsonTextWriter.WritePropertyName(rootTagOverride);
        }
        else
        {
            context.JsonTextWriter.WritePropertyName("MTicketInfo");
        }

        // The property name above must be followed by exactly one value, which is this object.
        context.JsonTextWriter.WriteStartObject();

        // write a type attribute, if necessary
        if (defaultType != null && !defaultType.Equals(this.GetType()))
        {
            // "sdstype" is always the first property, before any member data.
            context.JsonTextWriter.WritePropertyName("sdstype");
            context.JsonTextWriter.WriteValue(this.GetType().Name);
        }

        // write the actual data
        this.WriteToJSONElem(context);


        // write closing tag of root element
        context.JsonTextWriter.WriteEndObject();
    }

    /// <summary>
    /// Writes XML data (in JSON format) for this class's members (as defined in the Specification).
    /// This method's current mode of operation cannot be overridden 
    /// (it is called recursively to write members of this object as well.
    /// </summary>
    /// <param name="context">The <see cref="SerializationContext"/> to use to write the data with.</param>
    protected override void WriteToJSONElem(SerializationContext context)
    {
        // Base members are written first, in the same order as the XML form.
        base.WriteToJSONElem(context);
        JSONTools.WriteMandatoryStringInElement(Code, context, "code");
    }

    /// <summary>
    /// Expects the reader positioned inside the object; it stops on the EndObject token, leaving
    /// the reader there for the caller.
    /// </summary>
    public override void ReadFromJSON(DeserializationContext context)
    {
        // Reaching the end of input without an EndObject makes Read stop advancing, so the loop
        // would not end on truncated data.
        while (context.JsonTextReader.TokenType != JsonToken.EndObject)
        {
            // Only property names are dispatched; value tokens are passed over here because the
            // element readers consume them.
            if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
            {
                // Unknown properties are skipped together with their value, unlike XML where they
                // raise a warning.
                if (!ReadFromJSONElem(context))
                    context.JsonTextReader.Skip();
            }
            // Moves past the last token consumed by the element reader, or past a skipped value.
            context.JsonTextReader.Read();
        }
        // no return necessary, we've handled our element...
    }

    /// <summary>
    /// Reads an element for this class from an XML context.
    /// </summary>
    /// <param name="context">Context in which the deserialization takes place, 
    /// and which is to be used for deserialization of this element.</param>
    /// <returns>True if the element was read, False if the element is unknown.</returns>
    protected override bool ReadFromJSONElem(DeserializationContext context)
    {
        // Base properties are tried first, so a shared name is always taken by the base.
        if (base.ReadFromJSONElem(context)) return true;
        // Value is the property name because the caller only calls this on a PropertyName token.
        switch (context.JsonTextReader.Value.ToString())
        {
            case "code":
                // The reader is left on the property name; the mandatory-string reader is expected
                // to advance to the value itself.
                Code = JSONTools.ReadMandatoryStringInElement(context);
                return true;
        }
        // False makes the caller skip the property and its value.
        return false;
    }
}


}
