/*
 * Extends MChunkCreateData with a nested state message, a current size and an operation counter,
 * and moves all of them to and from XML and JSON. Each Elem method calls its base version first.
 * Writers therefore emit the inherited fields before state, cursize and operationCounter, and
 * readers let the base claim a name before trying these three. The nested State is copied through
 * its runtime type and read through ReadCompatibleObject with MState as the expected type.
 */
namespace TorroVan.Messages
{
using System;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

    //==============================================================
    [System.Serializable]
    public class MChunkInfo : MChunkCreateData
    {
        /// <summary>
        /// State is a nested message and may be null. Cursize and OperationCounter are 64-bit
        /// values and are read and written with the mandatory long helpers.
        /// </summary>
        public MState State;
        public System.Int64 Cursize;
        public System.Int64 OperationCounter;
        

        /// <summary>
        /// Initializes a new instance of the <see cref="MChunkInfo"/> class.
        /// </summary>
        public MChunkInfo()
        {
            // C# runs the base default constructor first and then this class's empty set-up, so
            // State starts null and both counters start at zero.
            this.InitializeSpecificFields();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="MChunkInfo"/> class.
        /// </summary>
        /// <param name="toCopy">To copy.</param>
        public MChunkInfo(MChunkInfo toCopy)
        :base(toCopy)
        {
            // The copy of State is built by Activator from State's runtime type, with the source
            // object as the only argument, so a subclass of MState stays that subclass. That type
            // needs a public constructor accepting the source, or Activator throws
            // MissingMethodException. A null State stays null.
            this.State = toCopy.State != null ? ((MState)Activator.CreateInstance(toCopy.State.GetType(), new object[] { toCopy.State})) : null;
            this.Cursize = toCopy.Cursize;
            this.OperationCounter = toCopy.OperationCounter;
        }


        /// <summary>
        /// Initializes this instance.
        /// </summary>
        public override void Initialize()
        {
            // The base set-up runs before this class's own, so inherited fields are initialised
            // before the fields declared here.
            base.Initialize();
            this.InitializeSpecificFields();
        }

        /// <summary>
        /// Initializes the specific fields.
        /// </summary>
        private void InitializeSpecificFields()
        {
        }

        //==============================================================
        public override void ReadFromXML(DeserializationContext context)
        {
            // With the start tag at depth 0, the children are at depth 1, and the end tag back at
            // depth 0 breaks out of the loop.
            int ParentDepth = context.XmlTextReader.Depth + 1;
            if (context.XmlTextReader.IsEmptyElement)
                return;
            do
            {
                context.XmlTextReader.Read();
                if ((context.XmlTextReader.Depth == ParentDepth)
                && (context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element))
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    // Calls the virtual ReadFromXMLElem, so both inherited and own names are tried
                    // before an unknown-tag warning is logged.
                    if (!ReadFromXMLElem(context))
                    {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < ParentDepth)
                    break;
            } while (true);
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // Inherited names are tried first. A name the base claims never reaches the switch
            // below, so a case here with the same name as a base field would never run.
            if (base.ReadFromXMLElem(context))
                return true;
            switch (context.XmlTextReader.Name)
            {
                case "state":
                    // The state element is read as an object with MState as the expected type, and
                    // the result is cast. A null result stays null, and a result of another type
                    // throws InvalidCastException.
                    this.State = (MState)XMLTools.ReadCompatibleObject(context, typeof(MState)); 
                    return true;
                case "cursize":
                    this.Cursize = XMLTools.ReadMandatoryLongInElement(context); 
                    return true;
                case "operationCounter":
                    this.OperationCounter = XMLTools.ReadMandatoryLongInElement(context); 
                    return true;
            }
            return false;
        }

        //==============================================================
        public override void WriteToXML(SerializationContext context, System.String rootTagOverride, System.Type defaultType)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MChunkInfo");
            // sdstype is written when the runtime type differs from defaultType. For example, a
            // subclass of MChunkInfo written where MChunkInfo is expected carries its own class
            // name.
            if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            this.WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            // Inherited fields are written first, inside the same element, followed by state,
            // cursize and operationCounter.
            base.WriteToXMLElem(context);
            // State is written as a nested message with MState as its declared type, the same type
            // passed when it is read back.
            XMLTools.WriteMessageInElement(this.State, context, "state", typeof(MState));
            XMLTools.WriteMandatoryLongInElement(this.Cursize, context, "cursize");
            XMLTools.WriteMandatoryLongInElement(this.OperationCounter, context, "operationCounter");
        }

        //==============================================================
        public override void WriteToJSON(SerializationContext context, System.Type defaultType)
        {
            // Writes the object without a leading property name. When the types differ, sdstype is
            // the object's first property.
            context.JsonTextWriter.WriteStartObject();
            if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Writes the property name, either the override or MChunkInfo, before the object, so the
        /// writer must be inside an enclosing object.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, System.String rootTagOverride, System.Type defaultType)
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MChunkInfo");
            context.JsonTextWriter.WriteStartObject();
            if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
            JSONTools.WriteMessageInElement(this.State, context, "state", typeof(MState));
            JSONTools.WriteMandatoryLongInElement(this.Cursize, context, "cursize");
            JSONTools.WriteMandatoryLongInElement(this.OperationCounter, context, "operationCounter");
        }

        //==============================================================
        public override void ReadFromJSON(DeserializationContext context)
        {
            // Stops at this object's EndObject token. An unknown property is skipped together with
            // its whole value.
            while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
            }
        }

        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            // Base names are tried first, in the same order as the XML reader.
            if (base.ReadFromJSONElem(context))
                return true;
            switch (context.JsonTextReader.Value.ToString())
            {
                case "state":
                    // Only the nested state moves off its property name onto the value token
                    // before being read. The long fields are handed to their helper while the
                    // reader is still on the name.
                    context.JsonTextReader.Read();
                    this.State = (MState)JSONTools.ReadCompatibleObject(context, typeof(MState)); 
                    return true;
                case "cursize":
                    this.Cursize = JSONTools.ReadMandatoryLongInElement(context); 
                    return true;
                case "operationCounter":
                    this.OperationCounter = JSONTools.ReadMandatoryLongInElement(context); 
                    return true;
            }
            return false;
        }

    }
}
