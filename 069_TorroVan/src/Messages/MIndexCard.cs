/*
 * Holds an index card as a list of groups, each carrying a code and a set of fields, and moves it
 * to and from XML and JSON. When reading, each child element or property goes to ReadFromXMLElem
 * or ReadFromJSONElem. These try MForm's handlers first and then fill Groups. When writing,
 * MForm's content comes first, followed by a groups wrapper with one item per group. The lookup
 * helpers address a value by group name plus occurrence number and by field name plus occurrence
 * number. Each occurrence number counts only same-named entries, in list order. FindGroup can
 * append missing groups, and the get and set helpers are built on it.
 */
using System;
using System.Collections.Generic;

using ZalmeZa.Tools;

using TorroVan.LowLevel;

namespace TorroVan.Messages {
	/// <summary>
	/// Class containing a set of MIndexGroups <see cref="TorroVan.Messages.MIndexGroup" />, each of them are a set of MIndexFields
	/// </summary>
	[Serializable]
	public class MIndexCard : MForm {

		#region Public member fields

		/// <summary>
		/// List of MIndexGroup
		/// </summary>
		public System.Collections.Generic.IList<MIndexGroup> Groups = new System.Collections.Generic.List<MIndexGroup>();

		
		#endregion

			
		#region Constructors

		public MIndexCard() : base() {
			InitializeSpecificFields();
		}

		/// <summary>
		/// The list is new, but it holds the same MIndexGroup instances, so editing a group through
		/// the copy also changes the original card.
		/// </summary>
		public MIndexCard(MIndexCard toCopy) : base(toCopy) {
			this.Groups = new System.Collections.Generic.List<MIndexGroup>(toCopy.Groups);
		}
		
		#endregion

			
		#region Initializers

		/// <summary>
		/// InitializeSpecificFields is empty, so Groups is left as it is here; only the base state
		/// is reset.
		/// </summary>
		public override void Initialize() {
			base.Initialize();
			InitializeSpecificFields();
		}

		void InitializeSpecificFields() {
		}
		
		#endregion

			
		#region XML reading helpers

		public override void ReadFromXML(DeserializationContext context) {
			// Direct children sit one level below the current element, so only elements at this
			// depth are dispatched.
			int parentTagDepth = context.XmlTextReader.Depth+1;
			// An empty element has no end tag, so the loop's first Read would step onto the
			// following node instead.
			if(context.XmlTextReader.IsEmptyElement)
				return;
			while(true) {
				context.XmlTextReader.Read();
				// An unknown element gets a warning, and its nested nodes are then passed over
				// because they are deeper than parentTagDepth. The loop ends on the first node
				// shallower than the children, which is this element's end tag.
				if((context.XmlTextReader.Depth==parentTagDepth)&&(context.XmlTextReader.NodeType==System.Xml.XmlNodeType.Element)) {
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if(!ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				} else if(context.XmlTextReader.Depth<parentTagDepth)
					break;
			}
		}

		protected override bool ReadFromXMLElem(DeserializationContext context) {
			// The base handlers run first, so MForm's own tags take priority over the names in the
			// switch.
			if(base.ReadFromXMLElem(context))
				return true;
			switch(context.XmlTextReader.Name) {
				case "groups":
					ZalmeZa.Tools.ListTools<TorroVan.Messages.MIndexGroup>.ReadListInElement(this.Groups, context, "group", typeof(TorroVan.Messages.MIndexGroup));
					return true;
			}
			return false;
		}
		#endregion

			
		#region XML writing helpers

		public override void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType) {
			if(null!=rootTagOverride)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MIndexCard");
			// The runtime class name is recorded only when it differs from the declared type. For
			// example, with defaultType MIndexCard no attribute is written for a plain MIndexCard.
			if((null!=defaultType)&&(!defaultType.Equals(this.GetType())))
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected override void WriteToXMLElem(SerializationContext context) {
			base.WriteToXMLElem(context);
			context.XmlTextWriter.WriteStartElement("groups");
			foreach(TorroVan.Messages.MIndexGroup it_elem in this.Groups) {
				it_elem.WriteToXML(context, "group", typeof(TorroVan.Messages.MIndexGroup));
			}
			context.XmlTextWriter.WriteEndElement();
		}
		#endregion

			
		#region JSON writing helpers

		/// <summary>
		/// This form writes a bare object with no property name, as used for items inside a JSON
		/// array.
		/// </summary>
		public override void WriteToJSON(SerializationContext context, Type defaultType) {
			context.JsonTextWriter.WriteStartObject();
			if((null!=defaultType)&&(!defaultType.Equals(this.GetType()))) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// This form writes a named property whose value is the object, falling back to
		/// "MIndexCard" as the name.
		/// </summary>
		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
			if(null!=rootTagOverride)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MIndexCard");
			context.JsonTextWriter.WriteStartObject();
			if((null!=defaultType)&&(!defaultType.Equals(this.GetType()))) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		protected override void WriteToJSONElem(SerializationContext context) {
			base.WriteToJSONElem(context);
			context.JsonTextWriter.WritePropertyName("groups");
			context.JsonTextWriter.WriteStartArray();
			foreach(TorroVan.Messages.MIndexGroup it_elem in this.Groups) {
				it_elem.WriteToJSON(context, typeof(TorroVan.Messages.MIndexGroup));
			}
			context.JsonTextWriter.WriteEndArray();
		}
		#endregion

			
		#region JSON reading helpers

		public override void ReadFromJSON(DeserializationContext context) {
			// The reader is expected to be inside this object, and the loop stops with the reader
			// on its EndObject. Skip passes over the value of a property no handler claimed, so
			// the following Read lands on the next property.
			while(context.JsonTextReader.TokenType!=Newtonsoft.Json.JsonToken.EndObject) {
				if((context.JsonTextReader.TokenType==Newtonsoft.Json.JsonToken.PropertyName)&&(!ReadFromJSONElem(context)))
					context.JsonTextReader.Skip();
				context.JsonTextReader.Read();
			}
		}

		protected override bool ReadFromJSONElem(DeserializationContext context) {
			if(base.ReadFromJSONElem(context))
				return true;
			switch(context.JsonTextReader.Value.ToString()) {
				case "groups":
					ZalmeZa.Tools.ListTools<TorroVan.Messages.MIndexGroup>.ReadListInJsonElement(this.Groups, context, "group", typeof(TorroVan.Messages.MIndexGroup));
					return true;
			}
			return false;
		}
		#endregion

			
		#region Public helper methods

		/// <summary>
		/// Removes all the groups without fields.
		/// </summary>
		public void RemoveEmptyGroups() {
			// Groups is replaced rather than edited in place, so a caller still holding the old
			// list keeps seeing the empty groups.
			System.Collections.Generic.IList <MIndexGroup> newGroups = new System.Collections.Generic.List<MIndexGroup>();

			foreach(MIndexGroup indexGroup in this.Groups) {
				if(!indexGroup.IsEmpty())
					newGroups.Add(indexGroup);
			}
			this.Groups = newGroups;
		}
		#endregion

		#region FindGroup(s)

		/// <summary>
		/// The code is compared as a string against each group's code, and every match is returned
		/// in list order.
		/// </summary>
		public IList<MIndexGroup> FindGroups(MCode group) {
			IList<MIndexGroup> ret = new List<MIndexGroup>();

			foreach(MIndexGroup indexGroup in Groups) {
				if(group.Code==indexGroup.Code.Code)
					ret.Add(indexGroup);
			}
			return ret;
		}

		public string GetValueForField(string groupName, int groupNo, string fieldName, int fieldNo) { 
			// Passing true means a read can still append groups to Groups when they are missing.
			// This null check only catches a negative groupNo, for which FindGroup returns null.
			MIndexGroup indexGroup = FindGroup(groupName, groupNo, true);
			if(null==indexGroup)
				return null;
			MIndexField indexField = indexGroup.FindField(fieldName, fieldNo, true);
			if(null==indexField)
				return null;
			return indexField.Value;
		}

		public void SetValueForField(string groupName, int groupNo, string fieldName, int fieldNo, string value) { 
			MIndexGroup indexGroup = FindGroup(groupName, groupNo, true);
			MIndexField indexField = indexGroup.FindField(fieldName, fieldNo, true);
			indexField.Value = value;
		}

		/// <summary>
		/// Groups named groupName are counted in order until occurrence groupNo is reached. For
		/// example, with Groups [A, B, A], FindGroup("A", 3, true) counts 2 existing A groups. It
		/// then appends two new A groups (numbers 2 and 3) and returns the last one.
		/// </summary>
		public MIndexGroup FindGroup(string groupName, int groupNo, bool createIfNotExist) {
			int groupNoTmp = 0;
			foreach(MIndexGroup indexGroup in Groups) {
				if(groupName==indexGroup.Code.Code) {
					if(groupNoTmp==groupNo)
						return indexGroup;
					++groupNoTmp;
				}
			}
			if(!createIfNotExist)
				return null;
			MIndexGroup groupToAdd = null;
			// The loop appends every missing occurrence up to groupNo, so occurrence numbers stay
			// contiguous.
			while(groupNoTmp<=groupNo) {
				groupToAdd = new MIndexGroup();
				groupToAdd.Code = new MCode(groupName);
				Groups.Add(groupToAdd);
				++groupNoTmp;
			}
			return groupToAdd;
		}

		/// <summary>
		/// Matching fields are collected first and removed afterwards, because removing inside the
		/// foreach would change the collection being enumerated.
		/// </summary>
		public void RemoveAllValuesForField(MCode indexField) {
			foreach(MIndexGroup indexGroup in Groups) {
				System.Collections.Generic.List<MIndexField> fieldsToRemove = new System.Collections.Generic.List<MIndexField>();
				foreach(MIndexField field in indexGroup.Fields) {
					if(field.Code.Code.Equals(indexField.Code))
						fieldsToRemove.Add(field);
				}
				foreach(MIndexField field in fieldsToRemove)
					indexGroup.Fields.Remove(field);
			}
		}

		/// <summary>
		/// The field is cleared in the chosen group first, so after the loop the values sit at
		/// numbers 0 to n-1 there. A null array only clears; an empty one clears and may still
		/// create nothing.
		/// </summary>
		public void SetValuesForField(string groupName, int groupNo, string fieldName, params string[] values) {
			// Passing false keeps the clearing step from creating a group that does not exist yet;
			// creation happens only through SetValueForField below.
			MIndexGroup indexGroup = FindGroup(groupName, groupNo, false);
			if(null!=indexGroup)
				indexGroup.SetValuesForField(fieldName, null);
			if(null==values)
				return;
			for(int i=0;i<values.Length;i++) {
				SetValueForField(groupName, groupNo, fieldName, i, values[i]);
			}
		}

		public System.Collections.Generic.IList<string> GetValuesForField(string groupName, int groupNo, string fieldName) {
			MIndexGroup indexGroup = FindGroup(groupName, groupNo, false);
			if(null==indexGroup)
				return new System.Collections.Generic.List<string>();
			// The count of same-coded fields sets how many values are read. Each value is then
			// fetched by its occurrence number, which scans Groups and the group again for every
			// index.
			IList<MIndexField>  fields = indexGroup.FindFields(new MCode(fieldName));
			System.Collections.Generic.IList<string> ret = new System.Collections.Generic.List<string>(fields.Count);
			for(int i=0;i<fields.Count;i++) {
				ret.Add(GetValueForField(groupName, groupNo, fieldName, i));
			}
			return ret;
		}

		/// <summary>
		/// Groups whose code equals groupName exactly are dropped, and the list is replaced rather
		/// than edited in place.
		/// </summary>
		public void RemoveGroups(string groupName) {
			System.Collections.Generic.IList<MIndexGroup> newGroups = new System.Collections.Generic.List<MIndexGroup>();
			foreach(MIndexGroup indexGroup in Groups) {
				if(!indexGroup.Code.Code.Equals(groupName))
					newGroups.Add(indexGroup);
			}
			this.Groups = newGroups;
		}

		#endregion
	}
}
