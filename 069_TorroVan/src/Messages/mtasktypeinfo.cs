/*
 * Extends the task-type creation data with an MState, giving a fuller description of a task type
 * that can be deep-copied and stored as XML or JSON. Field handling is chained through
 * MTaskTypeCreateData and MTaskTypeData. When reading, the ancestors get the first chance at each
 * name, so code and the base tags are handled there and only state is handled here. When writing,
 * base fields come first, then code, then state. The outer read and write methods follow the
 * parent's loop and layout, and differ only in the default root name.
 */
using System;
using ZalmeZa;
using ZalmeZa.Tools;
using Newtonsoft.Json;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    [Serializable]
    public class MTaskTypeInfo : MTaskTypeCreateData
    {
        public MState State;


        /// <summary>
        /// Constructor
        /// </summary>
        public MTaskTypeInfo() : base()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Constructor
        /// </summary>
        public MTaskTypeInfo(MTaskTypeInfo toCopy) : base(toCopy)
        {
            // Copies State through its runtime type's constructor that takes an instance, so the
            // copy gets its own MState of the same subclass; Code and the base fields are copied
            // by the base constructor first.
            State = (toCopy.State != null ? (MState) Activator.CreateInstance(toCopy.State.GetType(), toCopy.State) : null);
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
            // Only elements exactly one level below this element are handed to ReadFromXMLElem;
            // anything deeper belongs to a child that is being read or skipped.
            int initialDepth = context.XmlTextReader.Depth + 1;
            // An empty element is returned from at once, because it has no end tag that would stop
            // the loop.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }
            do
            {
                context.XmlTextReader.Read ();
                if (context.XmlTextReader.Depth == initialDepth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext (context.XmlTextReader.Name);
                    // The name has already passed through both ancestors and the state case by the
                    // time false comes back, so the warning means no class in the chain knows the
                    // tag.
                    if (!ReadFromXMLElem (context))
                    {
                        context.ErrorBag.AddEntry (ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext ();
                }
                else if (context.XmlTextReader.Depth < initialDepth)
                {
                    // Reaching a shallower depth means this element's end tag has been read, so
                    // the loop stops on it.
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
            // The parent handles code and passes down to MTaskTypeData, so every inherited tag is
            // consumed before state is checked.
            if (base.ReadFromXMLElem(context))
            {
                return true; // base has handled it.
            }
            switch (context.XmlTextReader.Name)
            {
                case "state":
                    State = (MState) XMLTools.ReadCompatibleObject(context, typeof(MState));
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
                context.XmlTextWriter.WriteStartElement ("MTaskTypeInfo");
            }
            // Marks the element with the actual class name only when it differs from the type the
            // caller expects, so readers can rebuild the subclass.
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
            // State is written last, after the base fields and code.
            XMLTools.WriteMessageInElement (State, context, "state", typeof(MState));
        }
        #endregion


        #region Serialization/Deserialization Json
        /// <summary>
        /// Unnamed form of the object, used where the container supplies no property name.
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
        /// <summary>
        /// Named form: writes the property name, then the object with the same optional sdstype and
        /// fields as the unnamed form.
        /// </summary>
        public override void WriteToJSON (SerializationContext context, string rootTagOverride, Type defaultType)
        {
            // .Net Json serializer
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName (rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName ("MTaskTypeInfo");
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
            JSONTools.WriteMessageInElement (State, context, "state", typeof(MState));
        }

        public override void ReadFromJSON (DeserializationContext context)
        {
            // Each property name is dispatched, and any other token is stepped over by the Read
            // below, until this object's closing token is reached.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem (context))
                    {
                        // Skips the unknown property together with its value, however deeply
                        // nested.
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
                case "state":
                    // Advances from the name token to the value that ReadCompatibleObject expects
                    // to start on.
                    context.JsonTextReader.Read ();
                    State = (MState) JSONTools.ReadCompatibleObject (context, typeof(MState));
                    return true;

                default:
                    return false;
            }
        }
        #endregion
    }
}
