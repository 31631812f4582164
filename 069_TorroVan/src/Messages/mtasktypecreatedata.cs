/*
 * Carries the data for creating a task type: the fields held by the MTaskTypeData base plus one
 * MCode, with deep copying and XML and JSON round-tripping. Each format has an outer method that
 * opens the element or object, and a per-field method chained through the base class, so base
 * fields are written and matched before Code. The readers loop over the children of the current
 * element or object and pass each name to ReadFromXMLElem or ReadFromJSONElem, which lets the base
 * claim it first.
 */
using System;
using ZalmeZa;
using ZalmeZa.Tools;
using Newtonsoft.Json;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    [Serializable]
    public class MTaskTypeCreateData : MTaskTypeData
    {
        public MCode Code;


        /// <summary>
        /// Constructor
        /// </summary>
        public MTaskTypeCreateData() : base()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Constructor
        /// </summary>
        public MTaskTypeCreateData(MTaskTypeCreateData toCopy) : base(toCopy)
        {
            // Clones Code by calling the constructor of its runtime type that takes the existing
            // instance, so a subclass of MCode stays that subclass in the copy; a null Code stays
            // null.
            Code = (toCopy.Code != null ? (MCode) Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null);
        }

       
        /// <summary>
        /// Initialization function
        /// </summary>
        public override void Initialize()
        {
            base.Initialize(); // Initialization of all fields
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        #region Serialization/Deserialization Xml
        public override void ReadFromXML (DeserializationContext context)
        {
            // Children of the current element sit one level deeper. Only elements at exactly that
            // depth are dispatched, so the contents of nested or unknown elements are read past
            // without being handled.
            int initialDepth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no children and no end tag, so the loop below would
            // otherwise run on into the siblings of this element.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }
            do
            {
                context.XmlTextReader.Read ();
                if (context.XmlTextReader.Depth == initialDepth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    // The child's tag name is pushed so that any warning raised while reading it,
                    // including the unknown-tag warning, is reported under that name; it is popped
                    // again either way.
                    context.ErrorBag.PushContext (context.XmlTextReader.Name);
                    if (!ReadFromXMLElem (context))
                    {
                        context.ErrorBag.AddEntry (ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext ();
                }
                else if (context.XmlTextReader.Depth < initialDepth)
                {
                    // Depth falling below the child level means the end tag of this element was
                    // reached; the loop ends with the reader on that end tag.
                    break;
                }
            }
            while (true);
        }

        /// <summary>
        /// Sets a Xml element its value
        /// </summary>
        /// <returns><c>true</c> the element was known and read out</returns>
        protected  override  bool ReadFromXMLElem (DeserializationContext context)
        {
            // Base fields are tried first, so a tag name known to the base class is never matched
            // against code here.
            if (base.ReadFromXMLElem(context))
            {
                return true; // base has handled it.
            }
            switch (context.XmlTextReader.Name)
            {
                case "code":
                    Code = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;

                default:
                    return false;
            }
        }

        public override void WriteToXML (SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement (rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement ("MTaskTypeCreateData");
            }
            // The sdstype attribute is written only when the caller expects another type than the
            // actual one, for example defaultType MTaskTypeData for an MTaskTypeCreateData
            // instance. It has to come before WriteToXMLElem, because attributes can only be
            // written before any child content.
            if (defaultType != null && !defaultType.Equals (GetType ()))
            {
                context.XmlTextWriter.WriteAttributeString ("sdstype", GetType ().Name);
            }
            WriteToXMLElem (context);
            context.XmlTextWriter.WriteEndElement ();

        }
        protected override void WriteToXMLElem (SerializationContext context)
        {
            base.WriteToXMLElem  (context);
            // Code is written after all base fields, under the tag code, with MCode as the
            // expected type.
            XMLTools.WriteMessageInElement (Code, context, "code", typeof(MCode));
        }
        #endregion


        #region Serialization/Deserialization Json
        /// <summary>
        /// Writes an unnamed object for places where no property name is wanted, such as an array
        /// entry; the overload below writes the property name first.
        /// </summary>
        public override void WriteToJSON (SerializationContext context, Type defaultType)
        {
            // .Net Json serializer
            context.JsonTextWriter.WriteStartObject ();
            if (defaultType != null && !defaultType.Equals (GetType ()))
            {
                context.JsonTextWriter.WritePropertyName ("sdstype");
                context.JsonTextWriter.WriteValue (GetType ().Name);
            }
            WriteToJSONElem (context);
            context.JsonTextWriter.WriteEndObject ();
        }
        public override void WriteToJSON (SerializationContext context, string rootTagOverride, Type defaultType)
        {
            // .Net Json serializer
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName (rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName ("MTaskTypeCreateData");
            }
            context.JsonTextWriter.WriteStartObject ();
            if (defaultType != null && !defaultType.Equals (GetType ()))
            {
                context.JsonTextWriter.WritePropertyName ("sdstype");
                context.JsonTextWriter.WriteValue (GetType ().Name);
            }
            WriteToJSONElem (context);
            context.JsonTextWriter.WriteEndObject ();
        }

        protected override void WriteToJSONElem (SerializationContext context)
        {
            base.WriteToJSONElem (context);
            JSONTools.WriteMessageInElement (Code, context, "code", typeof(MCode));
        }

        public override void ReadFromJSON (DeserializationContext context)
        {
            // Expects the reader to be inside the object, and stops on this object's EndObject
            // token, leaving it current for the caller.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem (context))
                    {
                        // Skip on a property name also passes over that property's value,
                        // including any nested object or array, so the following Read reaches the
                        // next property or the end.
                        context.JsonTextReader.Skip ();
                    }
                }
                context.JsonTextReader.Read ();
            }
        }
        /// <summary>
        /// Sets a Json element its value
        /// </summary>
        protected  override  bool ReadFromJSONElem (DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context))
            {
                return true; // base has handled it.
            }
            switch (context.JsonTextReader.Value.ToString ())
            {
                case "code":
                    // Moves from the property name to its value before the value is read.
                    context.JsonTextReader.Read ();
                    Code = (MCode) JSONTools.ReadCompatibleObject (context, typeof(MCode));
                    return true;

                default:
                    return false;
            }
        }
        #endregion
    }
}
