/*
 * Groups three optional nested messages (a filter, a verification and a transfer part) and
 * serializes them to and from XML and JSON. Each nested part is read and written through the
 * tools' compatible-object and message helpers, with the field's declared type passed along.
 * Public entry points handle the enclosing element or object and then call protected virtual *Elem
 * methods. That lets a subclass such as MChunkCreateData append its own fields after these three.
 * Unknown XML children log a warning in the ErrorBag, while unknown JSON properties are skipped.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
    [Serializable]
    public class MChunkData : IMessage
    {
        //------------------------------------------------------------------
        //----- Members
        //------------------------------------------------------------------
        public MChunkFilter Filter;
        /// <summary>
        /// Each part may be null. The copy constructor, writers and readers all handle a missing
        /// part field by field.
        /// </summary>
        public MChunkVerification Verification;
        public MChunkTransfer Transfer;


        //------------------------------------------------------------------
        //----- Constructors
        //------------------------------------------------------------------
        public MChunkData()
        {
            InitializeSpecificFields();
        }

        public MChunkData(MChunkData toCopy)
        {
            // Deep-copies each part by invoking a one-argument constructor on its runtime type
            // with the original, so a subclass instance stays the same subclass in the copy. That
            // constructor must exist, or Activator.CreateInstance throws.
            Filter  = (toCopy.Filter == null) ? null : (MChunkFilter) Activator.CreateInstance(toCopy.Filter.GetType(), new object[]{toCopy.Filter});
            Verification  = (toCopy.Verification == null) ? null : (MChunkVerification) Activator.CreateInstance(toCopy.Verification.GetType(), new object[]{toCopy.Verification});
            Transfer  = (toCopy.Transfer == null) ? null : (MChunkTransfer) Activator.CreateInstance(toCopy.Transfer.GetType(), new object[]{toCopy.Transfer});
        }


        //------------------------------------------------------------------
        //----- Methods
        //------------------------------------------------------------------
        virtual public void Initialize()
        {
            InitializeSpecificFields();
        }

        void InitializeSpecificFields()
        {
        }


        /// <summary>
        /// The depth of the start element plus one gives the child level. Only elements at exactly
        /// that level are dispatched, and the loop returns when the depth falls below it, which
        /// happens at this object's end tag.
        /// </summary>
        virtual public void ReadFromXML(DeserializationContext context)
        {
            //--- Setup XML reader and position it.
            System.Xml.XmlTextReader xmlReader = context.XmlTextReader;
            //--- Loop to read all child elements.  Break out when finished.
            int mStartDepth = xmlReader.Depth+1;
            // A self-closing element has no children or end tag, so reading on would consume nodes
            // that belong to the parent.
            if (xmlReader.IsEmptyElement)
                return; // nothing to do.
            for(;;)
            {
                xmlReader.Read();
                if ((xmlReader.Depth == mStartDepth)
                 && (xmlReader.NodeType == XmlNodeType.Element))
                {
                    context.ErrorBag.PushContext(xmlReader.Name);

                    if (! ReadFromXMLElem(context))
                    {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (xmlReader.Depth < mStartDepth)
                {
                    //--- We're done reading this object, return.
                    return;
                }
            }
        }


        /// <summary>
        /// Returning false tells ReadFromXML to record an unknown-tag warning, and it lets an
        /// override try its own names after these.
        /// </summary>
        virtual protected bool ReadFromXMLElem(DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
                case "filter":
                    // The cast throws InvalidCastException if the object returned is not an
                    // MChunkFilter; a subclass instance passes the cast.
                    Filter = (MChunkFilter) XMLTools.ReadCompatibleObject(context,typeof(MChunkFilter));
                    return true;
                case "verification":
                    Verification = (MChunkVerification) XMLTools.ReadCompatibleObject(context,typeof(MChunkVerification));
                    return true;
                case "transfer":
                    Transfer = (MChunkTransfer) XMLTools.ReadCompatibleObject(context,typeof(MChunkTransfer));
                    return true;
            }
            return false;
        }


        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            //--- Check if this (or subclass) should output its own start tag
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MChunkData");
            }

            // Check if default type on containing element is not this.
            if ((defaultType!=null) && (! defaultType.Equals(GetType())))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }


        virtual protected void WriteToXMLElem(SerializationContext context)
        {
            // The field's declared type is passed to each nested write as the expected type for
            // that element.
            XMLTools.WriteMessageInElement(Filter,context, "filter", typeof(MChunkFilter));
            XMLTools.WriteMessageInElement(Verification,context, "verification", typeof(MChunkVerification));
            XMLTools.WriteMessageInElement(Transfer,context, "transfer", typeof(MChunkTransfer));
        }


        /// <summary>
        /// Writes an unnamed object, which is valid only where the JSON writer accepts a bare
        /// value.
        /// </summary>
        virtual public void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            // Check if default type on containing element is not this.
            if ((defaultType!=null) && (! defaultType.Equals(GetType())))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// The property name comes first, so this overload requires an open enclosing object.
        /// </summary>
        virtual public void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            //--- Check if this (or subclass) should output its own start tag
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MChunkData");
            }

            // Check if default type on containing element is not this.
            context.JsonTextWriter.WriteStartObject();

            if ((defaultType!=null) && (! defaultType.Equals(GetType())))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }


        virtual protected void WriteToJSONElem(SerializationContext context)
        {
            JSONTools.WriteMessageInElement(Filter,context, "filter", typeof(MChunkFilter));
            JSONTools.WriteMessageInElement(Verification,context, "verification", typeof(MChunkVerification));
            JSONTools.WriteMessageInElement(Transfer,context, "transfer", typeof(MChunkTransfer));
        }

        /// <summary>
        /// Loops until the first EndObject. Nested parts must be read completely by
        /// ReadFromJSONElem, or their closing token would end this object early.
        /// </summary>
        virtual public void ReadFromJSON(DeserializationContext context)
        {
            while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
                {
                    if (! ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
            }
            return;
        }


        virtual protected bool ReadFromJSONElem(DeserializationContext context)
        {
            switch (context.JsonTextReader.Value.ToString())
            {
                case "filter":
                    // Moves from the property name onto the nested value before
                    // ReadCompatibleObject reads it.
                    context.JsonTextReader.Read();
                    Filter = (MChunkFilter) JSONTools.ReadCompatibleObject(context,typeof(MChunkFilter));
                    return true;
                case "verification":
                    context.JsonTextReader.Read();
                    Verification = (MChunkVerification) JSONTools.ReadCompatibleObject(context,typeof(MChunkVerification));
                    return true;
                case "transfer":
                    context.JsonTextReader.Read();
                    Transfer = (MChunkTransfer) JSONTools.ReadCompatibleObject(context,typeof(MChunkTransfer));
                    return true;
            }
            return false;
        }
    }
}
