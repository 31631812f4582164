/*
 * Holds a list of MCode task types and moves it to and from XML and JSON. Unlike the task-type
 * data classes, it has no base class to chain to, so its read and write helpers handle its single
 * field, taskTypes, directly. XML nests each entry as a taskType element inside a taskTypes
 * wrapper, and JSON writes the entries as an array under a taskTypes property. The outer readers
 * pass each child name to the field readers, and warn about or skip names those readers do not
 * know.
 */
using System;
using System.Collections.Generic;
using ZalmeZa;
using ZalmeZa.Tools;
using Newtonsoft.Json;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    [Serializable]
    public class MTaskTypeList : IMessage
    {
        /// <summary>
        /// Starts as an empty list, so a new message writes an empty wrapper or array rather than
        /// leaving the field out.
        /// </summary>
        public IList<MCode> TaskTypes = new List<MCode>();


        /// <summary>
        /// Constructor
        /// </summary>
        public MTaskTypeList()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Constructor
        /// </summary>
        public MTaskTypeList(MTaskTypeList toCopy)
        {
            // Copies only the list: the new list holds the same MCode instances as the source,
            // whereas the copy constructors of the task-type data classes clone their members.
            TaskTypes = new List<MCode> (toCopy.TaskTypes);
        }

       
        /// <summary>
        /// Initialization function
        /// </summary>
        public virtual void Initialize()
        {
            // Leaves the current list contents unchanged, because InitializeSpecificFields sets
            // nothing.
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        #region Serialization/Deserialization Xml
        public virtual void ReadFromXML (DeserializationContext context)
        {
            // Child elements are one level below the current element; only those are dispatched to
            // ReadFromXMLElem.
            int initialDepth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no entries and no end tag, so the method returns before
            // reading further.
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
                    if (!ReadFromXMLElem (context))
                    {
                        // Logged under the tag name pushed just above, so the warning points at
                        // the unknown element.
                        context.ErrorBag.AddEntry (ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext ();
                }
                else if (context.XmlTextReader.Depth < initialDepth)
                {
                    // The depth dropping below the child level marks the end of this element, and
                    // the loop stops on its end tag.
                    break;
                }
            }
            while (true);
        }

        /// <summary>
        /// Sets a Xml element its value
        /// </summary>
        /// <returns><c>true</c> the element was known and read out</returns>
        protected virtual  bool ReadFromXMLElem (DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
                case "taskTypes":
                    // Reads the wrapper's taskType children into the existing TaskTypes list, with
                    // MCode as the expected entry type.
                    ListTools<MCode>.ReadListInElement (TaskTypes, context, "taskType", typeof(MCode));
                    return true;

                default:
                    return false;
            }
        }

        public virtual void WriteToXML (SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement (rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement ("MTaskTypeList");
            }
            if (defaultType != null && !defaultType.Equals (GetType ()))
            {
                context.XmlTextWriter.WriteAttributeString ("sdstype", GetType ().Name);
            }
            WriteToXMLElem (context);
            context.XmlTextWriter.WriteEndElement ();

        }
        protected virtual void WriteToXMLElem (SerializationContext context)
        {
            // The taskTypes wrapper is always written, so an empty list gives an empty wrapper
            // element.
            context.XmlTextWriter.WriteStartElement ("taskTypes");
            foreach (MCode currentTaskTypes in TaskTypes)
            {
                // Passing MCode as the default type means an entry whose runtime type is a
                // subclass gets an sdstype attribute naming it.
                currentTaskTypes.WriteToXML (context, "taskType", typeof(MCode));
            }
            context.XmlTextWriter.WriteEndElement ();
        }
        #endregion


        #region Serialization/Deserialization Json
        public virtual void WriteToJSON (SerializationContext context, Type defaultType)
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
        public virtual void WriteToJSON (SerializationContext context, string rootTagOverride, Type defaultType)
        {
            // .Net Json serializer
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName (rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName ("MTaskTypeList");
            }
            context.JsonTextWriter.WriteStartObject ();
            // Adds the type marker only when the runtime type differs from the expected one.
            if (defaultType != null && !defaultType.Equals (GetType ()))
            {
                context.JsonTextWriter.WritePropertyName ("sdstype");
                context.JsonTextWriter.WriteValue (GetType ().Name);
            }
            WriteToJSONElem (context);
            context.JsonTextWriter.WriteEndObject ();
        }

        protected virtual void WriteToJSONElem (SerializationContext context)
        {
            context.JsonTextWriter.WritePropertyName ("taskTypes");
            context.JsonTextWriter.WriteStartArray ();
            foreach (MCode currentTaskTypes in TaskTypes)
            {
                // Uses the overload without a property name, because array entries are bare
                // objects.
                currentTaskTypes.WriteToJSON (context, typeof(MCode));
            }
            context.JsonTextWriter.WriteEndArray ();
        }

        public virtual void ReadFromJSON (DeserializationContext context)
        {
            // Runs until this object's EndObject token; properties without a matching case are
            // skipped together with their values.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem (context))
                    {
                        // Skip passes over the unknown property's value, including nested arrays,
                        // so the next Read moves on to the following property.
                        context.JsonTextReader.Skip ();
                    }
                }
                context.JsonTextReader.Read ();
            }
        }
        /// <summary>
        /// Sets a Json element its value
        /// </summary>
        protected virtual  bool ReadFromJSONElem (DeserializationContext context)
        {
            switch (context.JsonTextReader.Value.ToString ())
            {
                case "taskTypes":
                    // Reads the taskTypes array into the existing list, with MCode as the expected
                    // entry type.
                    ListTools<MCode>.ReadListInJsonElement (TaskTypes, context, "taskType", typeof(MCode));
                    return true;

                default:
                    return false;
            }
        }
        #endregion
    }
}
