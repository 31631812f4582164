using System;
using System.Xml;
using System.Xml.Serialization;
using TorroVan.LowLevel;
using TorroVan.Messages;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages 
{
/// <summary>
/// Defines an interface of an SMS gateway that is to be used with our product. A gateway object, receiving a message with this type as its data type will interpret it as instructions to specialize itself for interfacing with a specific 3rd party gateway, or mobile network operator.
/// </summary>
[Serializable]
public class MTSMManagementClass : TorroVan.LowLevel.IMessage
{
   /// <summary>
   /// Code of the gateway management class.
   /// </summary>
   public MCode Code;
   
	//
	// INIT METHODS
	//

   /// <summary>
	/// Default constructor initializing the object. See also <seealso cref="Initialize"/> method.
	/// </summary>
	public MTSMManagementClass ()
   {
      // Fields start at their defaults; Code stays null until read or set.
      this.InitializeSpecificFields();
   }


   /// <summary>
	/// Copy constructor for this class.
	/// </summary>
   public MTSMManagementClass (MTSMManagementClass toCopy) 
   {
      // The copy is built through a constructor of Code's runtime type taking that instance, so
      // subclasses of MCode keep their type; that type must have such a constructor, or
      // CreateInstance throws.
      Code = (toCopy.Code != null) ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), (object) toCopy.Code) : null;
   }

   /// <summary>
    /// Initializes this object, to be used after contruction to adjust the object's state (when inheriting from this class, don't forget to call your base class's method if you overload this method in your derived class).
    /// </summary>
    public virtual void Initialize()
   {
      // Derived classes that override this must call it to keep this class's setup.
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
			// A self-closing element has nothing to read, and reading on would consume the next
			// sibling.
			return;
		}

		// sweep through the XML data...
		while (true)
		{
			// Advances one node per pass; the loop ends only when the depth drops below the child
			// level.
			context.XmlTextReader.Read();

			// Only direct children count; nested nodes belong to the child's own reader.
			if (context.XmlTextReader.Depth == startDepth &&
                context.XmlTextReader.NodeType == XmlNodeType.Element)
            {
                // Pushed so errors raised while reading this child name it.
                context.ErrorBag.PushContext(context.XmlTextReader.Name);
                if (!ReadFromXMLElem(context))
                {
                    // Unknown tags are only warned about, so the read carries on.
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
	      // The switch keys on the local tag name as written, case-sensitive.
	      switch (context.XmlTextReader.Name)
            {
                case "code":
                    // Reads an MCode or one of its subclasses; the concrete type comes from the
                    // element itself.
                    Code = (MCode) XMLTools.ReadCompatibleObject(
                                                      context, 
                                                      typeof(MCode));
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
                                   string               rootTagOverride,
                                   System.Type          defaultType)
	{
		// write the root element
		if (rootTagOverride != null)
		{
			context.XmlTextWriter.WriteStartElement(rootTagOverride);
		}
		else
		{
			// Fixed default tag, independent of the runtime type.
			context.XmlTextWriter.WriteStartElement("MTSMManagementClass");
		}

		// write a type attribute, if necessary
		if (defaultType != null && !defaultType.Equals(this.GetType()))
      {
         // Written only when the runtime type differs from the expected one, so readers can pick
         // the subclass.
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
		        // Passes the declared type MCode so a subclass instance gets its type tag.
		        XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
		}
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
            context.JsonTextWriter.WritePropertyName("MTSMManagementClass");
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
        {
            // Declared type MCode lets subclass values carry their type tag.
            JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
        }
    }

    /// <summary>
    /// Expects the reader inside the object; it returns on EndObject, not past it.
    /// </summary>
    public virtual void ReadFromJSON(DeserializationContext context)
    {
        // Truncated input without an EndObject ends the loop once the reader runs out of tokens.
        while (context.JsonTextReader.TokenType != JsonToken.EndObject)
        {
            // Value tokens are not dispatched; the element readers consume them.
            if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
            {
                // Unknown properties are skipped silently along with their values.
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
    /// Called only on a PropertyName token, so Value is the name here.
    /// </summary>
    protected virtual bool ReadFromJSONElem(DeserializationContext context)
    {
        switch (context.JsonTextReader.Value.ToString())
        {
            case "code":
                // Unlike the string readers, ReadCompatibleObject expects the reader already on
                // the value, so this step must come first.
                context.JsonTextReader.Read();
                // The concrete MCode subclass is chosen from the data, falling back to the
                // declared type.
                Code = (MCode)JSONTools.ReadCompatibleObject(
                                                  context,
                                                  typeof(MCode));
                return true;
        }
        // False makes the caller skip this property.
        return false;
    }
}
}
