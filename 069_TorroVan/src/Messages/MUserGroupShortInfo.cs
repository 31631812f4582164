/*
 * Holds one optional MUserGroupBaseData on top of the inherited members and reads and writes it
 * through XML and JSON. The public readers walk child nodes or properties and pass each name to
 * ReadFromXMLElem or ReadFromJSONElem. Those ask the base class first and only then check for
 * "data". The writers put the base fields ahead of "data", and they add sdstype only when the
 * concrete type differs from the expected one.
 */
using ZalmeZa.Tools;
using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    #region MUserGroupShortInfo
    /* User group short informations */

    /* Visible fields :
     * inherited Identifier     MIdentifier (28)     must be defined (identifier of the entity)
     */

    [Serializable]
    public class MUserGroupShortInfo : MUserGroupBaseInfo
    {
      /// <summary>
      /// Null unless set or read; the copy constructor copies it into a new object of its runtime
      /// type.
      /// </summary>
      public MUserGroupBaseData Data;

		  #region Constructors
	    public MUserGroupShortInfo()
	    {
	      InitializeSpecificFields();
	    }
	    
	    public MUserGroupShortInfo (
        MUserGroupShortInfo toCopy) : base(toCopy)
	    {
    // Goes through the runtime type's one-argument constructor, so a subclass of
    // MUserGroupBaseData is copied as that subclass and not as the declared type.
    Data = (toCopy.Data != null ? (MUserGroupBaseData) (Activator.CreateInstance(toCopy.Data.GetType(), new object[] { toCopy.Data })) : null);
	    }
	    
	    public override void Initialize()
	    {
	      base.Initialize();
	      InitializeSpecificFields();
	    }
	    
	    /// <summary>
	    /// Empty, so Initialize resets only inherited state and does not clear Data.
	    /// </summary>
	    private void InitializeSpecificFields()
	    {
	    }
	    #endregion

      #region  XML Serialization
      public override void ReadFromXML(DeserializationContext context)
      {
        int startDepth = context.XmlTextReader.Depth + 1;
        // Returning here matters: a self-closing element has no end tag for the loop to stop on.
        if (context.XmlTextReader.IsEmptyElement)
          return; // Do nothing

        while (true)
        {
          context.XmlTextReader.Read();
          // Only direct children are dispatched; deeper nodes are read past, and the first node
          // shallower than startDepth is this element's end tag.
          if (context.XmlTextReader.Depth == startDepth)
          {
            if (context.XmlTextReader.NodeType == XmlNodeType.Element)
            {
              context.ErrorBag.PushContext(context.XmlTextReader.Name);
              // Tags neither this class nor its base accepts are logged as warnings under the tag
              // name pushed just before.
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
        if (base.ReadFromXMLElem(context))
          return true;

        switch (context.XmlTextReader.Name)
        {
          case "data" : Data = (MUserGroupBaseData) XMLTools.ReadCompatibleObject(context, typeof(MUserGroupBaseData)); return true;
          default : return false;
        }
      }

      public override void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
      {
        if (rootTagOverride != null)
          context.XmlTextWriter.WriteStartElement(rootTagOverride);
        else
          context.XmlTextWriter.WriteStartElement("MUserGroupShortInfo");

        // With defaultType set to MUserGroupBaseInfo, this writes sdstype="MUserGroupShortInfo";
        // with a null defaultType, no attribute is written.
        if (defaultType != null && ! defaultType.Equals(GetType()))
          context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

        WriteToXMLElem(context);
        context.XmlTextWriter.WriteEndElement();
      }

      protected override void WriteToXMLElem(SerializationContext context)
      {
        base.WriteToXMLElem(context);
        XMLTools.WriteMessageInElement(Data, context, "data", typeof(MUserGroupBaseData));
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
      /// Writes a property name before the object, unlike the overload above, which writes a bare
      /// object.
      /// </summary>
      public override void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
      {
        if (rootTagOverride != null)
          context.JsonTextWriter.WritePropertyName(rootTagOverride);
        else
          context.JsonTextWriter.WritePropertyName("MUserGroupShortInfo");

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
        JSONTools.WriteMessageInElement(Data, context, "data", typeof(MUserGroupBaseData));
      }

      public override void ReadFromJSON(DeserializationContext context)
      {
        // Only an EndObject seen at this check ends the loop; the Read at the bottom moves past
        // the last token of any skipped value first.
        while (context.JsonTextReader.TokenType != JsonToken.EndObject)
        {
          if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
          {
            // For an unknown property, Skip consumes its value, including nested objects or
            // arrays.
            if (! ReadFromJSONElem(context))
              context.JsonTextReader.Skip();
          }
            context.JsonTextReader.Read();
        }
      }

      protected override bool ReadFromJSONElem(DeserializationContext context)
      {
        if (base.ReadFromJSONElem(context))
          return true;

        // The reader is on a PropertyName token here, so Value is the property's name.
        switch (context.JsonTextReader.Value.ToString())
        {
          case "data" :
            context.JsonTextReader.Read(); // Skip the property name token.
            Data = (MUserGroupBaseData) JSONTools.ReadCompatibleObject(context, typeof(MUserGroupBaseData)); return true;
          default : return false;
        }
      }
      #endregion
    }
    #endregion
}
