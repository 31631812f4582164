/*
 * Holds the ordered groups of one form and converts them to and from XML and JSON after the base
 * class's own members. It also addresses values on two levels: a group by code name and zero-based
 * occurrence, then a field inside it by name and occurrence. FindGroup locates or appends groups
 * the same way MWFFieldGroup.FindField does for fields, and the form-level setters and getters
 * chain the two lookups. The removal helpers either rebuild the Groups list or edit a group's
 * Fields list in place.
 */
namespace TorroVan.Messages
{
	using System;
	using System.Collections.Generic;
	using System.Xml;
	using System.Security.Cryptography.X509Certificates;
	using System.Runtime.Serialization.Formatters;
	using System.Runtime.Serialization.Formatters.Binary;
	using System.Security;
	using System.Collections;
	using Newtonsoft.Json;
	using TorroVan.LowLevel;
	using ZalmeZa.Tools;
	
	[Serializable]
	public class MWFForm : MForm
	{
		/// <summary>
		/// Occurrence numbers used by FindGroup count groups with the same code in this list's
		/// order.
		/// </summary>
		public IList<MWFFieldGroup> Groups = new List<MWFFieldGroup>() ;

		public MWFForm()
		{
			InitializeSpecificFields();
		}

		public MWFForm(MWFForm toCopy) : base(toCopy)
		{
			// Groups are shared with toCopy, not cloned, so editing a group's fields through
			// either form affects both.
			Groups = new List<MWFFieldGroup>(toCopy.Groups);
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
			// Child elements of the form are one level below the reader's current node; a
			// shallower node marks the form's end tag.
			int myDepth = context.XmlTextReader.Depth + 1;
			
			// A self-closing form element has no end tag to stop the loop, so it is handled up
			// front.
			if(context.XmlTextReader.IsEmptyElement)
				return;
			while(true)
			{
				context.XmlTextReader.Read();
				if(context.XmlTextReader.Depth == myDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					bool knownTag = ReadFromXMLElem(context);
					if(!knownTag)
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if(context.XmlTextReader.Depth < myDepth)
					break;
			}
		}

		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			// Base-class tags are tried first; only "groups" is handled here, and anything else
			// returns false, so ReadFromXML records a warning.
			if(base.ReadFromXMLElem(context))
				return true;
			switch(context.XmlTextReader.Name)
			{
				case "groups":
					ListTools<MWFFieldGroup>.ReadListInElement(Groups, context, "group", typeof(MWFFieldGroup));
					break;
				default:
					return false;
			}
			return true;
		}

		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			
			if(rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MWFForm");
			
			if(defaultType != null && !defaultType.Equals(GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected override void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
				context.XmlTextWriter.WriteStartElement("groups");
				foreach(MWFFieldGroup item in Groups)
					item.WriteToXML(context, "group", typeof(MWFFieldGroup));
				context.XmlTextWriter.WriteEndElement();

		}
		
		/// <summary>
		/// Writes an unnamed object, as used for array items; the other overload writes a property
		/// name before it.
		/// </summary>
		public override void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if(defaultType != null && !defaultType.Equals(GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		
		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			
			if(rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MWFForm");

			context.JsonTextWriter.WriteStartObject();
			if(defaultType != null && !defaultType.Equals(GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		protected override void WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);
				context.JsonTextWriter.WritePropertyName("groups");
				context.JsonTextWriter.WriteStartArray();
				foreach(MWFFieldGroup item in Groups)
					item.WriteToJSON(context, typeof(MWFFieldGroup));
				context.JsonTextWriter.WriteEndArray();
		}

		public override void ReadFromJSON(DeserializationContext context)
		{
			while(context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					bool knownTag = ReadFromJSONElem(context);
					if(!knownTag)
						context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}

		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if(base.ReadFromJSONElem(context))
				return true;
			switch(context.JsonTextReader.Value.ToString())
			{
				case "groups":
					ListTools<MWFFieldGroup>.ReadListInJsonElement(Groups, context, "group", typeof(MWFFieldGroup));
					break;
				default:
					return false;
			}
			return true;
		}

	// Other methods
		// Remove all groups that do not have a single non-empty field.
        public void RemoveEmptyGroups()
        {
            // Builds a new list, so the remaining groups keep their relative order and references
            // to the old list are not updated; a group with no fields at all also counts as empty.
            IList<MWFFieldGroup> newGroups = new List<MWFFieldGroup>();
            foreach (MWFFieldGroup f in Groups)
            {
                if (!f.IsEmpty())
                    newGroups.Add(f);

            }
            Groups = newGroups;
        }

        public IList<MWFFieldGroup> FindGroups(MCode groupCode)
        {
            IList<MWFFieldGroup> ret = new List<MWFFieldGroup>();
            foreach (MWFFieldGroup f in Groups)
            {
                // Only the Code string of groupCode is compared.
                if (groupCode.Code == f.Code.Code)
                {
                    ret.Add(f);
                }
            }
            return ret;
        }
        
    	public void SetValueForField(string groupName, int groupNo, string fieldName, int fieldNo, string value)
    	{
    		// Missing groups and fields are created on the way, so a write to group occurrence 2
    		// of a form with no such groups also adds occurrences 0 and 1.
    		MWFFieldGroup group = FindGroup(groupName, groupNo, true);
    		MWFField field = group.FindField(fieldName, fieldNo, true);
    		field.Value = value;
    	}
    	
    	public string GetValueForField(string groupName, int groupNo, string fieldName, int fieldNo)
    	{
    		// Reads never create anything; a missing group or field yields null, as does a field
    		// whose Value is null.
    		MWFFieldGroup group = FindGroup(groupName, groupNo, false);
    		if(group == null)
    			return null;
    		MWFField field = group.FindField(fieldName, fieldNo, false);
    		return field == null ? null : field.Value;
    	}
    	
    	public MWFFieldGroup FindGroup(string groupName, int groupNo, bool createIfNotExist)
        {
            // i is the occurrence number of the next group found with this name.
            int i = 0;
            foreach (var f in Groups)
            {
                if (groupName == f.Code.Code)
                {
                    if (i == groupNo)
                        return f;
                    ++i;
                }
            }
            if (!createIfNotExist)
                return null;
            MWFFieldGroup group = null;
            // Appends empty groups until occurrence groupNo exists; e.g. with two "A" groups and
            // groupNo 3, occurrences 2 and 3 are added and the last is returned. A negative
            // groupNo adds nothing and returns null.
            for (; i <= groupNo; ++i)
            {
                group = new MWFFieldGroup();
                group.Code = new MCode(groupName);
                Groups.Add(group);
            }
            return group;
        }
    	
		// If you already have the values, use this function to store them
        public void SetValuesForField(string groupName, int groupNo, string fieldName, params string[] values)
        {
        	// Only the target group loses its existing values for this field.
        	MWFFieldGroup target = FindGroup(groupName, groupNo, false);
        	// Removing from the end keeps the indices of entries not yet checked valid while
        	// deleting in place.
        	if(target != null)
        	{
        		for(int j = target.Fields.Count - 1; j >= 0; --j)
        		{
        			if(target.Fields[j].Code.Code.Equals(fieldName))
        				target.Fields.RemoveAt(j);
        		}
        	}
        	// A null values array only clears the field; an empty array clears it too and, if the
        	// group was missing, does not create it.
        	if(values == null)
        		return;
            for(int i = 0; i < values.Length; ++i)
            {
                // With the old occurrences gone, each call appends a new field at occurrence i,
                // and the first call creates the group if needed.
                SetValueForField(groupName, groupNo, fieldName, i, values[i]);
            }
        }

        // Use this function to find all the values in a file - they come properly ordered here.
        public IList<string> GetValuesForField(string groupName, int groupNo, string fieldName)
        {
        	MWFFieldGroup group = FindGroup(groupName, groupNo, false);
        	// A missing group gives an empty list rather than null.
        	if(group == null)
        		return new List<string>();
            // Only the count is used; each value is then fetched again by occurrence, repeating
            // both lookups for every value.
            IList<MWFField> fields = group.FindFields(new MCode(fieldName));
            IList<string> ret = new List<string>(fields.Count);
            for(int i = 0; i < fields.Count; ++i)
            {
                ret.Add(GetValueForField(groupName, groupNo, fieldName, i));
            }
            return ret;
        }
        
        public void RemoveGroups(string groupName)
        {
        	// All groups with this code are dropped, whatever their occurrence number.
        	IList<MWFFieldGroup> newGroups = new List<MWFFieldGroup>();
            foreach(var f in Groups)
            {
                if(!f.Code.Code.Equals(groupName))
                	newGroups.Add(f);
            }
            Groups = newGroups; 
            return;
        }
   		
   		public void RemoveAllValuesForField(string fieldName)
   		{
   			// Edits each group's Fields list in place, and groups left without fields stay in the
   			// form. Forms made with the copy constructor share these group objects, so they see
   			// the removal too.
   			foreach(MWFFieldGroup group in Groups)
   			{
   				for(int i = group.Fields.Count - 1; i >= 0; --i)
   				{
   					if(group.Fields[i].Code.Code.Equals(fieldName))
   						group.Fields.RemoveAt(i);
   				}
   			}
   		}
	}
}
