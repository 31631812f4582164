/*
 * Extends the inherited user members with one optional MUserUpdateData and serializes it to and
 * from XML and JSON. Reading dispatches each child element or JSON property by name, first to the
 * base class and then to the "data" case here. Writing emits the base fields, then "data", inside
 * an element or object named after the class or an override. An sdstype marker is added when the
 * object's type differs from the expected type.
 */
using ZalmeZa.Tools;
using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    #region MUserInfo
    /* User complete informations returned by an itf_getUsers */

    /* Visible fields :
     * inherited Identifier     MIdentifier (28)     must be defined (identifier of the entity)
     */

    [Serializable]
    public class MUserInfo : MUserBaseInfo
    {
      /// <summary>
      /// May be null; the readers leave it null when no "data" element or property is present.
      /// </summary>
      public MUserUpdateData Data;

		  #region Constructors
	    public MUserInfo()
	    {
	      InitializeSpecificFields();
	    }
	    
	    public MUserInfo (
        MUserInfo toCopy) : base(toCopy)
	    {
    // A new instance of the same runtime type is built from the original, so the copy does not
    // share this object with the source.
    Data = (toCopy.Data != null ? (MUserUpdateData) (Activator.CreateInstance(toCopy.Data.GetType(), new object[] { toCopy.Data })) : null);
	    }
	    
	    public override void Initialize()
	    {
	      base.Initialize();
	      InitializeSpecificFields();
	    }
	    
	    /// <summary>
	    /// Has no body, so neither constructor nor Initialize assigns Data here.
	    /// </summary>
	    private void InitializeSpecificFields()
	    {
	    }
	    #endregion

      #region  XML Serialization
      public override void ReadFromXML(DeserializationContext context)
      {
        int startDepth = context.XmlTextReader.Depth + 1;
        // Without this early return, a self-closing element would leave the loop with no end tag
        // to detect.
        if (context.XmlTextReader.IsEmptyElement)
          return; // Do nothing

        while (true)
        {
          context.XmlTextReader.Read();
          // Example: if this element is at depth 2, its fields are read at depth 3, deeper nodes
          // are ignored here, and the loop ends at a node at depth 2 or less.
          if (context.XmlTextReader.Depth == startDepth)
          {
            if (context.XmlTextReader.NodeType == XmlNodeType.Element)
            {
              context.ErrorBag.PushContext(context.XmlTextReader.Name);
              // False from ReadFromXMLElem means the tag matched neither the base names nor
              // "data", and only a warning is logged.
              if (!ReadFromXMLElem(context))
                context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
              context.ErrorBag.PopContext();
            }
          }
          else if (context.XmlTextReader.Depth < startDepth)
            break;
        }
      }

      protected override bool ReadFromXMLElem(DeserializationContext context)
      {
        // Base names are checked first, so a base field named "data" would take precedence over
        // this class's case.
        if (base.ReadFromXMLElem(context))
          return true;

        switch (context.XmlTextReader.Name)
        {
          case "data" : Data = (MUserUpdateData) XMLTools.ReadCompatibleObject(context, typeof(MUserUpdateData)); return true;
          default : return false;
        }
      }

      public override void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
      {
        if (rootTagOverride != null)
          context.XmlTextWriter.WriteStartElement(rootTagOverride);
        else
          context.XmlTextWriter.WriteStartElement("MUserInfo");

        // The sdstype attribute carries GetType().Name only when it differs from defaultType.
        if (defaultType != null && ! defaultType.Equals(GetType()))
          context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

        WriteToXMLElem(context);
        context.XmlTextWriter.WriteEndElement();
      }

      protected override void WriteToXMLElem(SerializationContext context)
      {
        base.WriteToXMLElem(context);
        // Base fields are written before "data"; the readers match by name, so order is not needed
        // for reading.
        XMLTools.WriteMessageInElement(Data, context, "data", typeof(MUserUpdateData));
      }
      #endregion

      #region  JSON Serialization
      public override void WriteToJSON(SerializationContext context, Type defaultType)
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
      /// This overload writes the property name itself, while the one above writes a bare object.
      /// </summary>
      public override void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
      {
        if (rootTagOverride != null)
          context.JsonTextWriter.WritePropertyName(rootTagOverride);
        else
          context.JsonTextWriter.WritePropertyName("MUserInfo");

        context.JsonTextWriter.WriteStartObject();

        if (defaultType != null && ! defaultType.Equals(GetType()))
        {
          context.JsonTextWriter.WritePropertyName("sdstype");
          context.JsonTextWriter.WriteValue(GetType().Name);
        }

        WriteToJSONElem(context);
        context.JsonTextWriter.WriteEndObject();
      }

      protected override void WriteToJSONElem(SerializationContext context)
      {
        base.WriteToJSONElem(context);
        JSONTools.WriteMessageInElement(Data, context, "data", typeof(MUserUpdateData));
      }

      public override void ReadFromJSON(DeserializationContext context)
      {
        while (context.JsonTextReader.TokenType != JsonToken.EndObject)
        {
          if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
          {
            // Unrecognized properties are skipped together with their value, however deeply
            // nested.
            if (! ReadFromJSONElem(context))
              context.JsonTextReader.Skip();
          }
            // Moves past the skipped value's last token or a non-name token, so each pass starts
            // on a fresh token.
            context.JsonTextReader.Read();
        }
      }

      protected override bool ReadFromJSONElem(DeserializationContext context)
      {
        if (base.ReadFromJSONElem(context))
          return true;

        switch (context.JsonTextReader.Value.ToString())
        {
          case "data" :
            // Reading the object needs the reader on the value token, while the string helpers are
            // called with the reader on the name.
            context.JsonTextReader.Read(); // Skip the property name token.
            Data = (MUserUpdateData) JSONTools.ReadCompatibleObject(context, typeof(MUserUpdateData)); return true;
          default : return false;
        }
      }
      #endregion
    }
    #endregion
}
