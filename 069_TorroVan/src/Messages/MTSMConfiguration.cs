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
/// This message can be used to create an configuration for an SMS gateway that is to be started as an external process (native process ).
/// </summary>
[Serializable]
public class MTSMConfiguration : TorroVan.LowLevel.IMessage
{
	
	// MEMBERS IMPLEMENTATION
	//
	
   /// <summary>
   /// Node where the process is to be started.
   /// </summary>
   public string Node;
   /// <summary>
   /// Owner of the process.
   /// </summary>
   public string Owner;
   /// <summary>
   /// Password of the owner.
   /// </summary>
   public string OwnerPassword;
   /// <summary>
   /// Options with which the process is to be used (e.g. "-D:mydir"), mandatory or empty. Multiple options are allowed: separate multiple options with space. 
   /// A typical option is -D:major_language, where major language is the preferred language formultilingual texts in UTF-8 format. Multilingual texts can be disabled with
   /// the -D as output option. In this case the texts must be translated on system only in and all texts are returned in the prefered language.
   /// Supported parameters are described further below.
   /// </summary>
   public string Options;
   /// <summary>
   /// Name of the user which is to be replaced in the configuration file. Network gateways need to insert the name of their user for authentication purposes with their respective network operators.
   /// </summary>
   public string User;
   /// <summary>
   /// Password of the user which is to be replaced in the configuration file. Network gateways need to insert the name of their user for authentication purposes with their respective network operators.
   /// </summary>
   public string UserPassword;
   
   /// <summary>
   /// Gateway configuration file. A configuration file is required by all network gateways. This file can have a generic name (e.g. bli_mnb) as the configuration process will rename it to suit the process name. On Windows systems this is done simply adding .ini to the name of the configuration process. For UNIX systems, a soft link must be created on all nodes where a network gateway is to be started on-demand after the configuration process had been started.
   /// </summary>
   public string ConfigurationFile;
   /// <summary>
   /// Name of the log-file for reporting processing errors and notices. This name must not necessarily be equal to the process name as reported by the SMS process management tools. Log files are available on a variety of infrastructures with virtual nodes. Once the file has been copied into the respective directory the file the log file will be named as the process borrowing that file. When this process has finished the log file will be moved to a generic name derived from the process name.
   /// </summary>
   public string LogFile;



	//
	// INIT METHODS
	//

   /// <summary>
	/// Default constructor initializing the object. See also <seealso cref="Initialize"/> method.
	/// </summary>
	public MTSMConfiguration ()
   {
      // All fields stay null until read or set.
      this.InitializeSpecificFields();
   }


   /// <summary>
	/// Copy constructor for this class.
	/// </summary>
   public MTSMConfiguration (MTSMConfiguration toCopy) 
   {
      // Strings are immutable, so copying references gives a fully independent copy.
      Node = toCopy.Node;
      Owner = toCopy.Owner;
      OwnerPassword = toCopy.OwnerPassword;
      Options = toCopy.Options;
      User = toCopy.User;
      UserPassword = toCopy.UserPassword;
      ConfigurationFile = toCopy.ConfigurationFile;
      LogFile = toCopy.LogFile;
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

			// Only direct children are handled; nested nodes are skipped by depth.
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
	      // Tag names are matched case-sensitively, in camel case, unlike the field names.
	      switch (context.XmlTextReader.Name)
            {
                // A repeated tag overwrites the earlier value; the last one wins.
                case "node":
                    Node = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "owner":
                    Owner = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "ownerPassword":
                    OwnerPassword = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                // Options is the only optional string here; all other members go through the
                // mandatory reader.
                case "options":
                    Options = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "user":
                    User = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "userPassword":
                    UserPassword = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "configurationFile":
                    ConfigurationFile = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "logFile":
                    LogFile = XMLTools.ReadMandatoryStringInElement(context);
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
			context.XmlTextWriter.WriteStartElement("MTSMConfiguration");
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
		// Members are written in a fixed order matching the read switch; reading does not depend
		// on order.
		XMLTools.WriteMandatoryStringInElement(Node, context, "node");
		XMLTools.WriteMandatoryStringInElement(Owner, context, "owner");
		// Both passwords are written as they are held in these fields.
		XMLTools.WriteMandatoryStringInElement(OwnerPassword, context, "ownerPassword");
		// Options is written through the optional writer, as it may be missing.
		XMLTools.WriteOptionalStringInElement(Options, context, "options");
		XMLTools.WriteMandatoryStringInElement(User, context, "user");
		XMLTools.WriteMandatoryStringInElement(UserPassword, context, "userPassword");
		XMLTools.WriteMandatoryStringInElement(ConfigurationFile, context, "configurationFile");
		XMLTools.WriteMandatoryStringInElement(LogFile, context, "logFile");
	}

    
    /// <summary>
    /// Unnamed-object form, for array elements or an already written property name.
    /// </summary>
    public virtual void WriteToJSON(SerializationContext context, System.Type defaultType)
    {
        // The caller must be at a position where a value is allowed.
        context.JsonTextWriter.WriteStartObject();

        // Type tag goes first, before member data.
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
            context.JsonTextWriter.WritePropertyName("MTSMConfiguration");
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
        // Same order and names as the XML form, so both formats carry the same members.
        JSONTools.WriteMandatoryStringInElement(Node, context, "node");
        JSONTools.WriteMandatoryStringInElement(Owner, context, "owner");
        JSONTools.WriteMandatoryStringInElement(OwnerPassword, context, "ownerPassword");
        // Options goes through the optional writer, as it may be missing.
        JSONTools.WriteOptionalStringInElement(Options, context, "options");
        JSONTools.WriteMandatoryStringInElement(User, context, "user");
        JSONTools.WriteMandatoryStringInElement(UserPassword, context, "userPassword");
        JSONTools.WriteMandatoryStringInElement(ConfigurationFile, context, "configurationFile");
        JSONTools.WriteMandatoryStringInElement(LogFile, context, "logFile");
    }

    /// <summary>
    /// Expects the reader inside the object; it returns on EndObject, not past it.
    /// </summary>
    public virtual void ReadFromJSON(DeserializationContext context)
    {
        // Truncated input without an EndObject ends this loop when the reader runs out of tokens.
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
    /// Called only on a PropertyName token, so Value is the name here.
    /// </summary>
    protected virtual bool ReadFromJSONElem(DeserializationContext context)
    {
        // Names are matched case-sensitively, the same camel case as in XML.
        switch (context.JsonTextReader.Value.ToString())
        {
            case "node":
                Node = JSONTools.ReadMandatoryStringInElement(context);
                return true;
            case "owner":
                Owner = JSONTools.ReadMandatoryStringInElement(context);
                return true;
            case "ownerPassword":
                OwnerPassword = JSONTools.ReadMandatoryStringInElement(context);
                return true;
            // Options is the only member read as optional, matching the writer.
            case "options":
                Options = JSONTools.ReadOptionalStringInElement(context);
                return true;
            case "user":
                User = JSONTools.ReadMandatoryStringInElement(context);
                return true;
            case "userPassword":
                UserPassword = JSONTools.ReadMandatoryStringInElement(context);
                return true;
            case "configurationFile":
                ConfigurationFile = JSONTools.ReadMandatoryStringInElement(context);
                return true;
            case "logFile":
                LogFile = JSONTools.ReadMandatoryStringInElement(context);
                return true;
        }
        // False makes the caller skip the property and its value.
        return false;
    }
}
}
