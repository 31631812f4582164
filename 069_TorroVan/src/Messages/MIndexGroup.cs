using System;
using System.Collections.Generic;
using ZalmeZa.Tools;
using System.Xml;
using TorroVan.LowLevel;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	/// <summary>
	/// A group of index fields. Several entries may share one code, and their order among entries
	/// with the same code gives the fieldNo used by FindField and the value accessors.
	/// </summary>
	[Serializable]
	public class MIndexGroup : MFormFieldGroup
	{
		public IList<MIndexField> Fields = new List<MIndexField>();
		#region Constructors
		/// <summary>
		/// Constructor of the Class
		/// </summary>
		public MIndexGroup()
		{
			InitializeSpecificFields();
		}
		public MIndexGroup(MIndexGroup toCopy) : base(((MFormFieldGroup) toCopy))
		{
			// Shallow copy: a new list holding the same field instances.
			Fields = new List<MIndexField>(toCopy.Fields);
		}
		#endregion
		#region Init-Functions
		/// <summary>
		///  Initialises the structure ready for use. Sets all internal references and sets values to default
		/// </summary>
		public override void Initialize()
		{
			// Base defaults are set before this class's own.
			base.Initialize();
			InitializeSpecificFields();
		}
		private void InitializeSpecificFields()
		{
		}
		#endregion
		#region Serialisation XML
		/// <summary>
		/// Does an <b>initial</b> deserialisation to this Message-Instance from the passed XMLReader.
		/// The basic state of this Message Object isn't reset.
		/// 
		/// Assumes the Reader is at the root element.
		/// The passed Reader is already set at the root element of this Message Object 
		/// </summary>
		/// <exception cref="System.InvalidOperationException">Thrown if reading isn't possible</exception>
		public override void ReadFromXML(DeserializationContext context)
		{
			// The reader must be on this element's start tag. Only direct children at the next
			// depth are dispatched.
			int parentDepth = context.XmlTextReader.Depth;
			int elementDepth = parentDepth + 1;

			// A self-closing group has no end tag and is left as is.
			if (context.XmlTextReader.IsEmptyElement)
			{
				//self closing tag
				return;
			}
			while (true)
			{ //clearly not the right place, however the one of Deserialisation, because of really high usage. Included also, in order to dig through all tags. (if no match, just drop)
				//step down into next level
				context.XmlTextReader.Read();

				if ((context.XmlTextReader.Depth == elementDepth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
				{
					//give sub-elements the chance to read themselves
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!ReadFromXMLElem(context))
					{
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < elementDepth)
				{
					break;
				}
			}
		}

		/// <summary>
		/// Does a simple Element Deserialisation of this message-sub-element
		/// 
		/// The passed Reader is already set at the root element of this Message-Sub-Object
		/// </summary>
		/// <returns>True if it was parsed, false if not. If false, nothing was changed (which means the ReadFromXMLElem isn't provided, or the current element wasn't the correct one to handle). This also includes unsucessful parsing. For this the ErrorBag should have been used</returns>
		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			// Base tags are tried first, so a base tag with the name "fields" would take
			// precedence over this one.
			if (base.ReadFromXMLElem(context))
				return true;
			switch (context.XmlTextReader.Name)
			{
				case "fields":
					// Appends to Fields, so entries already present are kept.
					ListTools<MIndexField>.ReadListInElement(Fields, context, "field", typeof(MIndexField));
					return true;
			}
			return false;
		}

		/// <summary>
		/// Does an XML-Serialisation of this message-sub-element to the writer using defaults for the element name. Assumes the Message Root Element Start was already written.
		/// Note, this the polymorphic version - in order to atleast pass similar types for channels.
		/// Inner Implementation - ensure "super" version "WriteToXML(context,rootTagOverride,defaultType)" call to use custom name or more complex objects. 
		/// Assumes the Writer is at the root element to write
		/// 
		/// </summary>
		/// <exception cref="System.InvalidOperationException">Thrown if there is no default name known, or if serialisation isn't enough information</exception>
		public override void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MIndexGroup");
			}

			if ((defaultType != null) && (!defaultType.Equals(GetType())))
			{ //Type differs from the expected one, so specify it
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}

			WriteToXMLElem(context);

			context.XmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// Does an XML-Serialisation of this message to the writer. Assumes the Root Element Start was already written.
		/// Note, only attributes and things of this element. It doesn't care for start tag or end, nor for subelements!
		/// Assumes the Writer is at the correct (parent) element to write sub-elements.
		/// 
		/// Inner Implementation - ensure "super" version "WriteToXMLElem(context)" is called to use non inherited aspects.
		/// </summary>
		protected override void WriteToXMLElem(SerializationContext context)
		{
			// Base content is written before "fields". The reader dispatches by name, so element
			// order does not matter when reading.
			base.WriteToXMLElem(context);
			context.XmlTextWriter.WriteStartElement("fields");
			foreach (MIndexField fieldsEntry in Fields)
			{
				fieldsEntry.WriteToXML(context, "field", typeof(MIndexField));
			}
			context.XmlTextWriter.WriteEndElement();
		}
		#endregion
		#region Serialisation JSON
		/// <summary>
		/// Does a JSON-Serialisation of this message-sub-element to the writer using defaults for the element name. Assumes the Message Root Element Start was already written and that this is inside a property()
		/// Note, this the polymorphic version - in order to atleast pass similar types for channels.
		/// Inner Implementation - ensure "super" version "WriteToJSON(context,rootTagOverride,defaultType)" call to use custom name or more complex objects. 
		/// 
		/// </summary>
		/// <exception cref="System.InvalidOperationException">Thrown if there is no default name known, or if serialisation isn't enough information</exception>
		public override void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType != null) && (!defaultType.Equals(GetType())))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}

			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Does a JSON-Serialisation of this message-sub-element to the writer using defaults for the element name. Assumes the Message Root Element Start was already written and that the writer awaits a property serialisation
		/// Note, this the polymorphic version - in order to atleast pass similar types for channels.
		/// Inner Implementation - ensure "super" version "WriteToJSON(context,rootTagOverride,defaultType)" call to use custom name or more complex objects. 
		/// 
		/// </summary>
		/// <exception cref="System.InvalidOperationException">Thrown if there is no default name known, or if serialisation isn't enough information</exception>
		public override void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MIndexGroup");
			}
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType != null) && (!defaultType.Equals(GetType())))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}

			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Does a JSON-Serialisation of this message to the writer. Assumes the Root Element Start was already written.
		/// Note, only attributes and things of this element. It doesn't care for start tag or end, nor for subelements!
		/// Assumes the Writer awaits a new element to be written.
		/// 
		/// Inner Implementation - ensure "super" version "WriteToJSONElem(context)" is called to use non inherited aspects.
		/// </summary>
		protected override void WriteToJSONElem(SerializationContext context)
		{
			// Base properties come first, then the "fields" array, which is written even when
			// empty.
			base.WriteToJSONElem(context);
			context.JsonTextWriter.WritePropertyName("fields");
			context.JsonTextWriter.WriteStartArray();
			foreach (MIndexField fieldsEntry in Fields)
			{
				fieldsEntry.WriteToJSON(context, typeof(MIndexField));
			}
			context.JsonTextWriter.WriteEndArray();
		}
		/// <summary>
		/// Does a <b>initial</b> deserialisation to this Message-Instance from the passed JSONReader.
		/// The basic state of this Message Object isn't reset.
		/// 
		/// The passed Reader is already set at the root element of this Message Object
		/// </summary>
		/// <exception cref="System.InvalidOperationException">Thrown if reading isn't possible</exception>
		public override void ReadFromJSON(DeserializationContext context)
		{
			//assume, not at end
			while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					if (!ReadFromJSONElem(context))
					{
						context.JsonTextReader.Skip();
					}
				}
				context.JsonTextReader.Read();
			}
		}

		/// <summary>
		/// Does a simple Element Deserialisation of this message-sub-element from a JSON-Element.
		/// 
		/// Assumes the current node is the PropertyName of the element.
		/// 
		/// </summary>
		/// <returns>True if it was parsed, false if not. If false, nothing was changed (which means the ReadFromJSONElem isn't provided, or the current element wasn't the correct one to handle). This also includes unsucessful parsing. For this the ErrorBag should have been used</returns>
		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			// Base properties take priority over "fields".
			if (base.ReadFromJSONElem(context))
				return true;
			switch (context.JsonTextReader.Value.ToString())
			{
				case "fields":
					ListTools<MIndexField>.ReadListInJsonElement(Fields, context, "field", typeof(MIndexField));
					return true;
			}
			return false;
		}
		#endregion
		/// <summary>
		/// Is this index group empty?
		/// 
		/// It is considered empty if _all_ fields were empty, or null/empty strings.
		/// </summary>
		/// <returns>True if no field holds a non-blank value</returns>
		public bool IsEmpty()
		{
			foreach (MIndexField field in Fields)
			{
				// Whitespace-only values count as empty. A group with no fields at all is empty
				// too.
				if (field.Value != null && field.Value.Trim().Length > 0)
				{
					return false;
				}
			}
			return true;
		}
		/// <summary>
		/// Returns an (enumeration) list of all Fields (basically the complete index entry) that have the given key as indicated.
		/// (Usually only one field will have the given field name as key, but the rule is different for each data type.)
		/// </summary>
		/// <param name="field">The key to be searched. The Code is compared using equality.</param>
		/// <returns>List of <see cref="MIndexField"></see> for the query, also, if no match is found, an empty list is returned.</returns>
		public IList<MIndexField> FindFields(MCode field)
		{
			IList<MIndexField> rvl = new List<MIndexField>();
			foreach (MIndexField ifield in Fields)
			{
				// Compares code strings with ordinal, case-sensitive equality. The result keeps
				// the group's field order.
				if (field.Code == ifield.Code.Code)
				{
					rvl.Add(ifield);
				}
			}
			return rvl;
		}

		/// <summary>
		/// Returns a single (the no. of entry) field from the Group.
		/// This method is the "base" method to access the fields of the group.
		/// Usually it is more practical to use other methods, that may return only the value, etc.
		/// </summary>
		/// <param name="fieldName">The field name to search for.</param>
		/// <param name="fieldNo">The index no. of the entry in the group that should be used. Counting starts at 0 (=the first entry in the group with that name).</param>
		/// <param name="createIfNotExists">Creates a new MIndexField entry with the given field name, if that used fieldNo doesn't exist yet</param>
		/// <returns>An <see cref="MIndexField">MIndexField</see> entry that has the correct field name for the given fieldNo index value; or null, if it doens't exist yet and createIfNotExists was false.</returns>
		public MIndexField FindField(string fieldName, int fieldNo, bool createIfNotExists)
		{
			//First, find a correct fieldNo, or create until it fits.
			int posNo = 0;
			// posNo counts only entries with the given name, not positions in the whole list.
			MIndexField retField;

			foreach (MIndexField mndField in Fields)
			{
				if (fieldName == mndField.Code.Code)
				{
					// Example: Fields [A, B, A] with FindField("A", 1) returns the third entry,
					// because B is not counted.
					if (posNo == fieldNo)
					{
						return mndField;
					}
					posNo++;
				}
			}

			// Without createIfNotExists a missing entry gives null, and the list is left
			// unchanged.
			if (!createIfNotExists)
			{
				return null;
			}

			retField = null;
			// Pads with new entries until fieldNo exists. Example: two "A" entries and fieldNo 4
			// appends three entries (positions 2, 3, 4) and returns the last. The padding entries
			// keep their default Value.
			while (posNo <= fieldNo)
			{
				retField = new MIndexField();
				retField.Code = new MCode(fieldName);
				Fields.Add(retField);
				posNo++;
			}
			return retField;
		}

		/// <summary>
		/// Sets the value of a field, the entry is created if desired.
		/// </summary>
		/// <param name="fieldName">The field name to search for.</param>
		/// <param name="fieldNo">The index no. of the entry in the group that should be used. Counting starts at 0 (=the first entry in the group with that name).</param>
		/// <param name="value">The value of the group-field to set. (null is allowed)</param>
		public void SetValueForField(string fieldName, int fieldNo, string value)
		{
			// create is true, so missing entries up to fieldNo are added before the value is set.
			MIndexField mindField = FindField(fieldName, fieldNo, true);
			mindField.Value = value;
		}
		/// <summary>
		/// Sets the values for a field. (Equal to the BRAROZO-Desktop API)
		/// Will write the values with index from 0, 1, 2, ...., n.
		/// </summary>
		/// <param name="fieldName">The name of the field to set.</param>
		/// <param name="values">The values to set. If <b>null</b>, nothing is set.</param>
		public void SetValuesForField(string fieldName, params string[] values)
		{
			//Collect all fields with other names:
			IList<MIndexField> oldFields = Fields;
			IList<MIndexField> newFields = new List<MIndexField>();
			foreach (MIndexField mIndexField in oldFields)
			{
				if (!mIndexField.Code.Code.Equals(fieldName))
				{
					newFields.Add(mIndexField);
				}
			}

			Fields = newFields;
			if (values == null)
			{
				//Nothing else to be set.
				return;
			}
			//Now set all desired fields:
			for (int i = 0; i < values.Length; i++)
			{
				// values[i] goes to the i-th entry with this name, and missing entries are
				// appended. Example: ["x", "y"] sets positions 0 and 1.
				this.SetValueForField(fieldName, i, values[i]);
			}
		}
		/// <summary>
		/// Returns the value of a field.
		/// </summary>
		/// <param name="fieldName">The field name to search for.</param>
		/// <param name="fieldNo">The index no. of the entry in the group that should be used. Counting starts at 0 (=the first entry in the group with that name).</param>
		/// <returns>The string-value of the given field or null, if the field doesn't exist.</returns>
		public string GetValueForField(string fieldName, int fieldNo)
		{
			MIndexField field = FindField(fieldName, fieldNo, false);
			if (field == null)
			{
				return null;
			}
			else
			{
				return field.Value;
			}
		}
		/// <summary>
		/// Retrieves all values for the given fieldName.
		/// </summary>
		/// <param name="fieldName">The field name to search for.</param>
		/// <returns>A list of String containing all values of all fields.</returns>
		public IList<String> GetValuesForField(string fieldName)
		{
			// The count comes from FindFields, and each value is then fetched by its position, so
			// the result follows field order. Each lookup rescans the list, so the cost grows with
			// the square of the entry count.
			IList<MIndexField> mifs = this.FindFields(new MCode(fieldName));
			IList<String> retStrs = new List<String>(mifs.Count);

			for (int i = 0; i < mifs.Count; i++)
			{
				retStrs.Add(GetValueForField(fieldName, i));
			}
			return retStrs;
		}
		/// <summary>
		/// Removes all fields with the given fieldName
		/// </summary>
		/// <param name="fieldName">All fields with the fieldName field-name are removed.</param>
		public void RemoveFields(string fieldName)
		{
			IList<MIndexField> fields = new List<MIndexField>();

			foreach (MIndexField aField in Fields)
			{
				if (!aField.Code.Code.Equals(fieldName))
				{
					fields.Add(aField);
				}
			}
			// Replaces Fields with a new list instance. A caller still holding the old list no
			// longer sees the group's fields.
			Fields = fields;
		}

	}

}
