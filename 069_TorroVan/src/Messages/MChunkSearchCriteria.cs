/*
 * Extends MSearchCriteria with chunk search conditions: a code substring, an engine reference, a
 * minimum free amount and three optional flags. It also names two sort columns. Every condition is
 * either a reference or a nullable value, so each one can be left unset, apart from false or zero,
 * and each is written and read with the optional-value or nested-message helpers. Each Elem method
 * calls its base version first, so inherited fields are written before these and inherited names
 * are matched before these.
 */
namespace TorroVan.Messages
{
using System;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

    //==============================================================
    [System.Serializable]
    public class MChunkSearchCriteria : MSearchCriteria
    {
        /// <summary>
        /// CodeContaining and Engine are reference fields and start null.
        /// </summary>
        public System.String CodeContaining;
        public MCode Engine;
        /// <summary>
        /// MinFree is nullable, so an absent value is kept apart from 0. It is read and written
        /// with the optional long helpers.
        /// </summary>
        public System.Nullable<System.Int64> MinFree;
        /// <summary>
        /// These three flags are bool? here, where MChunkFilter uses plain bool, so each flag has a
        /// third, unset state.
        /// </summary>
        public System.Nullable<System.Boolean> AllowsPrimaryFiles;
        public System.Nullable<System.Boolean> AllowsRenditions;
        public System.Nullable<System.Boolean> AllowsNotes;
        /// <summary>
        /// The two sort column names are compile-time constants, and each appears in
        /// ALL_SORTING_SORTCOLUMN below.
        /// </summary>
        public const System.String SORTING_SORTCOLUMN_CODE = "CODE";
        public const System.String SORTING_SORTCOLUMN_STATE = "STATE";
        /// <summary>
        /// ALL_SORTING_SORTCOLUMN is an instance field, not a static one, so each criteria object
        /// builds its own two-element array. The field initializer also runs in the copy
        /// constructor, so a copy gets a fresh array holding the two constants, not the source's
        /// array.
        /// </summary>
        public System.String[] ALL_SORTING_SORTCOLUMN = new System.String[] {SORTING_SORTCOLUMN_CODE, SORTING_SORTCOLUMN_STATE};
        

        /// <summary>
        /// Initializes a new instance of the <see cref="MChunkSearchCriteria"/> class.
        /// </summary>
        public MChunkSearchCriteria()
        {
            // The base default constructor runs first. This class's helper is empty, so all six
            // conditions start null.
            this.InitializeSpecificFields();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="MChunkSearchCriteria"/> class.
        /// </summary>
        /// <param name="toCopy">To copy.</param>
        public MChunkSearchCriteria(MChunkSearchCriteria toCopy)
        :base(toCopy)
        {
            // Strings are immutable, so sharing CodeContaining is enough. Engine is rebuilt by
            // Activator from its runtime type so the copy keeps its subtype, and the nullable
            // values are copied as values.
            this.CodeContaining = toCopy.CodeContaining;
            this.Engine = toCopy.Engine != null ? ((MCode)Activator.CreateInstance(toCopy.Engine.GetType(), new object[] { toCopy.Engine})) : null;
            this.MinFree = toCopy.MinFree;
            this.AllowsPrimaryFiles = toCopy.AllowsPrimaryFiles;
            this.AllowsRenditions = toCopy.AllowsRenditions;
            this.AllowsNotes = toCopy.AllowsNotes;
        }


        /// <summary>
        /// Initializes this instance.
        /// </summary>
        public override void Initialize()
        {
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
            // Children sit at the start tag's depth plus one. The first node back at the start
            // tag's depth ends the loop, and an empty element returns at once on the next check.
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
                    // Both inherited and own names are tried through the virtual ReadFromXMLElem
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
            // The base claims its own names first, and only unmatched names fall through to the
            // chunk conditions.
            if (base.ReadFromXMLElem(context))
                return true;
            switch (context.XmlTextReader.Name)
            {
                case "codeContaining":
                    // Every condition here uses an optional reader, matching the nullable field
                    // types, where MChunkFilter uses mandatory readers.
                    this.CodeContaining = XMLTools.ReadOptionalStringInElement(context); 
                    return true;
                case "engine":
                    // The engine element is read as a nested object with MCode as the expected
                    // type and then cast. If the reader returns null, the cast keeps it null.
                    this.Engine = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode)); 
                    return true;
                case "minFree":
                    this.MinFree = XMLTools.ReadOptionalLongInElement(context); 
                    return true;
                case "allowsPrimaryFiles":
                    this.AllowsPrimaryFiles = XMLTools.ReadOptionalBoolInElement(context); 
                    return true;
                case "allowsRenditions":
                    this.AllowsRenditions = XMLTools.ReadOptionalBoolInElement(context); 
                    return true;
                case "allowsNotes":
                    this.AllowsNotes = XMLTools.ReadOptionalBoolInElement(context); 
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
                context.XmlTextWriter.WriteStartElement("MChunkSearchCriteria");
            if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            this.WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            // Inherited criteria fields come first inside the element, followed by the six chunk
            // conditions in declaration order.
            base.WriteToXMLElem(context);
            XMLTools.WriteOptionalStringInElement(this.CodeContaining, context, "codeContaining");
            // Engine is written as a nested message declared as MCode, the same type passed when
            // it is read back.
            XMLTools.WriteMessageInElement(this.Engine, context, "engine", typeof(MCode));
            XMLTools.WriteOptionalLongInElement(this.MinFree, context, "minFree");
            XMLTools.WriteOptionalBoolInElement(this.AllowsPrimaryFiles, context, "allowsPrimaryFiles");
            XMLTools.WriteOptionalBoolInElement(this.AllowsRenditions, context, "allowsRenditions");
            XMLTools.WriteOptionalBoolInElement(this.AllowsNotes, context, "allowsNotes");
        }

        //==============================================================
        public override void WriteToJSON(SerializationContext context, System.Type defaultType)
        {
            // Writes a bare object, with sdstype as its first property when the runtime type
            // differs from defaultType.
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
        /// Writes the key, either the override or MChunkSearchCriteria, before the object, so this
        /// overload must run inside an enclosing object.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, System.String rootTagOverride, System.Type defaultType)
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MChunkSearchCriteria");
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
            JSONTools.WriteOptionalStringInElement(this.CodeContaining, context, "codeContaining");
            JSONTools.WriteMessageInElement(this.Engine, context, "engine", typeof(MCode));
            JSONTools.WriteOptionalLongInElement(this.MinFree, context, "minFree");
            JSONTools.WriteOptionalBoolInElement(this.AllowsPrimaryFiles, context, "allowsPrimaryFiles");
            JSONTools.WriteOptionalBoolInElement(this.AllowsRenditions, context, "allowsRenditions");
            JSONTools.WriteOptionalBoolInElement(this.AllowsNotes, context, "allowsNotes");
        }

        //==============================================================
        public override void ReadFromJSON(DeserializationContext context)
        {
            // Handles one property name per pass until this object's EndObject. An unknown name
            // has its value skipped whole.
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
            // Base names are tried first and the chunk conditions after them, in the same order as
            // the XML reader.
            if (base.ReadFromJSONElem(context))
                return true;
            switch (context.JsonTextReader.Value.ToString())
            {
                case "codeContaining":
                    this.CodeContaining = JSONTools.ReadOptionalStringInElement(context); 
                    return true;
                case "engine":
                    // Only engine, which is a nested object, needs the reader moved onto its value
                    // token before the call. The scalar helpers are called with the reader still
                    // on the property name.
                    context.JsonTextReader.Read();
                    this.Engine = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode)); 
                    return true;
                case "minFree":
                    this.MinFree = JSONTools.ReadOptionalLongInElement(context); 
                    return true;
                case "allowsPrimaryFiles":
                    this.AllowsPrimaryFiles = JSONTools.ReadOptionalBoolInElement(context); 
                    return true;
                case "allowsRenditions":
                    this.AllowsRenditions = JSONTools.ReadOptionalBoolInElement(context); 
                    return true;
                case "allowsNotes":
                    this.AllowsNotes = JSONTools.ReadOptionalBoolInElement(context); 
                    return true;
            }
            return false;
        }

    }
}
