/*
 * Holds the ordered MWFField entries of one group and converts them to and from XML and JSON,
 * handling its "fields" list after the base class's own members. Reads and writes run the base
 * class first and then handle "fields". The helper methods address a field by its code name plus a
 * zero-based occurrence number. FindField does that lookup for the single-value setter and getter,
 * and can append placeholder fields, which then show up in every later lookup.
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
	public class MWFFieldGroup : MFormFieldGroup
	{
		/// <summary>
		/// Order matters: the occurrence number used by FindField counts matching entries in list
		/// order. SetValuesForField and RemoveFields replace this list with a new one rather than
		/// editing it, so references held to the old list go stale.
		/// </summary>
		public IList<MWFField> Fields = new List<MWFField>() ;

		public MWFFieldGroup()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// Copies only the list, so the new group and toCopy share the same MWFField objects, and
		/// changing a field's Value through one shows in the other.
		/// </summary>
		public MWFFieldGroup(MWFFieldGroup toCopy) : base(toCopy)
		{
			Fields = new List<MWFField>(toCopy.Fields);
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
			// Child elements of this group sit one level below the reader's current element; any
			// node at a shallower depth means the closing tag has been reached.
			int myDepth = context.XmlTextReader.Depth + 1;
			
			// A self-closing element has no end tag, so the loop below would read past it into the
			// caller's data.
			if(context.XmlTextReader.IsEmptyElement)
				return;
			while(true)
			{
				context.XmlTextReader.Read();
				if(context.XmlTextReader.Depth == myDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					// The tag name is pushed so that a warning for an unknown tag is recorded
					// under that name; each push is matched by the pop after the dispatch.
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
			// The base class gets first claim on every tag, and only tags it rejects are checked
			// here; a false result makes ReadFromXML log a warning.
			if(base.ReadFromXMLElem(context))
				return true;
			switch(context.XmlTextReader.Name)
			{
				case "fields":
					ListTools<MWFField>.ReadListInElement(Fields, context, "field", typeof(MWFField));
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
				context.XmlTextWriter.WriteStartElement("MWFFieldGroup");
			
			// The runtime type name is written only when it differs from the expected type, e.g. a
			// subclass stored where MWFFieldGroup is expected; an exact match writes no attribute.
			if(defaultType != null && !defaultType.Equals(GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected override void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
				context.XmlTextWriter.WriteStartElement("fields");
				foreach(MWFField item in Fields)
					item.WriteToXML(context, "field", typeof(MWFField));
				context.XmlTextWriter.WriteEndElement();

		}
		
		/// <summary>
		/// Writes a bare object with no property name, as used for array items; the overload below
		/// writes a named property first.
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
				context.JsonTextWriter.WritePropertyName("MWFFieldGroup");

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
				context.JsonTextWriter.WritePropertyName("fields");
				context.JsonTextWriter.WriteStartArray();
				foreach(MWFField item in Fields)
					item.WriteToJSON(context, typeof(MWFField));
				context.JsonTextWriter.WriteEndArray();
		}

		public override void ReadFromJSON(DeserializationContext context)
		{
			// Walks tokens until this object's closing brace; only property names are dispatched,
			// and other tokens are stepped over by the Read at the bottom.
			while(context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					bool knownTag = ReadFromJSONElem(context);
					// Skip moves past the unknown property's value so its contents are not
					// mistaken for this object's properties.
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
			// Value holds the property name here, since ReadFromJSON calls this only on a
			// PropertyName token.
			switch(context.JsonTextReader.Value.ToString())
			{
				case "fields":
					ListTools<MWFField>.ReadListInJsonElement(Fields, context, "field", typeof(MWFField));
					break;
				default:
					return false;
			}
			return true;
		}

	// Other methods
	    public bool IsEmpty()
        {
            // Returns false at the first field holding non-whitespace text; a group with no
            // fields, or only null or blank values, counts as empty.
            foreach (var field in Fields)
            {
                if (field.Value != null && field.Value.Trim().Length > 0)
                    return false;
            }
            return true;
        }

        public IList<MWFField> FindFields(MCode field)
        {
            IList<MWFField> ret = new List<MWFField>();
            foreach (MWFField f in Fields)
            {
                // Only the Code string of the MCode argument is compared, and matches keep their
                // list order.
                if (field.Code == f.Code.Code)
                {
                    ret.Add(f);
                }
            }
            return ret;
        }
		
        public MWFField FindField(string fieldName, int fieldNo, bool createIfNotExist)
        {
        	// i counts fields with this name seen so far, which is the occurrence number of the
        	// next match.
        	int i = 0;
            foreach(var f in Fields)
            {
            	if(fieldName == f.Code.Code)
            	{
            		if(i == fieldNo)
            			return f;
            		++i;
            	}
            }
            // At this point i equals the number of existing fields with this name.
            if(!createIfNotExist)
            	return null;
            MWFField field = null;
            // Appends placeholders until the requested occurrence exists and returns the last one;
            // e.g. with one "X" field and fieldNo 3, i runs from 1 to 3, adding three fields with
            // a null Value, and the third is returned. A negative fieldNo adds nothing and returns
            // null.
            for(; i <= fieldNo; ++i)
            {
            	field = new MWFField();
            	field.Code = new MCode(fieldName);
            	Fields.Add(field);
            }
            return field;
        }


        public void SetValueForField(string fieldName, int fieldNo, string value)
    	{
    		// Creates the field, and any earlier missing occurrences, when it is absent.
    		MWFField field = FindField(fieldName, fieldNo, true);
    		field.Value = value;
    	}
        
        // If you already have the values, use this function to store them
        public void SetValuesForField(string fieldName, params string[] values)
        {
			// Drops every field with this name by building a new list, so the values below restart
			// at occurrence 0; a null values array therefore just clears the field.
			IList<MWFField> newFields = Fields;
			IList<MWFField> fields2 = new List<MWFField>();
			foreach(MWFField field in newFields)
			{
				if(!field.Code.Code.Equals(fieldName))
					fields2.Add(field);
			}
			Fields = fields2;
			if(values == null)
				return;
            // Each call finds no existing occurrence i and appends one field at the end, so the
            // rewritten fields move after all other fields in the list.
            for(int i = 0; i < values.Length; ++i)
            {
                SetValueForField(fieldName, i, values[i]);
            }
        }

        public string GetValueForField(string fieldName, int fieldNo)
        {
            MWFField field = FindField(fieldName, fieldNo, false);
            // Null is returned both for a missing field and for one whose Value is null.
            return field == null ? null : field.Value;
        }

        // Use this function to find all the values in a file - they come properly ordered here.
        public IList<string> GetValuesForField(string fieldName)
        {
            // Only the count of matches is used; each value is then looked up again by occurrence
            // number, which scans the list once per value.
            IList<MWFField> fields = FindFields(new MCode(fieldName));
            IList<string> ret = new List<string>(fields.Count);
            for(int i = 0; i < fields.Count; ++i)
            {
                ret.Add(GetValueForField(fieldName, i));
            }
            return ret;
        }
        
        public void RemoveFields(string fieldName)
        {
        	// Builds a new list instead of removing entries in place.
        	IList<MWFField> newFields = new List<MWFField>();
            foreach(var f in Fields)
            {
                if(!f.Code.Code.Equals(fieldName))
                	newFields.Add(f);
            }
            Fields = newFields; 
            return;
        }
	}
}
