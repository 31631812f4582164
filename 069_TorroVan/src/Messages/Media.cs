/*
 * Defines three message types, each able to read and write itself as XML or JSON through a context
 * that carries the reader or writer and an error bag. Reading is a two-level dispatch: the public
 * ReadFromXML and ReadFromJSON loops walk the child elements or properties and hand each name to a
 * protected per-element method, which returns false for names it does not know. Writing is also
 * two-level: the public WriteToXML and WriteToJSON methods open an element or object, add an
 * "sdstype" marker when the runtime type differs from the expected type, and then let
 * WriteToXMLElem or WriteToJSONElem emit the fields. The search criteria type extends
 * MSearchCriteria and calls the base version first in every per-element method, so inherited
 * fields are handled before its own. The other two types implement IMessage directly and keep
 * their members virtual so subclasses can extend them.
 */
using System;

using TorroVan.LowLevel;

namespace TorroVan.Messages {
  #region Messages

  /// <summary>
  /// Every filter field is a reference or a nullable value, so each one can be left unset; the
  /// scalar fields are read and written through the Optional helpers.
  /// </summary>
  [System.Serializable()]
  public class MRenditionRequestSearchCriteria: MSearchCriteria {
    /// <summary>
    /// Single-letter codes for the kind of rendition; the Type field below is a plain string and
    /// stores one of these codes as text.
    /// </summary>
    public static readonly string TYPE_PDF = "P";
    public static readonly string TYPE_THUMBNAILS = "T";
    public static readonly string[] ALL_TYPE = {
      TYPE_PDF,
      TYPE_THUMBNAILS
    };
    
    /// <summary>
    /// Declared as const, unlike the type codes above, so their values are compiled into any code
    /// that uses them.
    /// </summary>
    public const string SORTING_SORTCOLUMN_CREATION_DATE = "CRDATE";
    public const string SORTING_SORTCOLUMN_PRIORITY = "PRIORITY";

    /// <summary>
    /// Unlike ALL_TYPE, this array is an instance field, so every object allocates its own array;
    /// the copy constructor, Initialize and the serializers never touch it.
    /// </summary>
    public string[] ALL_SORTING_SORTCOLUMN = {
      SORTING_SORTCOLUMN_CREATION_DATE,
      SORTING_SORTCOLUMN_PRIORITY
    };

    /// <summary>
    /// Declared as MCode, but reading goes through ReadCompatibleObject with typeof(MCode), so the
    /// stored object may be of a type derived from MCode.
    /// </summary>
    public MCode Object;
    public MCode Version;
    public System.String Type;
    /// <summary>
    /// Bounds on priority, plus bounds on creation and start dates; each bound is nullable and is
    /// written only through the Optional helpers.
    /// </summary>
    public System.Int32? MinPriority;
    public System.Int32? MaxPriority;
    public System.DateTime? MinCreationDate;
    public System.DateTime? MaxCreationDate;
    public System.DateTime? MinStartDate;
    public System.DateTime? MaxStartDate;

    /// <summary>
    /// InitializeSpecificFields is empty for now, so construction relies on the base constructor
    /// and the field initializers.
    /// </summary>
    public MRenditionRequestSearchCriteria() {
      InitializeSpecificFields();
    }
    // Copy constructor
    public MRenditionRequestSearchCriteria(MRenditionRequestSearchCriteria toCopy) : base(toCopy) {
      Object = toCopy.Object != null ? (MCode)Activator.CreateInstance(toCopy.Object.GetType(), toCopy.Object) : null;
      Version = toCopy.Version != null ? (MCode)Activator.CreateInstance(toCopy.Version.GetType(), toCopy.Version) : null;
      Type = toCopy.Type;
      MinPriority = toCopy.MinPriority;
      MaxPriority = toCopy.MaxPriority;
      MinCreationDate = toCopy.MinCreationDate;
      MaxCreationDate = toCopy.MaxCreationDate;
      MinStartDate = toCopy.MinStartDate;
      MaxStartDate = toCopy.MaxStartDate;
    }

    /// <summary>
    /// The base is reset first, then the fields of this type, so a subclass that overrides this
    /// method should also call base.
    /// </summary>
    public override void Initialize() {
      base.Initialize();
      InitializeSpecificFields();
    }

    private void InitializeSpecificFields() {
    }

    /// <summary>
    /// Expects the reader on the start tag of this message; depth is the depth of its direct
    /// children.
    /// </summary>
    public override void ReadFromXML(DeserializationContext context) {
      // Storing the depth of the current element to get out once the class has been read
      int depth = context.XmlTextReader.Depth+1;
      // Handled differently with object because of the problem for some messages to read nil even if not empty tag
      if (context.XmlTextReader.IsEmptyElement) {
        return;
      }

      while (true) {
        // Grandchildren of an unknown child are not dispatched, because they are deeper than
        // depth, and they are never at a lower depth either, so the loop steps over them without
        // leaving early.
        context.XmlTextReader.Read();

        // Stopping when closing tag is there
        if (context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element) {
          // The element name is pushed so that any warning or error logged while reading this
          // child is tagged with its path; it is popped right after, even when the tag is unknown.
          context.ErrorBag.PushContext(context.XmlTextReader.Name);
          if (!ReadFromXMLElem(context)) {
            // An unknown child is logged as a warning and not as an error, so reading goes on with
            // the next sibling.
            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
          }
          context.ErrorBag.PopContext();
        } else if (context.XmlTextReader.Depth < depth) {
          break;
        }
      }
    }
    
    /// <summary>
    /// The base class gets the first chance at every element; only the names it rejects reach the
    /// switch below. The names are case-sensitive and must match the names used by WriteToXMLElem.
    /// </summary>
    protected override Boolean ReadFromXMLElem(DeserializationContext context) {
      if (base.ReadFromXMLElem(context)) {
        return true;
      }

      switch(context.XmlTextReader.Name) {
        case "object":
          // Goes through the compatible-object helper, not a scalar reader, because the value is a
          // nested message that may be of a type derived from MCode.
          Object = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        case "version":
          Version = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        case "type":
          Type = ZalmeZa.Tools.XMLTools.ReadOptionalStringInElement(context);
          return true;
        case "minPriority":
          MinPriority = ZalmeZa.Tools.XMLTools.ReadOptionalIntInElement(context);
          return true;
        case "maxPriority":
          MaxPriority = ZalmeZa.Tools.XMLTools.ReadOptionalIntInElement(context);
          return true;
        case "minCreationDate":
          MinCreationDate = ZalmeZa.Tools.XMLTools.ReadOptionalDateTimeInElement(context);
          return true;
        case "maxCreationDate":
          MaxCreationDate = ZalmeZa.Tools.XMLTools.ReadOptionalDateTimeInElement(context);
          return true;
        case "minStartDate":
          MinStartDate = ZalmeZa.Tools.XMLTools.ReadOptionalDateTimeInElement(context);
          return true;
        case "maxStartDate":
          MaxStartDate = ZalmeZa.Tools.XMLTools.ReadOptionalDateTimeInElement(context);
          return true;
      }

      // False makes ReadFromXML record an "Unknown tag read" warning.
      return false;
    }
    
    /// <summary>
    /// rootTagOverride lets a parent embed this message under its own element name; without it the
    /// class name is the tag. The sdstype attribute is written only when the caller's expected type
    /// is given and differs from the runtime type. For example, with defaultType MSearchCriteria
    /// and an instance of this class, it writes sdstype="MRenditionRequestSearchCriteria", the
    /// short name without a namespace; with defaultType null no attribute is written.
    /// </summary>
    public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
      if (rootTagOverride != null) {
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      } else {
        context.XmlTextWriter.WriteStartElement("MRenditionRequestSearchCriteria");
      }

      if (defaultType != null && !defaultType.Equals(GetType())) {
        context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
      }
      WriteToXMLElem(context);

      context.XmlTextWriter.WriteEndElement();
    }
    
    /// <summary>
    /// Inherited fields are written before the fields of this class, and in a fixed order; reading
    /// matches by name, so the order affects only how the output looks.
    /// </summary>
    protected override void WriteToXMLElem(SerializationContext context) {
      base.WriteToXMLElem(context);

      // typeof(MCode) is passed as the expected type of the nested message, which is the same role
      // defaultType plays in WriteToXML.
      ZalmeZa.Tools.XMLTools.WriteMessageInElement(Object, context, "object", typeof(MCode));
      ZalmeZa.Tools.XMLTools.WriteMessageInElement(Version, context, "version", typeof(MCode));
      ZalmeZa.Tools.XMLTools.WriteOptionalStringInElement(Type, context, "type");
      ZalmeZa.Tools.XMLTools.WriteOptionalIntInElement(MinPriority, context, "minPriority");
      ZalmeZa.Tools.XMLTools.WriteOptionalIntInElement(MaxPriority, context, "maxPriority");
      ZalmeZa.Tools.XMLTools.WriteOptionalDateTimeInElement(MinCreationDate, context, "minCreationDate");
      ZalmeZa.Tools.XMLTools.WriteOptionalDateTimeInElement(MaxCreationDate, context, "maxCreationDate");
      ZalmeZa.Tools.XMLTools.WriteOptionalDateTimeInElement(MinStartDate, context, "minStartDate");
      ZalmeZa.Tools.XMLTools.WriteOptionalDateTimeInElement(MaxStartDate, context, "maxStartDate");
    }
    
    /// <summary>
    /// Writes an object with no property name, for use as an array element or as the value after a
    /// name the caller has already written.
    /// </summary>
    public override void WriteToJSON(SerializationContext context, Type defaultType) {
      context.JsonTextWriter.WriteStartObject();
    
      if (defaultType != null && !defaultType.Equals(GetType())) {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }
      WriteToJSONElem(context);
    
      context.JsonTextWriter.WriteEndObject();
    }
    
    /// <summary>
    /// Writes the property name itself before the object, so the writer must already be inside an
    /// open JSON object.
    /// </summary>
    public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
      if (rootTagOverride != null) {
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      } else {
        context.JsonTextWriter.WritePropertyName("MRenditionRequestSearchCriteria");
      }
      
      context.JsonTextWriter.WriteStartObject();
    
      if (defaultType != null && !defaultType.Equals(GetType())) {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }
      WriteToJSONElem(context);
    
      context.JsonTextWriter.WriteEndObject();
    }
    
    /// <summary>
    /// Writes the same names and the same order as WriteToXMLElem, so XML and JSON carry the same
    /// fields.
    /// </summary>
    protected override void WriteToJSONElem(SerializationContext context) {
      base.WriteToJSONElem(context);

      ZalmeZa.Tools.JSONTools.WriteMessageInElement(Object, context, "object", typeof(MCode));
      ZalmeZa.Tools.JSONTools.WriteMessageInElement(Version, context, "version", typeof(MCode));
      ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(Type, context, "type");
      ZalmeZa.Tools.JSONTools.WriteOptionalIntInElement(MinPriority, context, "minPriority");
      ZalmeZa.Tools.JSONTools.WriteOptionalIntInElement(MaxPriority, context, "maxPriority");
      ZalmeZa.Tools.JSONTools.WriteOptionalDateTimeInElement(MinCreationDate, context, "minCreationDate");
      ZalmeZa.Tools.JSONTools.WriteOptionalDateTimeInElement(MaxCreationDate, context, "maxCreationDate");
      ZalmeZa.Tools.JSONTools.WriteOptionalDateTimeInElement(MinStartDate, context, "minStartDate");
      ZalmeZa.Tools.JSONTools.WriteOptionalDateTimeInElement(MaxStartDate, context, "maxStartDate");
    }
    
    /// <summary>
    /// The loop runs until the reader's current token is an EndObject; any token that is not a
    /// property name, such as the opening StartObject, is passed over by the Read at the bottom.
    /// </summary>
    public override void ReadFromJSON(DeserializationContext context) {
      // While not at end of object
      while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject) {
        if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName) {
          // For an unknown property, Skip moves past its value, even a nested object or array, so
          // that the closing brace of that value is not taken for the end of this message.
          if (!ReadFromJSONElem(context)) {
            context.JsonTextReader.Skip();
          }
        }

        context.JsonTextReader.Read();
      }
    }

    /// <summary>
    /// Called with the reader on a PropertyName token, whose Value is the name; the base class is
    /// tried first, as in ReadFromXMLElem.
    /// </summary>
    protected override Boolean ReadFromJSONElem(DeserializationContext context) {
      if (base.ReadFromJSONElem(context)) {
        return true;
      }

      switch(context.JsonTextReader.Value.ToString()) {
        case "object":
          // The nested objects need the reader moved onto the value token before the
          // compatible-object helper is called; the scalar helpers in the other cases are handed
          // the reader still on the property name.
          context.JsonTextReader.Read();
          Object = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        case "version":
          context.JsonTextReader.Read();
          Version = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        case "type":
          Type = ZalmeZa.Tools.JSONTools.ReadOptionalStringInElement(context);
          return true;
        case "minPriority":
          MinPriority = ZalmeZa.Tools.JSONTools.ReadOptionalIntInElement(context);
          return true;
        case "maxPriority":
          MaxPriority = ZalmeZa.Tools.JSONTools.ReadOptionalIntInElement(context);
          return true;
        case "minCreationDate":
          MinCreationDate = ZalmeZa.Tools.JSONTools.ReadOptionalDateTimeInElement(context);
          return true;
        case "maxCreationDate":
          MaxCreationDate = ZalmeZa.Tools.JSONTools.ReadOptionalDateTimeInElement(context);
          return true;
        case "minStartDate":
          MinStartDate = ZalmeZa.Tools.JSONTools.ReadOptionalDateTimeInElement(context);
          return true;
        case "maxStartDate":
          MaxStartDate = ZalmeZa.Tools.JSONTools.ReadOptionalDateTimeInElement(context);
          return true;
      }

      // False makes ReadFromJSON skip the value of this property.
      return false;
    }
    
  }

  /// <summary>
  /// Host and Port are both read and written through the Mandatory helpers. Port is a non-nullable
  /// int, so it keeps 0 when no port element or property is read.
  /// </summary>
  [System.Serializable()]
  public class MRenditionRequestServer: IMessage {
    
    public System.String Host;
    public System.Int32 Port;

    public MRenditionRequestServer() {
      InitializeSpecificFields();
    }
    // Copy constructor
    public MRenditionRequestServer(MRenditionRequestServer toCopy) {
      Host = toCopy.Host;
      Port = toCopy.Port;
    }
    
    public virtual void Initialize() {
      InitializeSpecificFields();
    }
    
    private void InitializeSpecificFields() {
    }
    
    /// <summary>
    /// Same depth-based child loop as the other message types: children are one level below the
    /// start tag, and the first node above that level ends the read.
    /// </summary>
    public virtual void ReadFromXML(DeserializationContext context) {
      // Storing the depth of the current element to get out once the class has been read
      int depth = context.XmlTextReader.Depth+1;
      // Handled differently with object because of the problem for some messages to read nil even if not empty tag
      if (context.XmlTextReader.IsEmptyElement) {
        return;
      }

      while (true) {
        context.XmlTextReader.Read();

        // Stopping when closing tag is there
        if (context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element) {
          context.ErrorBag.PushContext(context.XmlTextReader.Name);
          if (!ReadFromXMLElem(context)) {
            // Unknown tags only add a warning, so extra elements in the input do not stop the
            // read.
            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
          }
          context.ErrorBag.PopContext();
        } else if (context.XmlTextReader.Depth < depth) {
          break;
        }
      }
    }
    
    /// <summary>
    /// There is no base class to try first; an unmatched name returns false.
    /// </summary>
    protected virtual Boolean ReadFromXMLElem(DeserializationContext context) {
      switch(context.XmlTextReader.Name) {
        case "host":
          Host = ZalmeZa.Tools.XMLTools.ReadMandatoryStringInElement(context);
          return true;
        case "port":
          Port = ZalmeZa.Tools.XMLTools.ReadMandatoryIntInElement(context);
          return true;
      }

      return false;
    }
    
    /// <summary>
    /// Same pattern as the other writers: an optional override for the tag, and an sdstype
    /// attribute only when defaultType is given and differs from the runtime type.
    /// </summary>
    public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
      if (rootTagOverride != null) {
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      } else {
        context.XmlTextWriter.WriteStartElement("MRenditionRequestServer");
      }

      if (defaultType != null && !defaultType.Equals(GetType())) {
        context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
      }
      WriteToXMLElem(context);

      context.XmlTextWriter.WriteEndElement();
    }
    
    /// <summary>
    /// Both fields go through the Mandatory helpers, matching the Mandatory readers in
    /// ReadFromXMLElem.
    /// </summary>
    protected virtual void WriteToXMLElem(SerializationContext context) {
      ZalmeZa.Tools.XMLTools.WriteMandatoryStringInElement(Host, context, "host");
      ZalmeZa.Tools.XMLTools.WriteMandatoryIntInElement(Port, context, "port");
    }
    
    /// <summary>
    /// Form without a property name, for values whose name the caller has already written, or for
    /// array elements.
    /// </summary>
    public virtual void WriteToJSON(SerializationContext context, Type defaultType) {
      context.JsonTextWriter.WriteStartObject();
    
      if (defaultType != null && !defaultType.Equals(GetType())) {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }
      WriteToJSONElem(context);
    
      context.JsonTextWriter.WriteEndObject();
    }
    
    /// <summary>
    /// Writes the name first, then the object, so the writer must be inside an open object.
    /// </summary>
    public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
      if (rootTagOverride != null) {
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      } else {
        context.JsonTextWriter.WritePropertyName("MRenditionRequestServer");
      }
      
      context.JsonTextWriter.WriteStartObject();
    
      if (defaultType != null && !defaultType.Equals(GetType())) {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }
      WriteToJSONElem(context);
    
      context.JsonTextWriter.WriteEndObject();
    }
    
    protected virtual void WriteToJSONElem(SerializationContext context) {
      ZalmeZa.Tools.JSONTools.WriteMandatoryStringInElement(Host, context, "host");
      ZalmeZa.Tools.JSONTools.WriteMandatoryIntInElement(Port, context, "port");
    }
    
    /// <summary>
    /// Same property loop as the criteria class: known names are read, unknown values are skipped,
    /// and the loop ends on an EndObject token.
    /// </summary>
    public virtual void ReadFromJSON(DeserializationContext context) {
      // While not at end of object
      while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject) {
        if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName) {
          if (!ReadFromJSONElem(context)) {
            context.JsonTextReader.Skip();
          }
        }

        context.JsonTextReader.Read();
      }
    }

    /// <summary>
    /// The scalar helpers receive the reader on the property name token.
    /// </summary>
    protected virtual Boolean ReadFromJSONElem(DeserializationContext context) {
      switch(context.JsonTextReader.Value.ToString()) {
        case "host":
          Host = ZalmeZa.Tools.JSONTools.ReadMandatoryStringInElement(context);
          return true;
        case "port":
          Port = ZalmeZa.Tools.JSONTools.ReadMandatoryIntInElement(context);
          return true;
      }

      return false;
    }
    
  }

  /// <summary>
  /// Ip and LastSignOfLife go through the Mandatory helpers; every other field is optional and
  /// nullable. LastSignOfLife is a non-nullable DateTime, so it stays at DateTime.MinValue if no
  /// value is read.
  /// </summary>
  [System.Serializable()]
  public class MRenditionServerInfo: IMessage {
    
    public System.String Ip;
    public System.String Hostname;
    public System.String MonitorURL;
    public System.DateTime LastSignOfLife;
    public decimal? Cpuload;
    public long? MaxMemory;
    public long? UsedMemory;
    public long? FreeMemory;
    public long? ClusterNodesCount;

    public MRenditionServerInfo() {
      InitializeSpecificFields();
    }
    // Copy constructor
    public MRenditionServerInfo(MRenditionServerInfo toCopy) {
      Ip = toCopy.Ip;
      Hostname = toCopy.Hostname;
      MonitorURL = toCopy.MonitorURL;
      LastSignOfLife = toCopy.LastSignOfLife;
      Cpuload = toCopy.Cpuload;
      MaxMemory = toCopy.MaxMemory;
      UsedMemory = toCopy.UsedMemory;
      FreeMemory = toCopy.FreeMemory;
      ClusterNodesCount = toCopy.ClusterNodesCount;
    }
    
    public virtual void Initialize() {
      InitializeSpecificFields();
    }
    
    private void InitializeSpecificFields() {
    }
    
    /// <summary>
    /// Same child-element loop as above; a self-closing element leaves every field at its default.
    /// </summary>
    public virtual void ReadFromXML(DeserializationContext context) {
      // Storing the depth of the current element to get out once the class has been read
      int depth = context.XmlTextReader.Depth+1;
      // Handled differently with object because of the problem for some messages to read nil even if not empty tag
      if (context.XmlTextReader.IsEmptyElement) {
        return;
      }

      while (true) {
        context.XmlTextReader.Read();

        // Stopping when closing tag is there
        if (context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element) {
          context.ErrorBag.PushContext(context.XmlTextReader.Name);
          if (!ReadFromXMLElem(context)) {
            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
          }
          context.ErrorBag.PopContext();
        } else if (context.XmlTextReader.Depth < depth) {
          break;
        }
      }
    }
    
    /// <summary>
    /// Each field uses the Mandatory or Optional reader that matches its writer in WriteToXMLElem;
    /// Cpuload is read as a decimal, and the memory and cluster counts as long.
    /// </summary>
    protected virtual Boolean ReadFromXMLElem(DeserializationContext context) {
      switch(context.XmlTextReader.Name) {
        case "ip":
          Ip = ZalmeZa.Tools.XMLTools.ReadMandatoryStringInElement(context);
          return true;
        case "hostname":
          Hostname = ZalmeZa.Tools.XMLTools.ReadOptionalStringInElement(context);
          return true;
        case "monitorURL":
          MonitorURL = ZalmeZa.Tools.XMLTools.ReadOptionalStringInElement(context);
          return true;
        case "lastSignOfLife":
          LastSignOfLife = ZalmeZa.Tools.XMLTools.ReadMandatoryDateTimeInElement(context);
          return true;
        case "cpuload":
          Cpuload = ZalmeZa.Tools.XMLTools.ReadOptionalDecimalInElement(context);
          return true;
        case "maxMemory":
          MaxMemory = ZalmeZa.Tools.XMLTools.ReadOptionalLongInElement(context);
          return true;
        case "usedMemory":
          UsedMemory = ZalmeZa.Tools.XMLTools.ReadOptionalLongInElement(context);
          return true;
        case "freeMemory":
          FreeMemory = ZalmeZa.Tools.XMLTools.ReadOptionalLongInElement(context);
          return true;
        case "clusterNodesCount":
          ClusterNodesCount = ZalmeZa.Tools.XMLTools.ReadOptionalLongInElement(context);
          return true;
      }

      return false;
    }
    
    /// <summary>
    /// The tag defaults to the class name; sdstype is added only when defaultType is given and
    /// differs from the runtime type.
    /// </summary>
    public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
      if (rootTagOverride != null) {
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      } else {
        context.XmlTextWriter.WriteStartElement("MRenditionServerInfo");
      }

      if (defaultType != null && !defaultType.Equals(GetType())) {
        context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
      }
      WriteToXMLElem(context);

      context.XmlTextWriter.WriteEndElement();
    }
    
    /// <summary>
    /// The output order follows the field declarations; the mandatory fields Ip and LastSignOfLife
    /// are written with the Mandatory helpers.
    /// </summary>
    protected virtual void WriteToXMLElem(SerializationContext context) {
      ZalmeZa.Tools.XMLTools.WriteMandatoryStringInElement(Ip, context, "ip");
      ZalmeZa.Tools.XMLTools.WriteOptionalStringInElement(Hostname, context, "hostname");
      ZalmeZa.Tools.XMLTools.WriteOptionalStringInElement(MonitorURL, context, "monitorURL");
      ZalmeZa.Tools.XMLTools.WriteMandatoryDateTimeInElement(LastSignOfLife, context, "lastSignOfLife");
      ZalmeZa.Tools.XMLTools.WriteOptionalDecimalInElement(Cpuload, context, "cpuload");
      ZalmeZa.Tools.XMLTools.WriteOptionalLongInElement(MaxMemory, context, "maxMemory");
      ZalmeZa.Tools.XMLTools.WriteOptionalLongInElement(UsedMemory, context, "usedMemory");
      ZalmeZa.Tools.XMLTools.WriteOptionalLongInElement(FreeMemory, context, "freeMemory");
      ZalmeZa.Tools.XMLTools.WriteOptionalLongInElement(ClusterNodesCount, context, "clusterNodesCount");
    }
    
    /// <summary>
    /// Form without a property name, for array elements or for values whose name the caller has
    /// already written.
    /// </summary>
    public virtual void WriteToJSON(SerializationContext context, Type defaultType) {
      context.JsonTextWriter.WriteStartObject();
    
      if (defaultType != null && !defaultType.Equals(GetType())) {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }
      WriteToJSONElem(context);
    
      context.JsonTextWriter.WriteEndObject();
    }
    
    /// <summary>
    /// The property name is written before the object, so the call must happen inside an enclosing
    /// object.
    /// </summary>
    public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
      if (rootTagOverride != null) {
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      } else {
        context.JsonTextWriter.WritePropertyName("MRenditionServerInfo");
      }
      
      context.JsonTextWriter.WriteStartObject();
    
      if (defaultType != null && !defaultType.Equals(GetType())) {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }
      WriteToJSONElem(context);
    
      context.JsonTextWriter.WriteEndObject();
    }
    
    /// <summary>
    /// Writes the same names, helpers and order as WriteToXMLElem.
    /// </summary>
    protected virtual void WriteToJSONElem(SerializationContext context) {
      ZalmeZa.Tools.JSONTools.WriteMandatoryStringInElement(Ip, context, "ip");
      ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(Hostname, context, "hostname");
      ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(MonitorURL, context, "monitorURL");
      ZalmeZa.Tools.JSONTools.WriteMandatoryDateTimeInElement(LastSignOfLife, context, "lastSignOfLife");
      ZalmeZa.Tools.JSONTools.WriteOptionalDecimalInElement(Cpuload, context, "cpuload");
      ZalmeZa.Tools.JSONTools.WriteOptionalLongInElement(MaxMemory, context, "maxMemory");
      ZalmeZa.Tools.JSONTools.WriteOptionalLongInElement(UsedMemory, context, "usedMemory");
      ZalmeZa.Tools.JSONTools.WriteOptionalLongInElement(FreeMemory, context, "freeMemory");
      ZalmeZa.Tools.JSONTools.WriteOptionalLongInElement(ClusterNodesCount, context, "clusterNodesCount");
    }
    
    /// <summary>
    /// The loop dispatches each PropertyName token and skips the values of unknown ones; it ends
    /// when the reader's current token is an EndObject.
    /// </summary>
    public virtual void ReadFromJSON(DeserializationContext context) {
      // While not at end of object
      while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject) {
        if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName) {
          if (!ReadFromJSONElem(context)) {
            context.JsonTextReader.Skip();
          }
        }

        context.JsonTextReader.Read();
      }
    }

    /// <summary>
    /// The names are case-sensitive; returning false makes the caller skip the value.
    /// </summary>
    protected virtual Boolean ReadFromJSONElem(DeserializationContext context) {
      switch(context.JsonTextReader.Value.ToString()) {
        case "ip":
          Ip = ZalmeZa.Tools.JSONTools.ReadMandatoryStringInElement(context);
          return true;
        case "hostname":
          Hostname = ZalmeZa.Tools.JSONTools.ReadOptionalStringInElement(context);
          return true;
        case "monitorURL":
          MonitorURL = ZalmeZa.Tools.JSONTools.ReadOptionalStringInElement(context);
          return true;
        case "lastSignOfLife":
          LastSignOfLife = ZalmeZa.Tools.JSONTools.ReadMandatoryDateTimeInElement(context);
          return true;
        case "cpuload":
          Cpuload = ZalmeZa.Tools.JSONTools.ReadOptionalDecimalInElement(context);
          return true;
        case "maxMemory":
          MaxMemory = ZalmeZa.Tools.JSONTools.ReadOptionalLongInElement(context);
          return true;
        case "usedMemory":
          UsedMemory = ZalmeZa.Tools.JSONTools.ReadOptionalLongInElement(context);
          return true;
        case "freeMemory":
          FreeMemory = ZalmeZa.Tools.JSONTools.ReadOptionalLongInElement(context);
          return true;
        case "clusterNodesCount":
          ClusterNodesCount = ZalmeZa.Tools.JSONTools.ReadOptionalLongInElement(context);
          return true;
      }

      return false;
    }
    
  }

 #endregion
}
