using System;
using System.Collections.Generic;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{

/// <summary>
/// This message specifies basic properties of an end-user that are configurable by the ASP and end-users themselves by default.
/// </summary>
[Serializable]
public class MUserBaseData : TorroVan.LowLevel.IMessage
{
         /// <summary>
         /// Short codes for DateFormat, which is held as a plain string; nothing here checks that a
         /// value is one of these.
         /// </summary>
         public static readonly string DATEFORMAT_NORMAL = "N";

         public static readonly string DATEFORMAT_INVERTED = "I";

         /// <summary>
         /// Lists every allowed date-format code. Being readonly fixes only the reference; the
         /// array's items can still be changed.
         /// </summary>
         public static readonly string[] ALL_DATEFORMAT = {DATEFORMAT_NORMAL, DATEFORMAT_INVERTED} ;

	/// <summary>
	/// Labels in various languages the user's name, login name or nickname.
	/// </summary>
	public IList<MLocalizedLabel> Labels = new List<MLocalizedLabel>();
	/// <summary>
	/// Descriptions in various languages of the user that may contain further information about them, their responsibilities or accountabilities in the SMS system.
	/// </summary>
	public IList<MLocalizedDescription> Descriptions = new List<MLocalizedDescription>();
	/// <summary>
	/// Encrypted password that the user is to use.
	/// </summary>
	public string Password;
	/// <summary>
	/// Language code to select the end-user's language preferences. This implies the end-user's language of communication with the SMS components. Language codes are three-digits and use the NISO3 codes.
	/// </summary>
	public string Language;
	/// <summary>
	/// Email address of the user, used to create tickets if needed. This is possible if the <b>CreateUserTickets</b> flag of the respective owner's profile is set to true.
	/// </summary>
	public string Email;
	/// <summary>
	/// The date format to be used by the user.
	/// </summary>
	public string DateFormat;
  
   //
	// INIT METHODS
	//
	
   /// <summary>
	/// Default constructor initializing the object. See also <seealso cref="Initialize"/> method.
	/// </summary>
	public MUserBaseData ()
   {
      // Labels and Descriptions start as empty lists, never null, so writing is possible on a
      // fresh instance.
      this.InitializeSpecificFields();
   }
   
   /// <summary>
	/// Copy constructor for this class.
	/// </summary>
   public MUserBaseData (MUserBaseData toCopy) 
   {
      // The new list is separate but holds the same label objects, so changing one item affects
      // both copies.
      Labels = new List<MLocalizedLabel> (toCopy.Labels);
      Descriptions = new List<MLocalizedDescription> (toCopy.Descriptions);
      // Strings are immutable, so sharing the reference is an independent copy.
      Password = toCopy.Password;
      Language = toCopy.Language;
      Email = toCopy.Email;
      DateFormat = toCopy.DateFormat;
   }

   /// <summary>
    /// Initializes this object, to be used after contruction to adjust the object's state (when inheriting from this class, don't forget to call your base class's method if you overload this method in your derived class).
    /// </summary>
    public virtual void Initialize()
   {
      // Derived overrides must call this to keep this class's setup.
      this.InitializeSpecificFields();
   }

	//
	// INTERNAL METHODS 
	//
   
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
	public virtual void ReadFromXML(DeserializationContext context)
	{
		// what is the current depth? We'll need this to know when to stop parsing.
		int startDepth = context.XmlTextReader.Depth + 1;

		// if we have nothing to do here, simply exit--
		if (context.XmlTextReader.IsEmptyElement)
		{
			// A self-closing element has nothing to read; reading on would consume the next
			// sibling.
			return;
		}

		// sweep through the XML data...
		while (true)
		{
			// Advances one node per pass; ends only when the depth drops below the child level.
			context.XmlTextReader.Read();

			// Only direct children are handled; list items are nested and read by the list reader.
			if (context.XmlTextReader.Depth == startDepth &&
				 context.XmlTextReader.NodeType == XmlNodeType.Element)
			{
				// Pushed so warnings and errors name the child being read.
				context.ErrorBag.PushContext(context.XmlTextReader.Name);
				if (!ReadFromXMLElem(context))
				{
					// Unknown tags are warned about but do not stop the read.
					context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
				}
				// Balances the push above.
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
	protected virtual bool ReadFromXMLElem(DeserializationContext context)
	{
	      switch (context.XmlTextReader.Name)
			{
				case "labels":
					// Items are added to the existing list, so reading into a filled object
					// appends rather than replaces.
					ListTools<MLocalizedLabel>.ReadListInElement(Labels, context, "label", typeof(MLocalizedLabel));
					return true;
				case "descriptions":
					ListTools<MLocalizedDescription>.ReadListInElement(Descriptions, context, "description", typeof(MLocalizedDescription));
					return true;
				case "password":
					// Password, Language and Email may be missing; only DateFormat is mandatory.
					Password = XMLTools.ReadOptionalStringInElement(context);
					return true;
				case "language":
					Language = XMLTools.ReadOptionalStringInElement(context);
					return true;
				case "email":
					Email = XMLTools.ReadOptionalStringInElement(context);
					return true;
				case "dateFormat":
					DateFormat = XMLTools.ReadMandatoryStringInElement(context);
					return true;
			}
			// False makes the caller record an unknown-tag warning.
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
	public virtual void WriteToXML(SerializationContext context,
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
			// Fixed default tag, independent of the runtime type.
			context.XmlTextWriter.WriteStartElement("MUserBaseData");
		}

		// write a type attribute, if necessary
		if (defaultType != null && !defaultType.Equals(this.GetType()))
      {
         // Written only when the runtime type differs, so a subclass can be recognised on read.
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
	protected virtual void WriteToXMLElem(SerializationContext context)
	{
		{
				// The wrapper is written even for an empty list, and a null list throws here.
				context.XmlTextWriter.WriteStartElement("labels");
				foreach (MLocalizedLabel Labelsitem in Labels)
				{
					// Each item gets the fixed tag "label", which the list reader looks for.
					Labelsitem.WriteToXML(context, "label", typeof(MLocalizedLabel));
				}
				context.XmlTextWriter.WriteEndElement();
		}
		{
				// Same wrapper rule as labels: always written, even when empty.
				context.XmlTextWriter.WriteStartElement("descriptions");
				foreach (MLocalizedDescription Descriptionsitem in Descriptions)
				{
					// Each item uses the tag "description", matching the read side.
					Descriptionsitem.WriteToXML(context, "description", typeof(MLocalizedDescription));
				}
				context.XmlTextWriter.WriteEndElement();
		}
		XMLTools.WriteOptionalStringInElement(Password, context, "password");
		XMLTools.WriteOptionalStringInElement(Language, context, "language");
		XMLTools.WriteOptionalStringInElement(Email, context, "email");
		// DateFormat is the only mandatory string of this class.
		XMLTools.WriteMandatoryStringInElement(DateFormat, context, "dateFormat");
	}

	/// <summary>
	/// Unnamed-object form, for array elements or an already written property name.
	/// </summary>
	public virtual void WriteToJSON(SerializationContext context, System.Type defaultType)
	{
		// The caller must be at a position where a value is allowed.
		context.JsonTextWriter.WriteStartObject();

		// Type tag first, before member data.
		if (defaultType != null && !defaultType.Equals(this.GetType()))
      {
         context.JsonTextWriter.WritePropertyName("sdstype");
         context.JsonTextWriter.WriteValue(this.GetType().Name);
      }

      // write the actual data
      this.WriteToJSONElem(context);

		// Closes the object opened above.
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
    public virtual void WriteToJSON(SerializationContext context,
                                   string rootTagOverride,
                                   System.Type defaultType)
    {
        // write the root element
        if (rootTagOverride != null)
        {
            // Writes its own property name, so an object must already be open.
            context.JsonTextWriter.WritePropertyName(rootTagOverride);
        }
        else
        {
            // Fixed default name, not the runtime type name.
            context.JsonTextWriter.WritePropertyName("MUserBaseData");
        }

        // Exactly one value must follow the property name; this object is it.
        context.JsonTextWriter.WriteStartObject();

        // write a type attribute, if necessary
        if (defaultType != null && !defaultType.Equals(this.GetType()))
        {
            // Lets a polymorphic reader see the concrete subclass.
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
    protected virtual void WriteToJSONElem(SerializationContext context)
    {
        // In JSON the lists are bare arrays with no per-item tag, unlike the XML wrapper.
        context.JsonTextWriter.WritePropertyName("labels");
        context.JsonTextWriter.WriteStartArray();
        foreach (MLocalizedLabel Labelsitem in Labels)
        {
            // The unnamed-object overload is needed here because array items take no property
            // name.
            Labelsitem.WriteToJSON(context, typeof(MLocalizedLabel));
        }
        // An empty list still gives an empty array, never a missing property.
        context.JsonTextWriter.WriteEndArray();
        context.JsonTextWriter.WritePropertyName("descriptions");
        context.JsonTextWriter.WriteStartArray();
        foreach (MLocalizedDescription Descriptionsitem in Descriptions)
        {
            Descriptionsitem.WriteToJSON(context, typeof(MLocalizedDescription));
        }
        context.JsonTextWriter.WriteEndArray();
        JSONTools.WriteOptionalStringInElement(Password, context, "password");
        JSONTools.WriteOptionalStringInElement(Language, context, "language");
        JSONTools.WriteOptionalStringInElement(Email, context, "email");
        // DateFormat is the only mandatory string, matching the XML form.
        JSONTools.WriteMandatoryStringInElement(DateFormat, context, "dateFormat");
    }

    /// <summary>
    /// Expects the reader inside the object; it returns on EndObject, not past it.
    /// </summary>
    public virtual void ReadFromJSON(DeserializationContext context)
    {
        // Truncated input without an EndObject ends the loop once the reader has no more tokens.
        while (context.JsonTextReader.TokenType != JsonToken.EndObject)
        {
            // Value tokens are not dispatched; the element readers consume them.
            if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
            {
                // Unknown properties are skipped silently, unlike the XML warning.
                if (!ReadFromJSONElem(context))
                    context.JsonTextReader.Skip();
            }
            // Steps past the value just consumed or skipped.
            if (!context.JsonTextReader.Read())
                break;
        }
        // no return necessary, we've handled our element...
    }

    /// <summary>
    /// Reads an element for this class from an XML context.
    /// </summary>
    /// <param name="context">Context in which the deserialization takes place, 
    /// and which is to be used for deserialization of this element.</param>
    /// <returns>True if the element was read, False if the element is unknown.</returns>
    protected virtual bool ReadFromJSONElem(DeserializationContext context)
    {
        // Called only on a PropertyName token, so Value is the name here.
        switch (context.JsonTextReader.Value.ToString())
        {
            case "labels":
                // Appends to the existing list, as in the XML reader; the item name is passed to
                // the list reader for both formats.
                ListTools<MLocalizedLabel>.ReadListInJsonElement(Labels, context, "label", typeof(MLocalizedLabel));
                return true;
            case "descriptions":
                ListTools<MLocalizedDescription>.ReadListInJsonElement(Descriptions, context, "description", typeof(MLocalizedDescription));
                return true;
            case "password":
                Password = JSONTools.ReadOptionalStringInElement(context);
                return true;
            case "language":
                Language = JSONTools.ReadOptionalStringInElement(context);
                return true;
            case "email":
                Email = JSONTools.ReadOptionalStringInElement(context);
                return true;
            case "dateFormat":
                DateFormat = JSONTools.ReadMandatoryStringInElement(context);
                return true;
        }
        // False makes the caller skip the property and its value.
        return false;
    }
   
}


}
