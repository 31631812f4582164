/*
 * Holds three optional text filters and two optional codes as search criteria, plus the sort
 * column codes, and converts the object to and from XML and JSON. Each reader walks the child
 * elements or properties and hands each name to ReadFromXMLElem or ReadFromJSONElem. Those try the
 * base class before this class's own names and return false for names neither level knows. Each
 * writer opens the element or object, optionally records the concrete class name as sdstype, then
 * writes base fields before this class's fields.
 */
using ZalmeZa.Tools;
using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    #region MUserGroupSearchCriteria
    /* Defined search conditions on a user group */

    /* Visible fields :
     *   o codeContaining     string (66)    may be undefined
     *   o descriptionContaining     string (200)    may be undefined
     *   o labelContaining     string (40)    may be undefined
     *
     */

    [Serializable]
    public class MUserGroupSearchCriteria : MSearchCriteria
    {
      // Code and Labels of append sortcol
      public const string SORTING_SORTCOLUMN_CODE = "CODE";
      public const string SORTING_SORTCOLUMN_LABEL = "LABEL";
      public const string SORTING_SORTCOLUMN_DESCRIPTION = "DESCRIPTION";
      public const string SORTING_SORTCOLUMN_CREATION_DATE = "CRDATE";
      /// <summary>
      /// Declared without static, so every object builds its own four-entry array through the field
      /// initializer, including objects made by the copy constructor.
      /// </summary>
      public string[] ALL_SORTING_SORTCOLUMN =
      {
        SORTING_SORTCOLUMN_CODE,
        SORTING_SORTCOLUMN_LABEL,
        SORTING_SORTCOLUMN_DESCRIPTION,
        SORTING_SORTCOLUMN_CREATION_DATE
      };		

      // The search conditions :

      //   o codeContaining     string (66)    may be undefined
      public System.String CodeContaining;
      //   o labelContaining     string (40)    may be undefined
      public System.String LabelContaining;
      //   o descriptionContaining     string (200)    may be undefined
      public System.String DescriptionContaining;
      /// <summary>
      /// May be null; the copy constructor keeps null as null, and it stays null when the element
      /// or property is absent from the input.
      /// </summary>
      public MCode ForUser;
      public MCode ForAccesClass;

		  #region Constructors
	    public MUserGroupSearchCriteria()
	    {
	      InitializeSpecificFields();
	    }
	    
	    public MUserGroupSearchCriteria (
        MUserGroupSearchCriteria toCopy) : base(toCopy)
	    {
    CodeContaining = toCopy.CodeContaining;
    LabelContaining = toCopy.LabelContaining;
    DescriptionContaining = toCopy.DescriptionContaining;
    // Calls the runtime type's constructor that takes one instance, so an MCode subclass stays
    // that subclass in the copy; Activator throws MissingMethodException if that type has no such
    // constructor.
    ForUser = (toCopy.ForUser != null ? (MCode) (Activator.CreateInstance(toCopy.ForUser.GetType(), new object[] { toCopy.ForUser })) : null);
    ForAccesClass = (toCopy.ForAccesClass != null ? (MCode) (Activator.CreateInstance(toCopy.ForAccesClass.GetType(), new object[] { toCopy.ForAccesClass })) : null);
	    }
	    
	    public override void Initialize()
	    {
	      base.Initialize();
	      InitializeSpecificFields();
	    }
	    
	    /// <summary>
	    /// Empty body, so Initialize resets only what base.Initialize covers and leaves the text
	    /// filters and both codes as they were.
	    /// </summary>
	    private void InitializeSpecificFields()
	    {
	    }
	    #endregion

      #region  XML Serialization
      public override void ReadFromXML(DeserializationContext context)
      {
        // Fields sit one level below the current element; for example, a root element at depth 0
        // has its fields at depth 1.
        int startDepth = context.XmlTextReader.Depth + 1;
        // A self-closing element has no end tag, so the loop below would read past it into the
        // following nodes.
        if (context.XmlTextReader.IsEmptyElement)
          return; // Do nothing

        while (true)
        {
          context.XmlTextReader.Read();
          // Deeper nodes, such as the contents of an unknown element, are read past without
          // dispatch; reaching a depth below startDepth means this element's end tag, and the loop
          // exits.
          if (context.XmlTextReader.Depth == startDepth)
          {
            if (context.XmlTextReader.NodeType == XmlNodeType.Element)
            {
              // Pushing the tag name records any warning raised while reading this element under
              // that name.
              context.ErrorBag.PushContext(context.XmlTextReader.Name);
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
        // Names the base class claims never reach the switch; a false return makes ReadFromXML log
        // the unknown-tag warning.
        if (base.ReadFromXMLElem(context))
          return true;

        switch (context.XmlTextReader.Name)
        {
          case "codeContaining" : CodeContaining = XMLTools.ReadOptionalStringInElement(context); return true;
          case "labelContaining" : LabelContaining = XMLTools.ReadOptionalStringInElement(context); return true;
          case "descriptionContaining" : DescriptionContaining = XMLTools.ReadOptionalStringInElement(context); return true;
          case "forUser" : ForUser = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode)); return true;
          case "forAccesClass" : ForAccesClass = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode)); return true;
          default : return false;
        }
      }

      public override void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
      {
        if (rootTagOverride != null)
          context.XmlTextWriter.WriteStartElement(rootTagOverride);
        else
          context.XmlTextWriter.WriteStartElement("MUserGroupSearchCriteria");

        // For example, an instance written where defaultType is MSearchCriteria gets
        // sdstype="MUserGroupSearchCriteria"; a null or matching defaultType writes no attribute.
        if (defaultType != null && ! defaultType.Equals(GetType()))
          context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

        WriteToXMLElem(context);
        context.XmlTextWriter.WriteEndElement();
      }

      protected override void WriteToXMLElem(SerializationContext context)
      {
        // ReadFromXML dispatches by name, so it accepts the elements this method writes in any
        // order.
        base.WriteToXMLElem(context);
        XMLTools.WriteOptionalStringInElement(CodeContaining,context, "codeContaining");
        XMLTools.WriteOptionalStringInElement(LabelContaining,context, "labelContaining");
        XMLTools.WriteOptionalStringInElement(DescriptionContaining,context, "descriptionContaining");
        XMLTools.WriteMessageInElement(ForUser, context, "forUser", typeof(MCode));
        XMLTools.WriteMessageInElement(ForAccesClass, context, "forAccesClass", typeof(MCode));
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
      /// Unlike the two-argument overload, which writes a bare object, this one writes a property
      /// name first, so the writer must be inside an enclosing object.
      /// </summary>
      public override void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
      {
        if (rootTagOverride != null)
          context.JsonTextWriter.WritePropertyName(rootTagOverride);
        else
          context.JsonTextWriter.WritePropertyName("MUserGroupSearchCriteria");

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
        JSONTools.WriteOptionalStringInElement(CodeContaining, context, "codeContaining");
        JSONTools.WriteOptionalStringInElement(LabelContaining, context, "labelContaining");
        JSONTools.WriteOptionalStringInElement(DescriptionContaining, context, "descriptionContaining");
        JSONTools.WriteMessageInElement(ForUser, context, "forUser", typeof(MCode));
        JSONTools.WriteMessageInElement(ForAccesClass, context, "forAccesClass", typeof(MCode));
      }

      public override void ReadFromJSON(DeserializationContext context)
      {
        while (context.JsonTextReader.TokenType != JsonToken.EndObject)
        {
          if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
          {
            // Skip moves past the unknown property's whole value and stops on the value's last
            // token, for example the closing brace of a nested object.
            if (! ReadFromJSONElem(context))
              context.JsonTextReader.Skip();
          }
            // One Read per pass, so after a skip the loop check never stops on a nested object's
            // EndObject. The same Read steps over tokens that are not property names, such as the
            // opening brace.
            context.JsonTextReader.Read();
        }
      }

      protected override bool ReadFromJSONElem(DeserializationContext context)
      {
        if (base.ReadFromJSONElem(context))
          return true;

        switch (context.JsonTextReader.Value.ToString())
        {
          case "codeContaining" : CodeContaining = JSONTools.ReadOptionalStringInElement(context); return true;
          case "labelContaining" : LabelContaining = JSONTools.ReadOptionalStringInElement(context); return true;
          case "descriptionContaining" : DescriptionContaining = JSONTools.ReadOptionalStringInElement(context); return true;
          // The string helpers are called with the reader still on the name, but
          // ReadCompatibleObject is only called after the reader has moved onto the value token.
          case "forUser" :
            context.JsonTextReader.Read(); // Skip the property name token.
            ForUser = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode)); return true;
          case "forAccesClass" :
            context.JsonTextReader.Read(); // Skip the property name token.
            ForAccesClass = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode)); return true;
          default : return false;
        }
      }
      #endregion
    }
    #endregion
}
