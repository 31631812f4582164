using ZalmeZa.Tools;
using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    #region MUserPersonalizationKey
    /* Personalization key identifiers. The key is uniquely identified inside a namespace*/

    /* Visible fields :
     *   o application     string    Application identification. Values = {"WEBAPPS" ; "ADDINS"}
     *   o type     string    Type of personalization data. Values = {"BOOL" ; "INT" ; "STRING"}
     *   o dialog     string (64)    may be undefined    Name of dialog to which the personalization refers
     *   o component     string (64)    may be undefined    Name of the specific dialog component (subset of a view)  to which the personalization refers
     *   o instanceId     MCode    may be undefined    Unique identifier of the specific window instance to which the personalization refers.
     *   o key     string (64)    may be undefined    Key under which the personalization data is stored
     *
     */

    [Serializable]
    public class MUserPersonalizationKey : IMessage
    {
      // Possible values of Application's property :

      public static readonly System.String APPLICATION_WEBAPPS = "WEBAPPS";
      /// <summary>
      /// Application must be one of the values in ALL_APPLICATION. It is written as a mandatory
      /// element.
      /// </summary>
      public static readonly System.String APPLICATION_ADDINS = "ADDINS";

      // All possible values for Application
      public static readonly String[] ALL_APPLICATION =
      {
        APPLICATION_WEBAPPS,
        APPLICATION_ADDINS
      };

      // Possible values of Type's property :

      public static readonly System.String TYPE_BOOLEAN = "BOOL";
      /// <summary>
      /// Type names the kind of stored value. The accepted values are those in ALL_TYPE.
      /// </summary>
      public static readonly System.String TYPE_INTEGER = "INT";
      public static readonly System.String TYPE_STRING = "STRING";

      // All possible values for Type
      public static readonly String[] ALL_TYPE =
      {
        TYPE_BOOLEAN,
        TYPE_INTEGER,
        TYPE_STRING
      };

      // The different properties :

      //   o application     string    Application identification. Values = {"WEBAPPS" ; "ADDINS"}
      public System.String Application;
      //   o type     string    Type of personalization data. Values = {"BOOL" ; "INT" ; "STRING"}
      public System.String Type;
      //   o dialog     string (64)    may be undefined    Name of dialog to which the personalization refers
      public System.String Dialog;
      //   o component     string (64)    may be undefined    Name of the specific dialog component (subset of a view)  to which the personalization refers
      public System.String Component;
      //   o instanceId     MCode    may be undefined    Unique identifier of the specific window instance to which the personalization refers.
      public MCode InstanceId;
      //   o key     string (64)    may be undefined    Key under which the personalization data is stored
      public System.String Key;

		  #region Constructors
	    /// <summary>
	    /// No field has a default, so every field, including the mandatory application and type,
	    /// starts null until set.
	    /// </summary>
	    public MUserPersonalizationKey()
	    {
	      InitializeSpecificFields();
	    }
	    
	    /// <summary>
	    /// No base constructor is involved, since the class has no message base. Strings are shared
	    /// because they are immutable.
	    /// </summary>
	    public MUserPersonalizationKey (
        MUserPersonalizationKey toCopy)
	    {
    Application = toCopy.Application;
    Type = toCopy.Type;
    Dialog = toCopy.Dialog;
    Component = toCopy.Component;
    // Clones InstanceId through its runtime type, so any subclass of MCode is preserved. That type
    // needs a public constructor taking its own type.
    InstanceId = (toCopy.InstanceId != null ? (MCode) (Activator.CreateInstance(toCopy.InstanceId.GetType(), new object[] { toCopy.InstanceId })) : null);
    Key = toCopy.Key;
	    }
	    
	    /// <summary>
	    /// Virtual so that subclasses can reset their own fields too. They should call this method.
	    /// </summary>
	    public virtual void Initialize()
	    {
	      InitializeSpecificFields();
	    }
	    
	    private void InitializeSpecificFields()
	    {
	    }
	    #endregion

      #region  XML Serialization
      public virtual void ReadFromXML(DeserializationContext context)
      {
        // Fields are the elements one level below this message's start tag.
        int startDepth = context.XmlTextReader.Depth + 1;
        // An empty element has no children and no end tag to end the loop.
        if (context.XmlTextReader.IsEmptyElement)
          return; // Do nothing

        // Ends when depth falls below child level, just after this element's end tag.
        while (true)
        {
          context.XmlTextReader.Read();
          if (context.XmlTextReader.Depth == startDepth)
          {
            if (context.XmlTextReader.NodeType == XmlNodeType.Element)
            {
              context.ErrorBag.PushContext(context.XmlTextReader.Name);
              // An unknown child produces a warning, recorded under its tag name.
              if (!ReadFromXMLElem(context))
                context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
              context.ErrorBag.PopContext();
            }
          }
          else if (context.XmlTextReader.Depth < startDepth)
            break;
        }
      }

      /// <summary>
      /// This is the root of the read chain. Subclasses should try their own names after this
      /// returns false.
      /// </summary>
      protected virtual bool ReadFromXMLElem(DeserializationContext context)
      {
        switch (context.XmlTextReader.Name)
        {
          // Application and type use the mandatory reader. The other fields may be missing and
          // then stay null.
          case "application" : Application = XMLTools.ReadMandatoryStringInElement(context); return true;
          case "type" : Type = XMLTools.ReadMandatoryStringInElement(context); return true;
          case "dialog" : Dialog = XMLTools.ReadOptionalStringInElement(context); return true;
          case "component" : Component = XMLTools.ReadOptionalStringInElement(context); return true;
          case "instanceId" : InstanceId = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode)); return true;
          case "key" : Key = XMLTools.ReadOptionalStringInElement(context); return true;
          default : return false;
        }
      }

      public virtual void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
      {
        if (rootTagOverride != null)
          context.XmlTextWriter.WriteStartElement(rootTagOverride);
        else
          context.XmlTextWriter.WriteStartElement("MUserPersonalizationKey");

        // Adds sdstype only when the object is a subclass of the declared type.
        if (defaultType != null && ! defaultType.Equals(GetType()))
          context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

        WriteToXMLElem(context);
        context.XmlTextWriter.WriteEndElement();
      }

      /// <summary>
      /// Mandatory fields are written first. The order here is the element order in the output.
      /// </summary>
      protected virtual void WriteToXMLElem(SerializationContext context)
      {
        // Application and type go through the mandatory writer, so they are expected to be set
        // before serialising.
        XMLTools.WriteMandatoryStringInElement(Application,context, "application");
        XMLTools.WriteMandatoryStringInElement(Type,context, "type");
        XMLTools.WriteOptionalStringInElement(Dialog,context, "dialog");
        XMLTools.WriteOptionalStringInElement(Component,context, "component");
        XMLTools.WriteMessageInElement(InstanceId, context, "instanceId", typeof(MCode));
        XMLTools.WriteOptionalStringInElement(Key,context, "key");
      }
      #endregion

      #region  JSON Serialization
      /// <summary>
      /// Writes an unnamed object, where the caller supplies any property name.
      /// </summary>
      public virtual void WriteToJSON(SerializationContext context, Type defaultType)
      {
        context.JsonTextWriter.WriteStartObject();

        if (defaultType != null && ! defaultType.Equals(GetType()))
        {
          context.JsonTextWriter.WritePropertyName("sdstype");
          context.JsonTextWriter.WriteValue(GetType().Name);
        }

        WriteToJSONElem(context);
        context.JsonTextWriter.WriteEndObject();
      }

      /// <summary>
      /// Writes a named property, defaulting to "MUserPersonalizationKey", then the object.
      /// </summary>
      public virtual void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
      {
        if (rootTagOverride != null)
          context.JsonTextWriter.WritePropertyName(rootTagOverride);
        else
          context.JsonTextWriter.WritePropertyName("MUserPersonalizationKey");

        context.JsonTextWriter.WriteStartObject();

        if (defaultType != null && ! defaultType.Equals(GetType()))
        {
          context.JsonTextWriter.WritePropertyName("sdstype");
          context.JsonTextWriter.WriteValue(GetType().Name);
        }

        WriteToJSONElem(context);
        context.JsonTextWriter.WriteEndObject();
      }

      protected virtual void WriteToJSONElem(SerializationContext context)
      {
        // Uses the same field order and mandatory or optional split as the XML writer.
        JSONTools.WriteMandatoryStringInElement(Application, context, "application");
        JSONTools.WriteMandatoryStringInElement(Type, context, "type");
        JSONTools.WriteOptionalStringInElement(Dialog, context, "dialog");
        JSONTools.WriteOptionalStringInElement(Component, context, "component");
        JSONTools.WriteMessageInElement(InstanceId, context, "instanceId", typeof(MCode));
        JSONTools.WriteOptionalStringInElement(Key, context, "key");
      }

      /// <summary>
      /// Reads until this object's closing brace. Tokens that are not property names are stepped
      /// over one at a time.
      /// </summary>
      public virtual void ReadFromJSON(DeserializationContext context)
      {
        while (context.JsonTextReader.TokenType != JsonToken.EndObject)
        {
          if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
          {
            // Skip consumes an unknown property's entire value, including nested objects.
            if (! ReadFromJSONElem(context))
              context.JsonTextReader.Skip();
          }
            context.JsonTextReader.Read();
        }
      }

      protected virtual bool ReadFromJSONElem(DeserializationContext context)
      {
        // Reached only on a PropertyName token, where Value holds the name.
        switch (context.JsonTextReader.Value.ToString())
        {
          case "application" : Application = JSONTools.ReadMandatoryStringInElement(context); return true;
          case "type" : Type = JSONTools.ReadMandatoryStringInElement(context); return true;
          case "dialog" : Dialog = JSONTools.ReadOptionalStringInElement(context); return true;
          case "component" : Component = JSONTools.ReadOptionalStringInElement(context); return true;
          // The only message-typed field here. It needs an extra Read to reach its value before
          // ReadCompatibleObject.
          case "instanceId" : 
            context.JsonTextReader.Read(); // Skip the property name token.
            InstanceId = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode)); return true;
          case "key" : Key = JSONTools.ReadOptionalStringInElement(context); return true;
          default : return false;
        }
      }
      #endregion
    }
    #endregion
}
