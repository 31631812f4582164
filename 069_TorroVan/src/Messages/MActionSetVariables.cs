/*
 * Describes an action that carries an ordered list of MActionAssignment entries and moves it to
 * and from XML and JSON on top of the base MAction fields. The entry methods handle the element or
 * object shell and the sdstype marker. The Elem methods handle the single assignments list, and
 * the base class always goes first. Each assignment writes itself through its own WriteToXML or
 * WriteToJSON, and reading fills the existing list through ListTools.
 */
using System;
using System.Collections.Generic;
using System.Dynamic;
using System.Xml;
using ZalmeZa.Tools;
using TorroVan.LowLevel;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
    [Serializable]
    public class MActionSetVariables : MAction
    {
        #region Public fields
        public IList<MActionAssignment> Assignments = new List<MActionAssignment>();
        #endregion

        #region Constructors
        public MActionSetVariables() : base()
        {
            this.InitializeSpecificFields();
        }
        /// <summary>
        /// The copy owns a new list but shares the MActionAssignment objects with the original.
        /// Editing an assignment shows in both objects, while adding or removing one does not.
        /// </summary>
        public MActionSetVariables(MActionSetVariables toCopy) : base(toCopy)
        {
            Assignments = new List<MActionAssignment>(toCopy.Assignments);

        }
        #endregion

        #region Initializations
        public override void Initialize()
        {
            base.Initialize();
            this.InitializeSpecificFields();
        }
        /// <summary>
        /// Assigns nothing, so a new instance's only own state is the empty list from the field
        /// initializer.
        /// </summary>
        private void InitializeSpecificFields()
        {
        }
        #endregion Initializations

        #region De/serialization XML

        /// <summary>
        /// Child elements of this object are the ones at startDepth. The loop stops at the first
        /// node shallower than that, the closing tag of this element, and leaves the reader there
        /// for the caller.
        /// </summary>
        public override void ReadFromXML(DeserializationContext context)
        {
            int startDepth = context.XmlTextReader.Depth + 1;

            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }

            while (true)
            {
                context.XmlTextReader.Read();

                //If depth is the same, then next element
                if (context.XmlTextReader.Depth == startDepth &&
                    context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);

                    if (!this.ReadFromXMLElem(context))
                    {
                        // The warning is logged under the unknown tag's name, pushed just above,
                        // and reading continues past that element.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }

                    context.ErrorBag.PopContext();
                }
                //If depth decrease, then it is done
                else if (context.XmlTextReader.Depth < startDepth)
                {
                    break;
                }
            }
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            if (base.ReadFromXMLElem(context))
            {
                return true;
            }

            switch (context.XmlTextReader.Name)
            {
                // The item tag "assignment" matches the name WriteToXMLElem gives each entry; both
                // sides must change together.
                case "assignments":
                    ListTools<MActionAssignment>.ReadListInElement(Assignments, context, "assignment", typeof(MActionAssignment));
                    return true;
            }

            return false;
        }

        public override void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MActionSetVariables");
            }

            // The runtime type is recorded only when it differs from what the container declared.
            // A plain MActionSetVariables in a field declared as MActionSetVariables therefore
            // carries no sdstype.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }

            this.WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }
        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);
            // An empty Assignments list still writes an empty assignments element.
            context.XmlTextWriter.WriteStartElement("assignments");
            foreach (MActionAssignment msg in Assignments)
            {
                msg.WriteToXML(context, "assignment", typeof(MActionAssignment));
            }
            context.XmlTextWriter.WriteEndElement();
        }
        #endregion

        #region De/serialization JSON

        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Writes a named property holding this object, using the class name unless the container
        /// supplies its own.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MActionSetVariables");
            }
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType()))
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
            context.JsonTextWriter.WritePropertyName("assignments");
            context.JsonTextWriter.WriteStartArray();
            foreach (MActionAssignment msg in Assignments)
            {
                msg.WriteToJSON(context, typeof(MActionAssignment));
            }
            context.JsonTextWriter.WriteEndArray();
        }

        /// <summary>
        /// Stops at this object's EndObject. Each unknown property is skipped along with its value,
        /// so the Read at the end of the loop lands on the next property or on the closing token.
        /// </summary>
        public override void ReadFromJSON(DeserializationContext context)
        {
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (!this.ReadFromJSONElem(context))
                    {
                        context.JsonTextReader.Skip();
                    }
                }
                context.JsonTextReader.Read();
            }
        }

        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context))
            {
                return true;
            }

            // After the base class declines, assignments is the only name this class accepts. Any
            // other name returns false so ReadFromJSON skips it.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "assignments":
                    ListTools<MActionAssignment>.ReadListInJsonElement(Assignments, context, "assignment", typeof(MActionAssignment));
                    return true;
            }

            return false;
        }
        #endregion
    }
}
