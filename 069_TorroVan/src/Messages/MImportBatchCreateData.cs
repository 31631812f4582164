namespace TorroVan.Messages
{
  using TorroVan.LowLevel;
  using Newtonsoft.Json;
  using Newtonsoft.Json.Linq;
  using TorroVan.Messages;
  using Newtonsoft.Json.Serialization;
  using TorroVan.Types;
  using ZalmeZa.Tools;
  using System;
  using System.Xml;
  #pragma warning disable 108
  #pragma warning disable 618

  /// <summary>
  /// *** MImportBatchCreateData ***
  /// 
  ///  Description: MImportBatchCreateData defines the additional information needed at batch creation to perform an import procedure. It is used in combination with MJob_Import-specific-code. The job behaves as a Conditional job and proceeds if the indicated import path is present. The import procedure consists in importing the files present in the input directory. The file to be imported must be identified by the Parameter ObjectCode, values &lt;main input filename&gt; or &lt;main input directory&gt; of Path being forbidden.Option values are &quot;clean&quot; and &quot;no_clean&quot; to remove the remaining files in input directory or not (default is &quot;clean&quot;).The type of file is determined using the file extension (e.g.: marctxt or strict_marctxt for .marc files, unicode_marc_xml or unicode_marc_xml_extended for .xml files, agn for .agn files, json or json_extended for .json files, mrk or strict_mrk for .mrk files, iso2709 for .mrc files and .marc).An optional mapping file (.xml,.tab) name in the options field is used to customise the collection mapping of the input files;when left empty, the mapping file is the  corresponding .xml file  or the .tab file  if collection code is DOCUMENT, or a default mapping file (.xml) or  a default mapping file (.tab) with DOCUMENT as collection code.The logic of importation is triggered by the .rdy file in the import directory.  Each file is imported by bulk operation: imports in files  &lt;main_input_file_name&gt;_error,&lt;main_input_file_name&gt;_warning,&lt;main_input_file_name&gt;_stat in the import directory.It has a five levels depth :import_dir        - input              - file.rdy*              - file.mrk or any other format        - done          -clean: remove all files in input directory, remove file.rdy in import_dir        - no_clean: remove file.rdy in import_dir        - abort        - error          - MM-YY            - file.rdy, file.mrk with errors, file_error, file_warning, file_stat resulting files&#x000D;
  /// </summary>
  [Serializable]
  public class MImportBatchCreateData : TorroVan.LowLevel.IMessage
  {

    /// <summary>
    /// Kind of job to run. Must be user-defined.&#x000D;
    ///  Field Job of message MImportBatchCreateData
    /// </summary>
    public MCode Job;

    /// <summary>
    /// This path MUST be relative to the root directory of the server. Special chars like /: if any MUST be preceded by backslash(\). E.g : c:\foo\bar must be encoded as c\:\\foo\\bar&#x000D;
    ///  Field Path of message MImportBatchCreateData
    /// </summary>
    public String Path;

    /// <summary>
    /// Variables of importation in combination clean or no_clean  and a collection mapping file&#x000D;
    ///  Field Variables of message MImportBatchCreateData
    /// </summary>
    public String Variables;

    /// <summary>
    /// Runs the same field initialisation as Initialize, so a new instance and a re-initialised one
    /// start alike.
    /// </summary>
    public MImportBatchCreateData() : base()
    {
      InitializeSpecificFields();
    }

    /// <summary>
    /// Copy constructor. Job is rebuilt as its runtime type; Path and Variables share the immutable
    /// strings.
    /// </summary>
    public MImportBatchCreateData(MImportBatchCreateData toCopy) : base()
    {
      // Keeps a derived MCode type in the copy. That type needs a public copy constructor, or
      // CreateInstance throws.
      Job = (toCopy.Job != null) ? (MCode) Activator.CreateInstance(toCopy.Job.GetType(), toCopy.Job) : null;
      Path = toCopy.Path;
      Variables = toCopy.Variables;
    }

    public virtual void Initialize()
    {
      InitializeSpecificFields();
    }

    private void InitializeSpecificFields()
    {
    }

    /// <summary>
    /// Expects the reader on this message's start element. Fields are its direct children.
    /// </summary>
    public virtual void ReadFromXML(DeserializationContext context)
    {
      int initialDepth = context.XmlTextReader.Depth + 1;

      // A self-closing element has no end tag, so the loop below must not run.
      if (context.XmlTextReader.IsEmptyElement)
      {
        return; 
      }
      while (true)
      {
        context.XmlTextReader.Read();
        // Only direct children reach the field switch.
        if ((context.XmlTextReader.Depth == initialDepth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
        {
          context.ErrorBag.PushContext(context.XmlTextReader.Name);
          if (!ReadFromXMLElem(context))
          {
            // Unknown tags are logged as warnings rather than stopping the read.
            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
          }

          context.ErrorBag.PopContext();
        }
        else if (context.XmlTextReader.Depth < initialDepth)
        {
          break;
        }
      }
    }

    protected virtual bool ReadFromXMLElem(DeserializationContext context)
    {
      switch (context.XmlTextReader.Name)
      {
        case "job":
          Job = (MCode) XMLTools.ReadCompatibleObject(context, typeof (MCode));
          return true;
        case "path":
          Path = XMLTools.ReadMandatoryStringInElement(context);
          return true;
        case "variables":
          // Variables goes through the optional-string helpers in both XML and JSON, unlike Path,
          // which uses the mandatory ones.
          Variables = XMLTools.ReadOptionalStringInElement(context);
          return true;
      }

      return false;
    }

    public virtual void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
    {
      if (rootTagOverride!=null)
      {
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      }
      else
      {
        context.XmlTextWriter.WriteStartElement("MImportBatchCreateData");
      }

      // The runtime type name is written only when it differs from the declared default.
      if ((defaultType != null) && !defaultType.Equals(GetType()))
      {
        context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
      }

      WriteToXMLElem(context);
      context.XmlTextWriter.WriteEndElement(); 
    }

    protected virtual void WriteToXMLElem(SerializationContext context)
    {
      XMLTools.WriteMessageInElement(Job, context, "job", typeof (MCode));
      XMLTools.WriteMandatoryStringInElement(Path, context, "path");
      // Optional and mandatory strings use different helpers, and the reader side must use the
      // matching kind for each field.
      XMLTools.WriteOptionalStringInElement(Variables, context, "variables");
    }

    /// <summary>
    /// Overload for unnamed values such as array items; the other overload writes a property name
    /// first.
    /// </summary>
    public virtual void WriteToJSON(SerializationContext context, Type defaultType)
    {
      context.JsonTextWriter.WriteStartObject();

      if ((defaultType != null) && !defaultType.Equals(GetType()))
      {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }

      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }

    public virtual void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
    {
      if (rootTagOverride!=null)
      {
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      }
      else
      {
        context.JsonTextWriter.WritePropertyName("MImportBatchCreateData");
      }
      context.JsonTextWriter.WriteStartObject();

      if ((defaultType != null) && !defaultType.Equals(GetType()))
      {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }

      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }

    protected virtual void WriteToJSONElem(SerializationContext context)
    {
      JSONTools.WriteMessageInElement(Job, context, "job", typeof (MCode));
      JSONTools.WriteMandatoryStringInElement(Path, context, "path");
      JSONTools.WriteOptionalStringInElement(Variables, context, "variables");
    }

    /// <summary>
    /// Expects the reader positioned inside the object. It ends on the matching EndObject.
    /// </summary>
    public virtual void ReadFromJSON(DeserializationContext context)
    {
      while (context.JsonTextReader.TokenType != JsonToken.EndObject)
      {
        if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
        {
          if (!ReadFromJSONElem(context))
          {
            // An unknown property's whole value is skipped, so the Read below reaches the next
            // property.
            context.JsonTextReader.Skip();
          }
        }

        context.JsonTextReader.Read();
      }
    }

    protected virtual bool ReadFromJSONElem(DeserializationContext context)
    {
      switch (context.JsonTextReader.Value.ToString())
        {
        case "job":
          // Steps from the "job" property name onto its object value before reading it.
          context.JsonTextReader.Read();
          Job = (MCode) JSONTools.ReadCompatibleObject(context, typeof (MCode));
          return true;
        case "path":
          Path = JSONTools.ReadMandatoryStringInElement(context);
          return true;
        case "variables":
          Variables = JSONTools.ReadOptionalStringInElement(context);
          return true;
      }

      return false;
    }
  }

}
