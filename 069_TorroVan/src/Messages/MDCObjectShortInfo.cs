/*
 * Holds a summary record: an MCode identifier, a revision number, a state code, user and date
 * pairs for creation, last update, reservation, deletion and replacement, a properties message, an
 * access-list code, and two flags. ReadFromXML and ReadFromJSON walk the incoming element or
 * object and pass each named child to a protected virtual per-field method that fills the matching
 * field. The WriteTo methods open the wrapper, add sdstype when the runtime type differs from the
 * expected one, and emit every field in declaration order. Mandatory and optional helpers are
 * chosen per field to match its type: plain DateTime, long and bool go through the mandatory
 * helpers, and nullable ones through the optional helpers. MCode and properties values go through
 * compatible-object helpers with an expected type, and the copy constructor rebuilds each of them
 * as its own runtime type.
 */
using System;
using System.Xml;
using ZalmeZa.Tools;
using Messages = TorroVan.Messages;
using Newtonsoft.Json;
using System.Xml.Serialization;

namespace TorroVan.Messages
{
    [Serializable()]
    public class MDCObjectShortInfo : TorroVan.LowLevel.IMessage
    {
        /// <summary>
        /// Every MCode field is null on a new instance until read or set.
        /// </summary>
        public MCode Code;
        /// <summary>
        /// Read and written through the mandatory long helpers; 0 on a new instance.
        /// </summary>
        public long RevisionNumber;
        public MCode State;
        public MCode CreationUser;
        /// <summary>
        /// DateTime is a value type, so a new instance holds DateTime.MinValue here until a
        /// createDate value is read; the same goes for LastUpdateDate.
        /// </summary>
        public DateTime CreateDate;
        public MCode LastUpdateUser;
        public DateTime LastUpdateDate;
        public MCode ReservationUser;
        /// <summary>
        /// Nullable, and read and written through the optional date helpers, unlike CreateDate and
        /// LastUpdateDate; the same holds for DeletionDate and ReplaceDate.
        /// </summary>
        public DateTime? ReservationDate;
        public MCode DeletionUser;
        public DateTime? DeletionDate;
        public MCode ReplaceUser;
        public DateTime? ReplaceDate;
        /// <summary>
        /// Typed as MDCObjectBaseProperties, and that type, not MCode, is passed as the expected
        /// type to the read and write helpers.
        /// </summary>
        public MDCObjectBaseProperties Properties;
        public MCode AclInstance;
        /// <summary>
        /// A nullable flag handled by the optional bool helpers, while Locked below is a plain bool
        /// handled by the mandatory helpers and is false on a new instance.
        /// </summary>
        public bool? Read;
        public bool Locked;
        #region Contructors
        public MDCObjectShortInfo()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Copy-constructor
        /// </summary>
        public MDCObjectShortInfo(MDCObjectShortInfo toCopy)
        {
            // Activator.CreateInstance calls the runtime type's constructor that accepts the
            // value, so a derived MCode keeps its exact type in the copy. Each type stored in
            // these fields needs such a constructor, or copying throws MissingMethodException; a
            // null source field stays null.
            Code=(toCopy.Code!=null)?(MCode)System.Activator.CreateInstance(toCopy.Code.GetType(), new object[]{ toCopy.Code }):null;
            // long, DateTime, the nullable dates and the bool flags are value types, so plain
            // assignment already gives the copy its own value.
            RevisionNumber=toCopy.RevisionNumber;
            State=(toCopy.State!=null)?(MCode)System.Activator.CreateInstance(toCopy.State.GetType(), new object[]{ toCopy.State }):null;
            CreationUser=(toCopy.CreationUser!=null)?(MCode)System.Activator.CreateInstance(toCopy.CreationUser.GetType(), new object[]{ toCopy.CreationUser }):null;
            CreateDate=toCopy.CreateDate;
            LastUpdateUser=(toCopy.LastUpdateUser!=null)?(MCode)System.Activator.CreateInstance(toCopy.LastUpdateUser.GetType(), new object[]{ toCopy.LastUpdateUser }):null;
            LastUpdateDate=toCopy.LastUpdateDate;
            ReservationUser=(toCopy.ReservationUser!=null)?(MCode)System.Activator.CreateInstance(toCopy.ReservationUser.GetType(), new object[]{ toCopy.ReservationUser }):null;
            ReservationDate=toCopy.ReservationDate;
            DeletionUser=(toCopy.DeletionUser!=null)?(MCode)System.Activator.CreateInstance(toCopy.DeletionUser.GetType(), new object[]{ toCopy.DeletionUser }):null;
            DeletionDate=toCopy.DeletionDate;
            ReplaceUser=(toCopy.ReplaceUser!=null)?(MCode)System.Activator.CreateInstance(toCopy.ReplaceUser.GetType(), new object[]{ toCopy.ReplaceUser }):null;
            ReplaceDate=toCopy.ReplaceDate;
            // Properties is rebuilt the same way, so its runtime type also needs a constructor
            // that accepts an instance of itself.
            Properties=(toCopy.Properties!=null)?(MDCObjectBaseProperties)System.Activator.CreateInstance(toCopy.Properties.GetType(), new object[]{ toCopy.Properties }):null;
            AclInstance=(toCopy.AclInstance!=null)?(MCode)System.Activator.CreateInstance(toCopy.AclInstance.GetType(), new object[]{ toCopy.AclInstance }):null;
            Read=toCopy.Read;
            Locked=toCopy.Locked;
        }
        #endregion

        /// <summary>
        /// Initialize the object to default values
        /// </summary>
        public virtual void Initialize()
        {
            InitializeSpecificFields();
        }
        /// <summary>
        /// Initialize the specific fields of the class
        /// </summary>
        private void InitializeSpecificFields()
        {
        }
        /// <summary>
        /// Expects the reader on this message's start element; a self-closing element returns at
        /// once with every field unchanged. Only nodes exactly one level deeper count as fields.
        /// Deeper nodes are inside a field and are passed over, and reaching a shallower node, this
        /// element's end tag, ends the loop.
        /// </summary>
        public virtual void ReadFromXML(TorroVan.LowLevel.DeserializationContext context)
        {
            int topElemDepth = context.XmlTextReader.Depth + 1;
            if (context.XmlTextReader.IsEmptyElement)
                return;
            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == topElemDepth)
                {
                    if (context.XmlTextReader.NodeType == XmlNodeType.Element)
                    {
                        context.ErrorBag.PushContext(context.XmlTextReader.Name);

                        // false means the tag matched no field. The warning is logged under the
                        // tag's pushed name, and its content is then skipped by the depth test.
                        bool someKnown = ReadFromXMLElem(context);
                        if (!someKnown)
                            context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");

                        context.ErrorBag.PopContext();
                    }

                } else if (context.XmlTextReader.Depth < topElemDepth)
                    break;
            }
        }
        /// <summary>
        /// Matches the exact, case-sensitive tag name, so tags can arrive in any order. A repeated
        /// tag overwrites the earlier value.
        /// </summary>
        protected virtual bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
                case "code":
                    {
                        // ReadCompatibleObject is given the expected type, and its result is cast
                        // to the field's type; every MCode field below follows this pattern.
                        Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                        return true;
                    }
                case "revisionNumber":
                    {
                        // Mandatory helper, matching the non-nullable long field.
                        RevisionNumber = XMLTools.ReadMandatoryLongInElement(context);
                        return true;
                    }
                case "state":
                    {
                        State = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                        return true;
                    }
                case "creationUser":
                    {
                        CreationUser = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                        return true;
                    }
                case "createDate":
                    {
                        // Mandatory date helper for the non-nullable CreateDate; the same is used
                        // for lastUpdateDate below.
                        CreateDate = XMLTools.ReadMandatoryDateTimeInElement(context);
                        return true;
                    }
                case "lastUpdateUser":
                    {
                        LastUpdateUser = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                        return true;
                    }
                case "lastUpdateDate":
                    {
                        LastUpdateDate = XMLTools.ReadMandatoryDateTimeInElement(context);
                        return true;
                    }
                case "reservationUser":
                    {
                        ReservationUser = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                        return true;
                    }
                case "reservationDate":
                    {
                        // Optional date helper, whose result fits the nullable field; deletionDate
                        // and replaceDate use the same helper.
                        ReservationDate = XMLTools.ReadOptionalDateTimeInElement(context);
                        return true;
                    }
                case "deletionUser":
                    {
                        DeletionUser = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                        return true;
                    }
                case "deletionDate":
                    {
                        DeletionDate = XMLTools.ReadOptionalDateTimeInElement(context);
                        return true;
                    }
                case "replaceUser":
                    {
                        ReplaceUser = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                        return true;
                    }
                case "replaceDate":
                    {
                        ReplaceDate = XMLTools.ReadOptionalDateTimeInElement(context);
                        return true;
                    }
                case "properties":
                    {
                        // The only field read with MDCObjectBaseProperties as the expected type
                        // and cast back to it.
                        Properties = (MDCObjectBaseProperties)XMLTools.ReadCompatibleObject(context, typeof(MDCObjectBaseProperties));
                        return true;
                    }
                case "aclInstance":
                    {
                        AclInstance = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                        return true;
                    }
                case "read":
                    {
                        // Optional bool helper for the nullable Read, while locked below uses the
                        // mandatory one.
                        Read = XMLTools.ReadOptionalBoolInElement(context);
                        return true;
                    }
                case "locked":
                    {
                        Locked = XMLTools.ReadMandatoryBoolInElement(context);
                        return true;
                    }
            default:
                    return false;
            }
        }
        /// <summary>
        /// The element name is rootTagOverride when given, otherwise the class name. sdstype
        /// carries the runtime type's simple name only when a non-null defaultType differs from it,
        /// so passing null never writes it.
        /// </summary>
        public virtual void WriteToXML(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MDCObjectShortInfo");

            if (defaultType != null && !defaultType.Equals(this.GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }
        /// <summary>
        /// Writes each field in declaration order, and each helper is chosen to mirror the one used
        /// when reading that tag: mandatory for long, DateTime and bool, optional for the nullable
        /// dates and Read, and message writers with an expected type for MCode and properties.
        /// </summary>
        protected virtual void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context)
        {
            XMLTools.WriteMessageInElement(this.Code, context, "code", typeof(TorroVan.Messages.MCode));
            XMLTools.WriteMandatoryLongInElement(this.RevisionNumber, context, "revisionNumber");
            XMLTools.WriteMessageInElement(this.State, context, "state", typeof(TorroVan.Messages.MCode));
            XMLTools.WriteMessageInElement(this.CreationUser, context, "creationUser", typeof(TorroVan.Messages.MCode));
            XMLTools.WriteMandatoryDateTimeInElement(this.CreateDate, context, "createDate");
            XMLTools.WriteMessageInElement(this.LastUpdateUser, context, "lastUpdateUser", typeof(TorroVan.Messages.MCode));
            XMLTools.WriteMandatoryDateTimeInElement(this.LastUpdateDate, context, "lastUpdateDate");
            XMLTools.WriteMessageInElement(this.ReservationUser, context, "reservationUser", typeof(TorroVan.Messages.MCode));
            // The nullable dates go through the optional writer, matching
            // ReadOptionalDateTimeInElement on the read side.
            XMLTools.WriteOptionalDateTimeInElement(this.ReservationDate, context, "reservationDate");
            XMLTools.WriteMessageInElement(this.DeletionUser, context, "deletionUser", typeof(TorroVan.Messages.MCode));
            XMLTools.WriteOptionalDateTimeInElement(this.DeletionDate, context, "deletionDate");
            XMLTools.WriteMessageInElement(this.ReplaceUser, context, "replaceUser", typeof(TorroVan.Messages.MCode));
            XMLTools.WriteOptionalDateTimeInElement(this.ReplaceDate, context, "replaceDate");
            // The expected type given here is MDCObjectBaseProperties, the same one used when
            // reading properties.
            XMLTools.WriteMessageInElement(this.Properties, context, "properties", typeof(TorroVan.Messages.MDCObjectBaseProperties));
            XMLTools.WriteMessageInElement(this.AclInstance, context, "aclInstance", typeof(TorroVan.Messages.MCode));
            XMLTools.WriteOptionalBoolInElement(this.Read, context, "read");
            XMLTools.WriteMandatoryBoolInElement(this.Locked, context, "locked");
        }
        /// <summary>
        /// Writes a bare object, as needed for array entries or a top-level value.
        /// </summary>
        public virtual void WriteToJSON(TorroVan.LowLevel.SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
        /// <summary>
        /// Writes the property name first, then the object, for use inside an enclosing JSON
        /// object.
        /// </summary>
        public virtual void WriteToJSON(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MDCObjectShortInfo");

            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
        /// <summary>
        /// Uses the same names, order and mandatory or optional helpers as the XML writer, so both
        /// forms carry the same fields.
        /// </summary>
        protected virtual void WriteToJSONElem(TorroVan.LowLevel.SerializationContext context)
        {
            JSONTools.WriteMessageInElement(this.Code, context, "code", typeof(TorroVan.Messages.MCode));
            JSONTools.WriteMandatoryLongInElement(this.RevisionNumber, context, "revisionNumber");
            JSONTools.WriteMessageInElement(this.State, context, "state", typeof(TorroVan.Messages.MCode));
            JSONTools.WriteMessageInElement(this.CreationUser, context, "creationUser", typeof(TorroVan.Messages.MCode));
            JSONTools.WriteMandatoryDateTimeInElement(this.CreateDate, context, "createDate");
            JSONTools.WriteMessageInElement(this.LastUpdateUser, context, "lastUpdateUser", typeof(TorroVan.Messages.MCode));
            JSONTools.WriteMandatoryDateTimeInElement(this.LastUpdateDate, context, "lastUpdateDate");
            JSONTools.WriteMessageInElement(this.ReservationUser, context, "reservationUser", typeof(TorroVan.Messages.MCode));
            JSONTools.WriteOptionalDateTimeInElement(this.ReservationDate, context, "reservationDate");
            JSONTools.WriteMessageInElement(this.DeletionUser, context, "deletionUser", typeof(TorroVan.Messages.MCode));
            JSONTools.WriteOptionalDateTimeInElement(this.DeletionDate, context, "deletionDate");
            JSONTools.WriteMessageInElement(this.ReplaceUser, context, "replaceUser", typeof(TorroVan.Messages.MCode));
            JSONTools.WriteOptionalDateTimeInElement(this.ReplaceDate, context, "replaceDate");
            JSONTools.WriteMessageInElement(this.Properties, context, "properties", typeof(TorroVan.Messages.MDCObjectBaseProperties));
            JSONTools.WriteMessageInElement(this.AclInstance, context, "aclInstance", typeof(TorroVan.Messages.MCode));
            JSONTools.WriteOptionalBoolInElement(this.Read, context, "read");
            JSONTools.WriteMandatoryBoolInElement(this.Locked, context, "locked");
        }
        /// <summary>
        /// Loops until it meets EndObject and leaves the reader there. Each handler must finish on
        /// its value's last token, since a nested EndObject under the reader would end this loop
        /// early. Unknown properties are skipped with their whole value.
        /// </summary>
        public virtual void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context)
        {
            while( context.JsonTextReader.TokenType != JsonToken.EndObject )
            {
                if( context.JsonTextReader.TokenType == JsonToken.PropertyName )
                    if (!ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();

                context.JsonTextReader.Read();
            }
        }
        /// <summary>
        /// Called with the reader on a property name, so Value is that name; it is matched exactly
        /// and case-sensitively.
        /// </summary>
        protected virtual bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context)
        {
            switch (context.JsonTextReader.Value.ToString())
            {
                case "code":
                    {
                        // Moves from the property name onto the value before ReadCompatibleObject;
                        // every object-valued field here takes this extra Read.
                        context.JsonTextReader.Read();
                        Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                        return true;
                    }
                case "revisionNumber":
                    {
                        // Scalar helpers such as this long reader are called while the reader is
                        // still on the property name, without the extra Read the object-valued
                        // fields take.
                        RevisionNumber = JSONTools.ReadMandatoryLongInElement(context);
                        return true;
                    }
                case "state":
                    {
                        context.JsonTextReader.Read();
                        State = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                        return true;
                    }
                case "creationUser":
                    {
                        context.JsonTextReader.Read();
                        CreationUser = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                        return true;
                    }
                case "createDate":
                    {
                        CreateDate = JSONTools.ReadMandatoryDateTimeInElement(context);
                        return true;
                    }
                case "lastUpdateUser":
                    {
                        context.JsonTextReader.Read();
                        LastUpdateUser = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                        return true;
                    }
                case "lastUpdateDate":
                    {
                        LastUpdateDate = JSONTools.ReadMandatoryDateTimeInElement(context);
                        return true;
                    }
                case "reservationUser":
                    {
                        context.JsonTextReader.Read();
                        ReservationUser = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                        return true;
                    }
                case "reservationDate":
                    {
                        // Nullable date read through the optional helper, the same as deletionDate
                        // and replaceDate.
                        ReservationDate = JSONTools.ReadOptionalDateTimeInElement(context);
                        return true;
                    }
                case "deletionUser":
                    {
                        context.JsonTextReader.Read();
                        DeletionUser = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                        return true;
                    }
                case "deletionDate":
                    {
                        DeletionDate = JSONTools.ReadOptionalDateTimeInElement(context);
                        return true;
                    }
                case "replaceUser":
                    {
                        context.JsonTextReader.Read();
                        ReplaceUser = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                        return true;
                    }
                case "replaceDate":
                    {
                        ReplaceDate = JSONTools.ReadOptionalDateTimeInElement(context);
                        return true;
                    }
                case "properties":
                    {
                        // Advances onto the value, then reads it with MDCObjectBaseProperties as
                        // the expected type.
                        context.JsonTextReader.Read();
                        Properties = (MDCObjectBaseProperties)JSONTools.ReadCompatibleObject(context, typeof(MDCObjectBaseProperties));
                        return true;
                    }
                case "aclInstance":
                    {
                        context.JsonTextReader.Read();
                        AclInstance = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                        return true;
                    }
                case "read":
                    {
                        // Optional bool helper for the nullable flag; locked below uses the
                        // mandatory one.
                        Read = JSONTools.ReadOptionalBoolInElement(context);
                        return true;
                    }
                case "locked":
                    {
                        Locked = JSONTools.ReadMandatoryBoolInElement(context);
                        return true;
                    }
                default:
                    return false;
            }
        }
    }
}
