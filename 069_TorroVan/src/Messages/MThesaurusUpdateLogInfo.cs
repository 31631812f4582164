/*
 * Carries one State value-change and eleven lists of change records on top of MLoggingDetail, and
 * moves them between object copies, XML and JSON. Writing goes from WriteToXML or WriteToJSON into
 * the matching Elem method, which lets the base class emit its fields first and then emits labels,
 * descriptions, State and the nine concept, micro thesaurus and concept type lists in a fixed
 * order. Reading goes from ReadFromXML or ReadFromJSON into a loop over child tags or properties,
 * and each name is handed to ReadFromXMLElem or ReadFromJSONElem. Those methods offer the name to
 * the base class first and return false for names nobody claims. The copy constructor builds new
 * list instances that hold the same element references, plus a fresh State built through its
 * runtime type.
 */
using System;
using System.Xml;
using System.Collections.Generic;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
	/// <summary>
	/// Marked [Serializable] for runtime serialization alongside the hand-written XML and JSON
	/// paths; all fields are public and are read and replaced directly by the methods below.
	/// </summary>
	[Serializable]
	public class MThesaurusUpdateLogInfo : MLoggingDetail
	   {
	
	    /// <summary>
	    /// May be null; a null State stays null in copies, and on reading it is replaced by
	    /// whatever ReadCompatibleObject returns for the "state" tag or property.
	    /// </summary>
	    public MValueChangeInfo State;
	
	    /// <summary>
	    /// Serialised under "labels" with each XML item tagged "label"; like every list field here
	    /// it starts as an empty List, so a freshly built object can be written without null
	    /// checks.
	    /// </summary>
	    public IList<MLocalizedValueChangeInfo> Labels = new List<MLocalizedValueChangeInfo>();
	
	    /// <summary>
	    /// Serialised under "descriptions" with each XML item tagged "description", sharing the
	    /// item type of Labels.
	    /// </summary>
	    public IList<MLocalizedValueChangeInfo> Descriptions = new List<MLocalizedValueChangeInfo>();
	
	    /// <summary>
	    /// XML container "createdConcepts" holds "createdConcept" items; the updated and deleted
	    /// concept lists follow the same plural/singular naming.
	    /// </summary>
	    public IList<MThesaurusConceptCreateLogInfo> CreatedConcepts = new List<MThesaurusConceptCreateLogInfo>();
	
	    public IList<MThesaurusConceptUpdateLogInfo> UpdatedConcepts = new List<MThesaurusConceptUpdateLogInfo>();
	
	    public IList<MThesaurusConceptDeleteLogInfo> DeletedConcepts = new List<MThesaurusConceptDeleteLogInfo>();
	
	    /// <summary>
	    /// In XML the container and each item share the tag name "createdMicroThesaurus", so an
	    /// item element sits inside an element of the same name; all three micro thesaurus lists
	    /// follow this pattern.
	    /// </summary>
	    public IList<MMicroThesaurusCreateLogInfo> CreatedMicroThesaurus = new List<MMicroThesaurusCreateLogInfo>();
	
	    public IList<MMicroThesaurusUpdateLogInfo> UpdatedMicroThesaurus = new List<MMicroThesaurusUpdateLogInfo>();
	
	    public IList<MMicroThesaurusDeleteLogInfo> DeletedMicroThesaurus = new List<MMicroThesaurusDeleteLogInfo>();
	
	    /// <summary>
	    /// XML container "createdConceptTypes" holds "createdConceptType" items, and the updated
	    /// and deleted variants follow the same pattern.
	    /// </summary>
	    public IList<MThesaurusConceptTypeCreateLogInfo> CreatedConceptTypes = new List<MThesaurusConceptTypeCreateLogInfo>();
	
	    public IList<MThesaurusConceptTypeUpdateLogInfo> UpdatedConceptTypes = new List<MThesaurusConceptTypeUpdateLogInfo>();
	
	    public IList<MThesaurusConceptTypeDeleteLogInfo> DeletedConceptTypes = new List<MThesaurusConceptTypeDeleteLogInfo>();
	
	        	
	       
	
	        /// <summary>
	        /// Leaves every field at its initializer value: State null and all eleven lists empty,
	        /// since InitializeSpecificFields has no body.
	        /// </summary>
	        public MThesaurusUpdateLogInfo()
	        {
	            InitializeSpecificFields();
	        }
	
	        /// <summary>
	        /// toCopy must be non-null and have non-null lists, because the List constructor
	        /// rejects a null source.
	        /// </summary>
	        public MThesaurusUpdateLogInfo(MThesaurusUpdateLogInfo toCopy): base(toCopy)
	        {
	                        // new List over the source copies element references only: editing an
	                        // item is visible through both objects, while adding or removing items
	                        // in one list leaves the other unchanged.
	                        Labels = new List<MLocalizedValueChangeInfo>(toCopy.Labels);
	            Descriptions = new List<MLocalizedValueChangeInfo>(toCopy.Descriptions);
	                // Uses State's runtime type, so a subclass is copied as that subclass; that
	                // type needs a public constructor accepting the instance, otherwise Activator
	                // throws. For example, if State is a subclass X, the copy is new
	                // X(toCopy.State).
	                State = toCopy.State != null ? (MValueChangeInfo) Activator.CreateInstance(toCopy.State.GetType(), new object[] { toCopy.State }) : null;
	                            CreatedConcepts = new List<MThesaurusConceptCreateLogInfo>(toCopy.CreatedConcepts);
	            UpdatedConcepts = new List<MThesaurusConceptUpdateLogInfo>(toCopy.UpdatedConcepts);
	            DeletedConcepts = new List<MThesaurusConceptDeleteLogInfo>(toCopy.DeletedConcepts);
	            CreatedMicroThesaurus = new List<MMicroThesaurusCreateLogInfo>(toCopy.CreatedMicroThesaurus);
	            UpdatedMicroThesaurus = new List<MMicroThesaurusUpdateLogInfo>(toCopy.UpdatedMicroThesaurus);
	            DeletedMicroThesaurus = new List<MMicroThesaurusDeleteLogInfo>(toCopy.DeletedMicroThesaurus);
	            CreatedConceptTypes = new List<MThesaurusConceptTypeCreateLogInfo>(toCopy.CreatedConceptTypes);
	            UpdatedConceptTypes = new List<MThesaurusConceptTypeUpdateLogInfo>(toCopy.UpdatedConceptTypes);
	            DeletedConceptTypes = new List<MThesaurusConceptTypeDeleteLogInfo>(toCopy.DeletedConceptTypes);
	            	        }
	
	        /// <summary>
	        /// Runs the base reset first, then the class hook, which is empty, so this call does
	        /// not clear State or any list.
	        /// </summary>
	        public override void Initialize()
	        {
	            base.Initialize();
	            InitializeSpecificFields();
	        }
	
	        
	        private void InitializeSpecificFields()
	        {
	        }
	
	                /// <summary>
	                /// Expects the reader on this object's start tag; it returns at once for a
	                /// self-closing tag and otherwise stops on the first node shallower than the
	                /// children.
	                /// </summary>
	                public override void ReadFromXML(DeserializationContext context)
	        {
	            // Children sit exactly one level deeper: if the start tag is at depth 2, depth
	            // becomes 3 and only depth-3 elements are dispatched.
	            int depth = context.XmlTextReader.Depth + 1;
	            // A self-closing element has no children and no end tag, so looping here would
	            // read into whatever follows it.
	            if (context.XmlTextReader.IsEmptyElement)
	                return;
	            while (true)
	            {
	                context.XmlTextReader.Read();
	                // Grandchildren, text, whitespace and a child's end tag at the same depth
	                // match neither branch and are passed over by the next Read; the first
	                // shallower node, normally this element's end tag, ends the loop.
	                if (context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == XmlNodeType.Element)
	                {
	                    // The tag name is pushed for the duration of the handler, so entries
	                    // recorded meanwhile carry it, and it is popped afterwards whether or not
	                    // the tag was recognised.
	                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
	                    // An unrecognised tag only produces a warning; its contents are then
	                    // passed over by the depth check and reading carries on.
	                    if (!this.ReadFromXMLElem(context))
	                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
	                    context.ErrorBag.PopContext();
	                }
	                else if (context.XmlTextReader.Depth < depth)
	                    break;
	            }
	        }
	
	        /// <summary>
	        /// Returns true when the current element's name is handled here or by MLoggingDetail.
	        /// </summary>
	        protected override bool ReadFromXMLElem(DeserializationContext context)
	        {
	
	            // Base fields are tried first, so a tag name claimed by the base class never
	            // reaches the switch below.
	            if (base.ReadFromXMLElem(context))
	                return true;
	
	            // Matching uses the exact, case-sensitive tag name; the order of tags in the input
	            // does not matter.
	            switch (context.XmlTextReader.Name)
	            {
	                case "labels":
	                    // The helper receives the existing Labels instance and the expected item
	                    // tag and type.
	                    ListTools<MLocalizedValueChangeInfo>.ReadListInElement(Labels, context, "label", typeof(MLocalizedValueChangeInfo));
	                    return true;
	                case "descriptions":
	                    ListTools<MLocalizedValueChangeInfo>.ReadListInElement(Descriptions, context, "description", typeof(MLocalizedValueChangeInfo));
	                    return true;
	                case "state":
	                    
	                    {
	                    
	                    // The declared type MValueChangeInfo is passed as the expected type, and
	                    // the result replaces any State already set.
	                    State = (MValueChangeInfo)XMLTools.ReadCompatibleObject(context, typeof(MValueChangeInfo));
	                    
	                    }
	                    
	                    return true;
	                case "createdConcepts":
	                    ListTools<MThesaurusConceptCreateLogInfo>.ReadListInElement(CreatedConcepts, context, "createdConcept", typeof(MThesaurusConceptCreateLogInfo));
	                    return true;
	                case "updatedConcepts":
	                    ListTools<MThesaurusConceptUpdateLogInfo>.ReadListInElement(UpdatedConcepts, context, "updatedConcept", typeof(MThesaurusConceptUpdateLogInfo));
	                    return true;
	                case "deletedConcepts":
	                    ListTools<MThesaurusConceptDeleteLogInfo>.ReadListInElement(DeletedConcepts, context, "deletedConcept", typeof(MThesaurusConceptDeleteLogInfo));
	                    return true;
	                case "createdMicroThesaurus":
	                    // The item tag equals the container tag, matching what WriteToXMLElem
	                    // emits for this list.
	                    ListTools<MMicroThesaurusCreateLogInfo>.ReadListInElement(CreatedMicroThesaurus, context, "createdMicroThesaurus", typeof(MMicroThesaurusCreateLogInfo));
	                    return true;
	                case "updatedMicroThesaurus":
	                    ListTools<MMicroThesaurusUpdateLogInfo>.ReadListInElement(UpdatedMicroThesaurus, context, "updatedMicroThesaurus", typeof(MMicroThesaurusUpdateLogInfo));
	                    return true;
	                case "deletedMicroThesaurus":
	                    ListTools<MMicroThesaurusDeleteLogInfo>.ReadListInElement(DeletedMicroThesaurus, context, "deletedMicroThesaurus", typeof(MMicroThesaurusDeleteLogInfo));
	                    return true;
	                case "createdConceptTypes":
	                    ListTools<MThesaurusConceptTypeCreateLogInfo>.ReadListInElement(CreatedConceptTypes, context, "createdConceptType", typeof(MThesaurusConceptTypeCreateLogInfo));
	                    return true;
	                case "updatedConceptTypes":
	                    ListTools<MThesaurusConceptTypeUpdateLogInfo>.ReadListInElement(UpdatedConceptTypes, context, "updatedConceptType", typeof(MThesaurusConceptTypeUpdateLogInfo));
	                    return true;
	                case "deletedConceptTypes":
	                    ListTools<MThesaurusConceptTypeDeleteLogInfo>.ReadListInElement(DeletedConceptTypes, context, "deletedConceptType", typeof(MThesaurusConceptTypeDeleteLogInfo));
	                    return true;
	            }
	            // Names not matched here make ReadFromXML record an "Unknown tag read" warning.
	            return false;
	        }
	
	                /// <summary>
	                /// Opens the element under rootTagOverride when given, otherwise under the
	                /// class name, writes all fields inside it, then closes it.
	                /// </summary>
	                public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		        {
		            if (rootTagOverride != null)
		                context.XmlTextWriter.WriteStartElement(rootTagOverride);
		            else
		                context.XmlTextWriter.WriteStartElement("MThesaurusUpdateLogInfo");
		
		            // sdstype carries the concrete class name only when the caller's expected type
		            // differs. A subclass written where MThesaurusUpdateLogInfo is expected gets
		            // sdstype set to the subclass name, and a null defaultType writes no
		            // attribute.
		            if (defaultType != null && (!defaultType.Equals(GetType())))
		                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
		
		            WriteToXMLElem(context);
		            context.XmlTextWriter.WriteEndElement();
		        }
		
		        /// <summary>
		        /// Writes base fields, then labels, descriptions, state and the nine remaining
		        /// lists; the reader dispatches by name, so it does not depend on this order.
		        /// </summary>
		        protected override void WriteToXMLElem(SerializationContext context)
		        {
		            base.WriteToXMLElem(context);
		                        // Each list becomes a container element even when empty, so an
		                        // object with no labels still writes an empty labels element.
		                        context.XmlTextWriter.WriteStartElement("labels");
		            // Each item is written under its item tag, with the list's declared item type
		            // passed as defaultType.
		            foreach (MLocalizedValueChangeInfo elem in Labels)
		                elem.WriteToXML(context, "label", typeof(MLocalizedValueChangeInfo));
		
		            context.XmlTextWriter.WriteEndElement();
		
		            context.XmlTextWriter.WriteStartElement("descriptions");
		            foreach (MLocalizedValueChangeInfo elem in Descriptions)
		                elem.WriteToXML(context, "description", typeof(MLocalizedValueChangeInfo));
		
		            context.XmlTextWriter.WriteEndElement();
		
		                // write for a message type 
		                XMLTools.WriteMessageInElement(State, context, "state", typeof(MValueChangeInfo));
		    	
		            // State has already been written by the helper call above, between
		            // descriptions and this first concept list.
		            context.XmlTextWriter.WriteStartElement("createdConcepts");
		            foreach (MThesaurusConceptCreateLogInfo elem in CreatedConcepts)
		                elem.WriteToXML(context, "createdConcept", typeof(MThesaurusConceptCreateLogInfo));
		
		            context.XmlTextWriter.WriteEndElement();
		
		            context.XmlTextWriter.WriteStartElement("updatedConcepts");
		            foreach (MThesaurusConceptUpdateLogInfo elem in UpdatedConcepts)
		                elem.WriteToXML(context, "updatedConcept", typeof(MThesaurusConceptUpdateLogInfo));
		
		            context.XmlTextWriter.WriteEndElement();
		
		            context.XmlTextWriter.WriteStartElement("deletedConcepts");
		            foreach (MThesaurusConceptDeleteLogInfo elem in DeletedConcepts)
		                elem.WriteToXML(context, "deletedConcept", typeof(MThesaurusConceptDeleteLogInfo));
		
		            context.XmlTextWriter.WriteEndElement();
		
		            // Micro thesaurus items reuse the container name as their item tag, as
		            // ReadFromXMLElem expects.
		            context.XmlTextWriter.WriteStartElement("createdMicroThesaurus");
		            foreach (MMicroThesaurusCreateLogInfo elem in CreatedMicroThesaurus)
		                elem.WriteToXML(context, "createdMicroThesaurus", typeof(MMicroThesaurusCreateLogInfo));
		
		            context.XmlTextWriter.WriteEndElement();
		
		            context.XmlTextWriter.WriteStartElement("updatedMicroThesaurus");
		            foreach (MMicroThesaurusUpdateLogInfo elem in UpdatedMicroThesaurus)
		                elem.WriteToXML(context, "updatedMicroThesaurus", typeof(MMicroThesaurusUpdateLogInfo));
		
		            context.XmlTextWriter.WriteEndElement();
		
		            context.XmlTextWriter.WriteStartElement("deletedMicroThesaurus");
		            foreach (MMicroThesaurusDeleteLogInfo elem in DeletedMicroThesaurus)
		                elem.WriteToXML(context, "deletedMicroThesaurus", typeof(MMicroThesaurusDeleteLogInfo));
		
		            context.XmlTextWriter.WriteEndElement();
		
		            context.XmlTextWriter.WriteStartElement("createdConceptTypes");
		            foreach (MThesaurusConceptTypeCreateLogInfo elem in CreatedConceptTypes)
		                elem.WriteToXML(context, "createdConceptType", typeof(MThesaurusConceptTypeCreateLogInfo));
		
		            context.XmlTextWriter.WriteEndElement();
		
		            context.XmlTextWriter.WriteStartElement("updatedConceptTypes");
		            foreach (MThesaurusConceptTypeUpdateLogInfo elem in UpdatedConceptTypes)
		                elem.WriteToXML(context, "updatedConceptType", typeof(MThesaurusConceptTypeUpdateLogInfo));
		
		            context.XmlTextWriter.WriteEndElement();
		
		            context.XmlTextWriter.WriteStartElement("deletedConceptTypes");
		            foreach (MThesaurusConceptTypeDeleteLogInfo elem in DeletedConceptTypes)
		                elem.WriteToXML(context, "deletedConceptType", typeof(MThesaurusConceptTypeDeleteLogInfo));
		
		            // Closes deletedConceptTypes, the last child written for this object.
		            context.XmlTextWriter.WriteEndElement();
		        }
		
	        #region JSON Tools
	
	                        /// <summary>
	                        /// Writes this object as an unnamed JSON object, the form
	                        /// WriteToJSONElem uses for array items.
	                        /// </summary>
	                        public override void WriteToJSON(SerializationContext context, Type defaultType)
		        {
		            context.JsonTextWriter.WriteStartObject();
		            // When the runtime type differs from defaultType, sdstype is written as the
		            // first property so a reader meets it before the fields.
		            if (defaultType != null && (!defaultType.Equals(GetType())))
		            {
		                context.JsonTextWriter.WritePropertyName("sdstype");
		                context.JsonTextWriter.WriteValue(GetType().Name);
		            }
		            WriteToJSONElem(context);
		            context.JsonTextWriter.WriteEndObject();
		        }
		        /// <summary>
		        /// Writes a named property whose value is this object; the JSON writer must be
		        /// inside an enclosing object, where a property name is allowed.
		        /// </summary>
		        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		        {			
		            if (rootTagOverride != null)
		                context.JsonTextWriter.WritePropertyName(rootTagOverride);
		            else
		                context.JsonTextWriter.WritePropertyName("MThesaurusUpdateLogInfo");
		
		            context.JsonTextWriter.WriteStartObject();
		            if (defaultType != null && (!defaultType.Equals(GetType())))
		            {
		                context.JsonTextWriter.WritePropertyName("sdstype");
		                context.JsonTextWriter.WriteValue(GetType().Name);
		            }
		            WriteToJSONElem(context);
		            context.JsonTextWriter.WriteEndObject();
		        }
		
		        /// <summary>
		        /// Property order mirrors the XML: base fields, labels, descriptions, state, then
		        /// the nine concept, micro thesaurus and concept type arrays, and empty lists
		        /// become [].
		        /// </summary>
		        protected override void WriteToJSONElem(SerializationContext context)
		        {
		            base.WriteToJSONElem(context); 
		                        context.JsonTextWriter.WritePropertyName("labels");
		            context.JsonTextWriter.WriteStartArray();
		            
		            // Array items are bare objects written by the unnamed overload, so the XML
		            // item names such as "label" do not appear in the JSON.
		            foreach (MLocalizedValueChangeInfo elem in Labels)
		                elem.WriteToJSON(context, typeof(MLocalizedValueChangeInfo));
		
		            context.JsonTextWriter.WriteEndArray();
		
		            context.JsonTextWriter.WritePropertyName("descriptions");
		            context.JsonTextWriter.WriteStartArray();
		            
		            foreach (MLocalizedValueChangeInfo elem in Descriptions)
		                elem.WriteToJSON(context, typeof(MLocalizedValueChangeInfo));
		
		            context.JsonTextWriter.WriteEndArray();
		
		                // Json write for a message type 
		                JSONTools.WriteMessageInElement(State, context, "state", typeof(MValueChangeInfo));
		    	
		            context.JsonTextWriter.WritePropertyName("createdConcepts");
		            context.JsonTextWriter.WriteStartArray();
		            
		            foreach (MThesaurusConceptCreateLogInfo elem in CreatedConcepts)
		                elem.WriteToJSON(context, typeof(MThesaurusConceptCreateLogInfo));
		
		            context.JsonTextWriter.WriteEndArray();
		
		            context.JsonTextWriter.WritePropertyName("updatedConcepts");
		            context.JsonTextWriter.WriteStartArray();
		            
		            foreach (MThesaurusConceptUpdateLogInfo elem in UpdatedConcepts)
		                elem.WriteToJSON(context, typeof(MThesaurusConceptUpdateLogInfo));
		
		            context.JsonTextWriter.WriteEndArray();
		
		            context.JsonTextWriter.WritePropertyName("deletedConcepts");
		            context.JsonTextWriter.WriteStartArray();
		            
		            foreach (MThesaurusConceptDeleteLogInfo elem in DeletedConcepts)
		                elem.WriteToJSON(context, typeof(MThesaurusConceptDeleteLogInfo));
		
		            context.JsonTextWriter.WriteEndArray();
		
		            context.JsonTextWriter.WritePropertyName("createdMicroThesaurus");
		            context.JsonTextWriter.WriteStartArray();
		            
		            foreach (MMicroThesaurusCreateLogInfo elem in CreatedMicroThesaurus)
		                elem.WriteToJSON(context, typeof(MMicroThesaurusCreateLogInfo));
		
		            context.JsonTextWriter.WriteEndArray();
		
		            context.JsonTextWriter.WritePropertyName("updatedMicroThesaurus");
		            context.JsonTextWriter.WriteStartArray();
		            
		            foreach (MMicroThesaurusUpdateLogInfo elem in UpdatedMicroThesaurus)
		                elem.WriteToJSON(context, typeof(MMicroThesaurusUpdateLogInfo));
		
		            context.JsonTextWriter.WriteEndArray();
		
		            context.JsonTextWriter.WritePropertyName("deletedMicroThesaurus");
		            context.JsonTextWriter.WriteStartArray();
		            
		            foreach (MMicroThesaurusDeleteLogInfo elem in DeletedMicroThesaurus)
		                elem.WriteToJSON(context, typeof(MMicroThesaurusDeleteLogInfo));
		
		            context.JsonTextWriter.WriteEndArray();
		
		            context.JsonTextWriter.WritePropertyName("createdConceptTypes");
		            context.JsonTextWriter.WriteStartArray();
		            
		            foreach (MThesaurusConceptTypeCreateLogInfo elem in CreatedConceptTypes)
		                elem.WriteToJSON(context, typeof(MThesaurusConceptTypeCreateLogInfo));
		
		            context.JsonTextWriter.WriteEndArray();
		
		            context.JsonTextWriter.WritePropertyName("updatedConceptTypes");
		            context.JsonTextWriter.WriteStartArray();
		            
		            foreach (MThesaurusConceptTypeUpdateLogInfo elem in UpdatedConceptTypes)
		                elem.WriteToJSON(context, typeof(MThesaurusConceptTypeUpdateLogInfo));
		
		            context.JsonTextWriter.WriteEndArray();
		
		            context.JsonTextWriter.WritePropertyName("deletedConceptTypes");
		            context.JsonTextWriter.WriteStartArray();
		            
		            foreach (MThesaurusConceptTypeDeleteLogInfo elem in DeletedConceptTypes)
		                elem.WriteToJSON(context, typeof(MThesaurusConceptTypeDeleteLogInfo));
		
		            context.JsonTextWriter.WriteEndArray();
		        }
		
		        /// <summary>
		        /// Walks the tokens of one object until its EndObject and leaves the reader on that
		        /// token; starting on StartObject is harmless because only PropertyName tokens are
		        /// dispatched.
		        /// </summary>
		        public override void ReadFromJSON(DeserializationContext context)
		        {
		            while(context.JsonTextReader.TokenType != JsonToken.EndObject)
		            {
		                // For an unclaimed property, Skip on a PropertyName token moves past its
		                // whole value, including nested objects or arrays, so their inner
		                // properties are not taken for this object's own.
		                if (context.JsonTextReader.TokenType == JsonToken.PropertyName 
		                    && (!this.ReadFromJSONElem(context)))
		                    context.JsonTextReader.Skip();
		
		                // Runs after every property, handled or not, so a handler must leave the
		                // reader on the last token of the value it consumed; otherwise the
		                // following token is missed or misread.
		                context.JsonTextReader.Read();
		            }
		        }
		
		
		        /// <summary>
		        /// Value holds the property name here, because ReadFromJSON calls this method only
		        /// on PropertyName tokens.
		        /// </summary>
		        protected override bool ReadFromJSONElem(DeserializationContext context)
		        {
		            // Base properties are tried first, as in the XML reader.
		            if (base.ReadFromJSONElem(context))
		                return true;
		            
		            switch (context.JsonTextReader.Value.ToString())
		            {
		                case "labels":
		                    // The list helper is handed the reader while it is still on the
		                    // property name; the item name is passed even though the JSON arrays
		                    // carry no item names.
		                    ListTools<MLocalizedValueChangeInfo>.ReadListInJsonElement(Labels, context, "label", typeof(MLocalizedValueChangeInfo));
		                    return true;
		                case "descriptions":
		                    ListTools<MLocalizedValueChangeInfo>.ReadListInJsonElement(Descriptions, context, "description", typeof(MLocalizedValueChangeInfo));
		                    return true;
		                case "state":
		                    
		                    // Unlike the list cases, state is read only after stepping from the
		                    // property name onto its value token.
		                    context.JsonTextReader.Read();
		                    {
		                    
		                    State = (MValueChangeInfo)JSONTools.ReadCompatibleObject(context, typeof(MValueChangeInfo));
		                    
		                    }
		                    
		                    return true;
		                case "createdConcepts":
		                    ListTools<MThesaurusConceptCreateLogInfo>.ReadListInJsonElement(CreatedConcepts, context, "createdConcept", typeof(MThesaurusConceptCreateLogInfo));
		                    return true;
		                case "updatedConcepts":
		                    ListTools<MThesaurusConceptUpdateLogInfo>.ReadListInJsonElement(UpdatedConcepts, context, "updatedConcept", typeof(MThesaurusConceptUpdateLogInfo));
		                    return true;
		                case "deletedConcepts":
		                    ListTools<MThesaurusConceptDeleteLogInfo>.ReadListInJsonElement(DeletedConcepts, context, "deletedConcept", typeof(MThesaurusConceptDeleteLogInfo));
		                    return true;
		                case "createdMicroThesaurus":
		                    ListTools<MMicroThesaurusCreateLogInfo>.ReadListInJsonElement(CreatedMicroThesaurus, context, "createdMicroThesaurus", typeof(MMicroThesaurusCreateLogInfo));
		                    return true;
		                case "updatedMicroThesaurus":
		                    ListTools<MMicroThesaurusUpdateLogInfo>.ReadListInJsonElement(UpdatedMicroThesaurus, context, "updatedMicroThesaurus", typeof(MMicroThesaurusUpdateLogInfo));
		                    return true;
		                case "deletedMicroThesaurus":
		                    ListTools<MMicroThesaurusDeleteLogInfo>.ReadListInJsonElement(DeletedMicroThesaurus, context, "deletedMicroThesaurus", typeof(MMicroThesaurusDeleteLogInfo));
		                    return true;
		                case "createdConceptTypes":
		                    ListTools<MThesaurusConceptTypeCreateLogInfo>.ReadListInJsonElement(CreatedConceptTypes, context, "createdConceptType", typeof(MThesaurusConceptTypeCreateLogInfo));
		                    return true;
		                case "updatedConceptTypes":
		                    ListTools<MThesaurusConceptTypeUpdateLogInfo>.ReadListInJsonElement(UpdatedConceptTypes, context, "updatedConceptType", typeof(MThesaurusConceptTypeUpdateLogInfo));
		                    return true;
		                case "deletedConceptTypes":
		                    ListTools<MThesaurusConceptTypeDeleteLogInfo>.ReadListInJsonElement(DeletedConceptTypes, context, "deletedConceptType", typeof(MThesaurusConceptTypeDeleteLogInfo));
		                    return true;
		            }
		            // Returning false makes ReadFromJSON skip the property together with its
		            // value.
		            return false;
		        }
		
	        #endregion
	    }
}
