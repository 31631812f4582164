/*
 * Carries text filters on code, relative script path, label and description, a list of codes to
 * exclude, and the names of the columns results can be sorted by, on top of the search fields
 * inherited from MSearchCriteria. The outer read and write methods open the element or object and
 * hand each child to the Elem methods. The Elem methods give the base class the first chance at
 * each child, then match the filter names here. Strings go through the XMLTools and JSONTools
 * helpers, and the exclusion list goes through ListTools when reading and through each MCode's own
 * writer when writing.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
    [Serializable]
    public class MLifeCycleSearchCriteria : MSearchCriteria
    {
        public string CodeContaining;
        /// <summary>
        /// Starts empty rather than null, so writing emits an empty "excludedCodes" wrapper and
        /// reading has a list to pass to ListTools.
        /// </summary>
        public IList<MCode> ExcludedCodes = new List<MCode>();
        public string RelativeScriptPathContaining;
        public string LabelContaining;
        public string DescriptionContaining;

        /// <summary>
        /// These constants name the columns a search can be ordered by.
        /// </summary>
        public const string SORTING_SORTCOLUMN_CODE = "CODE";
        public const string SORTING_SORTCOLUMN_LABEL = "LABEL";
        public const string SORTING_SORTCOLUMN_DESCRIPTION = "DESCRIPTION";
        /// <summary>
        /// Repeats the three constant values in the same order, so adding a sort column means
        /// adding both a constant and an entry here. As an instance field, each object gets its own
        /// array.
        /// </summary>
        public string[] ALL_SORTING_SORTCOLUMN = new string[3]
        {
            "CODE",
            "LABEL",
            "DESCRIPTION"
        };

        public MLifeCycleSearchCriteria()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Strings are immutable, so sharing them is enough. The exclusion list is a new list, so
        /// adding or removing codes in the copy leaves the source alone, but the MCode objects
        /// themselves are shared.
        /// </summary>
        public MLifeCycleSearchCriteria(MLifeCycleSearchCriteria toCopy)
            : base((MSearchCriteria)toCopy)
        {
            this.CodeContaining = toCopy.CodeContaining;
            this.ExcludedCodes = new List<MCode>(toCopy.ExcludedCodes);
            this.RelativeScriptPathContaining = toCopy.RelativeScriptPathContaining;
            this.LabelContaining = toCopy.LabelContaining;
            this.DescriptionContaining = toCopy.DescriptionContaining;
        }

        public override void Initialize()
        {
            base.Initialize();
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
            
        }

        public override void ReadFromXML(DeserializationContext context)
        {
            // The reader is on this object's start element, and its direct children are one level
            // deeper. For example, with the element at depth 1, filters at depth 2 are read, and
            // the next node back at depth 1 or less ends the loop.
            int encapsulatingDepth = context.XmlTextReader.Depth + 1;

            // A self-closing element holds no filters and has no end tag to stop the loop, so the
            // method returns straight away.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }
            
            while (true)
            {
                context.XmlTextReader.Read();
                // Only direct child elements are dispatched; deeper nodes under an unknown tag,
                // text and comments are passed over without effect.
                if (context.XmlTextReader.Depth == encapsulatingDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // Scopes any warning recorded while this child is read to the child's tag
                    // name; the matching pop keeps the context stack balanced.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (ReadFromXMLElem(context) == false)
                    {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < encapsulatingDepth)
                {
                    break;
                }
            }
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // Inherited search fields are matched first, so a base tag with the same name as one
            // of these filters would go to the base class.
            if (base.ReadFromXMLElem(context) == true)
            {
                return true;
            }

            string localName =  context.XmlTextReader.Name;

            {
                if (localName == "codeContaining")
                {
                    this.CodeContaining = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                }

                if (localName == "excludedCodes")
                {
                    // The wrapper's items use the tag "code", which must match what WriteToXMLElem
                    // writes for each excluded code.
                    ListTools<MCode>.ReadListInElement(this.ExcludedCodes, context, "code", typeof(MCode));
                    return true;
                }

                if (localName == "relativeScriptPathContaining")
                {
                    this.RelativeScriptPathContaining = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                }

                if (localName == "labelContaining")
                {
                    this.LabelContaining = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                }

                if (localName == "descriptionContaining")
                {
                    this.DescriptionContaining = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                }
            }

            return false;
        }

        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MLifeCycleSearchCriteria");
            }

            // "sdstype" records the runtime type when it differs from the expected one, for
            // example when a subclass is written where MLifeCycleSearchCriteria was declared. A
            // null defaultType never produces the attribute.
            if (defaultType != null && defaultType.Equals(this.GetType()) == false)
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);

            // Base fields are written first, then the filters in this order. Reading matches by
            // name, so the order only shapes the output.
            XMLTools.WriteOptionalStringInElement(this.CodeContaining, context, "codeContaining");
            context.XmlTextWriter.WriteStartElement("excludedCodes");
            // Each code is called directly, so the list must not contain null entries.
            foreach (MCode child in this.ExcludedCodes)
            {
                child.WriteToXML(context, "code", typeof(MCode));
            }
            context.XmlTextWriter.WriteEndElement();
            XMLTools.WriteOptionalStringInElement(this.RelativeScriptPathContaining, context, "relativeScriptPathContaining");
            XMLTools.WriteOptionalStringInElement(this.LabelContaining, context, "labelContaining");
            XMLTools.WriteOptionalStringInElement(this.DescriptionContaining, context, "descriptionContaining");
        }

        /// <summary>
        /// Writes an unnamed object, for places such as array items where no property name comes
        /// first.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();

            if (defaultType != null && defaultType.Equals(this.GetType()) == false)
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }

            WriteToJSONElem(context);
            
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Writes the criteria as a named member of an enclosing object, named after the class
        /// unless an override is supplied.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MLifeCycleSearchCriteria");
            }

            context.JsonTextWriter.WriteStartObject();
                
            if (defaultType != null && defaultType.Equals(this.GetType()) == false)
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }

            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();

        }

        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);

            JSONTools.WriteOptionalStringInElement(this.CodeContaining, context, "codeContaining");
            // The exclusion list becomes a JSON array of code objects, each written without a name
            // as array items must be.
            context.JsonTextWriter.WritePropertyName("excludedCodes");
            context.JsonTextWriter.WriteStartArray();
            foreach (MCode child in this.ExcludedCodes)
            {
                child.WriteToJSON(context, typeof(MCode));
            }
            context.JsonTextWriter.WriteEndArray();
            JSONTools.WriteOptionalStringInElement(this.RelativeScriptPathContaining, context, "relativeScriptPathContaining");
            JSONTools.WriteOptionalStringInElement(this.LabelContaining, context, "labelContaining");
            JSONTools.WriteOptionalStringInElement(this.DescriptionContaining, context, "descriptionContaining");

        }

        public override void ReadFromJSON(DeserializationContext context)
        {
            // Runs until this object's closing brace. A property neither this class nor its base
            // knows is skipped with its whole value, so the following Read reaches the next
            // property name.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (this.ReadFromJSONElem(context) == false)
                    {
                        context.JsonTextReader.Skip();
                    }
                }

                context.JsonTextReader.Read();
            }

        }

        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context) == true)
            {
                return true;
            }

            // On a PropertyName token the reader's Value holds the property's name, which is
            // compared against the filter names below.
            string localName =  context.JsonTextReader.Value.ToString();

            {
                if (localName == "codeContaining")
                {
                    this.CodeContaining = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                }

                if (localName == "excludedCodes")
                {
                    ListTools<MCode>.ReadListInJsonElement(this.ExcludedCodes, context, "code", typeof(MCode));
                    return true;
                }

                if (localName == "relativeScriptPathContaining")
                {
                    this.RelativeScriptPathContaining = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                }

                if (localName == "labelContaining")
                {
                    this.LabelContaining = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                }

                if (localName == "descriptionContaining")
                {
                    this.DescriptionContaining = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                }
            }

            return false;
        }
    }
}
