using System.Xml;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Linq;
using ZalmeZa.Tools;



namespace TorroVan.Messages
{
	/// <summary>
	/// Package that one gets directly after a postMLTADescription request. It contains the top mask and the languages listed as values
	/// </summary>
	[System.Serializable]
	public class MLTADescriptionPackage : IMessage

	{

		/// <summary>
		/// Parent node of the packaged mask tree
		/// </summary>
		public MLTASEQ Root;

		/// <summary>
		/// Database the mask is valid in
		/// </summary>
		public System.String Database;

		/// <summary>
		/// DB Version the mask is valid in
		/// </summary>
		public System.String Version;

		/// <summary>
		/// Languages the mask texts are provided in
		/// </summary>
		public System.Collections.Generic.IList<System.String> Languages = new System.Collections.Generic.List<System.String>();

		/// <summary>
		/// Usergroups for whom the mask tree is applicable
		/// </summary>
		public System.Collections.Generic.IList<TorroVan.Messages.MLTAUserGroup> UserGroups = new System.Collections.Generic.List<TorroVan.Messages.MLTAUserGroup>();

		/// <summary>
		/// Constructor that initializes stucture and fills standard parameters
		/// </summary>
		public MLTADescriptionPackage()
		{
			InitializeSpecificFields(); // Set Default Values
		}

		/// <summary>
		/// Copy constructor - perform a deep copy
		/// </summary>
		public MLTADescriptionPackage(MLTADescriptionPackage toCopy)
		{
			// Activator uses the runtime type, so a subclass of MLTASEQ is copied as that
			// subclass. That type must have a public constructor taking one instance of itself, or
			// CreateInstance throws.
			if(toCopy.Root != null) this.Root = (TorroVan.Messages.MLTASEQ)System.Activator.CreateInstance(toCopy.Root.GetType(), new System.Object[]{toCopy.Root});
			else this.Root = null;
			// Strings are immutable, so sharing the reference here cannot let the copy and the
			// source affect each other.
			this.Database = toCopy.Database;
			this.Version = toCopy.Version;
			// A new list is built, so adding or removing languages on the copy leaves the source's
			// list unchanged.
			this.Languages = new System.Collections.Generic.List<System.String>(toCopy.Languages);
			this.UserGroups = new System.Collections.Generic.List<TorroVan.Messages.MLTAUserGroup>(toCopy.UserGroups.Select(g => g == null ? null : (TorroVan.Messages.MLTAUserGroup)System.Activator.CreateInstance(g.GetType(), new System.Object[]{g})));
		}

		/// <summary>
		/// Set standard parameters
		/// </summary>
		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// Fills all fields with their default values
		/// </summary>
		private void InitializeSpecificFields()
		{
		}

		/// <summary>
		/// Read values from a XML stream
		/// </summary>
		/// <param name="context">Deserialization context</param>
		public virtual void ReadFromXML(TorroVan.LowLevel.DeserializationContext context)
		{
			// Fields are child elements one level below the current element. For example, with the
			// reader at depth 2 on the package tag, fields are elements at depth 3.
			int attributeNestingDepth = context.XmlTextReader.Depth + 1;

			// A self-closing tag has no end tag to stop on. Reading on would consume the parent's
			// following siblings.
			if(context.XmlTextReader.IsEmptyElement) return;

			// The loop stops once the reader rises above the child depth, which is at this
			// element's end tag. The reader is left there.
			while(true)
			{
				context.XmlTextReader.Read();

				// Text, comments and nodes deeper than the child depth are passed over here,
				// because each field reader consumes its own content.
				if(context.XmlTextReader.Depth == attributeNestingDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					// Push and pop are paired around every field, so any warning is tagged with
					// the element path. An unknown tag only adds a warning and never stops the
					// read.
					context.ErrorBag.PushContext(context.XmlTextReader.Name);

					if(!ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");

					context.ErrorBag.PopContext();
				}
				else if(context.XmlTextReader.Depth < attributeNestingDepth)
					break;
			}

		}

		/// <summary>
		/// Read values that are specific for this type of Message from a XML stream
		/// </summary>
		/// <param name="context">Deserialization context</param>
		protected virtual bool ReadFromXMLElem(LowLevel.DeserializationContext context)
		{
			// Tag names are matched case-sensitively. Anything not listed returns false and is
			// reported by the caller.
			switch(context.XmlTextReader.Name)
			{
				case "root":
					// The cast throws if the object read is neither MLTASEQ nor one of its
					// subclasses.
					Root = (TorroVan.Messages.MLTASEQ)XMLTools.ReadCompatibleObject(context, typeof(TorroVan.Messages.MLTASEQ));
					return true;
				case "database":
					Database = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				case "version":
					Version = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				case "languages":
					// Items are appended to the existing list. A repeated tag, or a read into a
					// filled instance, therefore accumulates entries instead of replacing them.
					XMLTools.ReadStringListInElement(Languages, context, "language");
					return true;
				case "userGroups":
					ListTools<TorroVan.Messages.MLTAUserGroup>.ReadListInElement(UserGroups, context, "userGroup", typeof(TorroVan.Messages.MLTAUserGroup));
					return true;
			}

			return false;
		}

		/// <summary>
		/// Writes all values to an XML stream
		/// </summary>
		/// <param name="context">Serialization context</param>
		/// <param name="rootTagOverride">Overrides the standard root tag. If set to null ignored.</param>
		/// <param name="defaultType">Type that will be assumed as standard, if not set all types will be marked</param>
		public virtual void WriteToXML(LowLevel.SerializationContext context, System.String rootTagOverride, System.Type defaultType)
		{

			if(rootTagOverride != null) context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else context.XmlTextWriter.WriteStartElement("MLTADescriptionPackage");

			// The type attribute is written only when defaultType is given and the runtime type
			// differs from it. With a null defaultType nothing is marked.
			if((defaultType != null && (this.GetType() != defaultType))) context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

			WriteToXMLElem(context);

			context.XmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// Write values that are specific for this type of Message to a XML stream
		/// </summary>
		/// <param name="context">Serialization context</param>
		protected virtual void WriteToXMLElem(LowLevel.SerializationContext context)
		{
			XMLTools.WriteMessageInElement(Root, context, "root", typeof(TorroVan.Messages.MLTASEQ));
			XMLTools.WriteMandatoryStringInElement(Database, context, "database");
			XMLTools.WriteMandatoryStringInElement(Version, context, "version");
			// The wrapper elements are written even for empty lists, so an empty list comes back
			// as an empty list.
			context.XmlTextWriter.WriteStartElement("languages");
			foreach(System.String item in Languages)
			{
				XMLTools.WriteMandatoryStringInElement(item, context, "language");

			}
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("userGroups");
			foreach(TorroVan.Messages.MLTAUserGroup item in UserGroups)
			{
				// A null entry in UserGroups throws here.
				item.WriteToXML(context, "userGroup", typeof(TorroVan.Messages.MLTAUserGroup));

			}
			context.XmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// Writes all values to a JSON stream
		/// </summary>
		/// <param name="context">Serialization context</param>
		/// <param name="defaultType">Type that will be assumed as standard, if not set all types will be marked</param>
		public virtual void WriteToJSON(LowLevel.SerializationContext context, System.Type defaultType)
		{
			// This overload writes a bare object with no property name, for use inside arrays. The
			// overload below writes the name first.
			context.JsonTextWriter.WriteStartObject();

			if((defaultType != null && (this.GetType() != defaultType))) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}

			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Writes all values to a JSON stream
		/// </summary>
		/// <param name="context">Serialization context</param>
		/// <param name="rootTagOverride">Overrides the standard root tag. If set to null ignored.</param>
		/// <param name="defaultType">Type that will be assumed as standard, if not set all types will be marked</param>
		public virtual void WriteToJSON(LowLevel.SerializationContext context, System.String rootTagOverride, System.Type defaultType)
		{
			if(rootTagOverride != null) context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else context.JsonTextWriter.WritePropertyName("MLTADescriptionPackage");

			context.JsonTextWriter.WriteStartObject();

			if((defaultType != null && (this.GetType() != defaultType))) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}

			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Write values that are specific for this type of Message to a JSON stream
		/// </summary>
		/// <param name="context">Serialization context</param>
		protected virtual void WriteToJSONElem(LowLevel.SerializationContext context)
		{
			JSONTools.WriteMessageInElement(Root, context, "root", typeof(TorroVan.Messages.MLTASEQ));
			JSONTools.WriteMandatoryStringInElement(Database, context, "database");
			JSONTools.WriteMandatoryStringInElement(Version, context, "version");
			context.JsonTextWriter.WritePropertyName("languages");
			context.JsonTextWriter.WriteStartArray();
			foreach(System.String item in Languages)
			{
				// Null languages are dropped from the JSON array, so the JSON array can be shorter
				// than the list.
				if(item != null) context.JsonTextWriter.WriteValue(item);
			}
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("userGroups");
			context.JsonTextWriter.WriteStartArray();
			foreach(TorroVan.Messages.MLTAUserGroup item in UserGroups)
			{
				item.WriteToJSON(context, typeof(TorroVan.Messages.MLTAUserGroup));
			}
			context.JsonTextWriter.WriteEndArray();
		}

		/// <summary>
		/// Read values from a JSON stream
		/// </summary>
		/// <param name="context">Deserialization context</param>
		public virtual void ReadFromJSON(LowLevel.DeserializationContext context)
		{
			// This expects the reader to be inside the object already. Each field reader consumes
			// its whole value, so the loop sees only this object's own EndObject.
			while(context.JsonTextReader.TokenType != JsonToken.EndObject){
				if(context.JsonTextReader.TokenType == JsonToken.PropertyName){
					// Skip passes over the whole value of an unknown property, including nested
					// objects and arrays.
					if(!ReadFromJSONElem(context)) context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}

		/// <summary>
		/// Read values that are specific for this type of Message from a JSON stream
		/// </summary>
		/// <param name="context">Deserialization context</param>
		protected virtual bool ReadFromJSONElem(LowLevel.DeserializationContext context)
		{
			// At this point the token is a property name, so Value holds the key and is not null.
			switch(context.JsonTextReader.Value.ToString())
			{
				case "root":
					// The reader is moved from the property name onto the value's first token
					// before the object is read.
					context.JsonTextReader.Read();
					Root = (TorroVan.Messages.MLTASEQ)JSONTools.ReadCompatibleObject(context, typeof(TorroVan.Messages.MLTASEQ));
					return true;
				case "database":
					Database = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				case "version":
					Version = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				case "languages":
					// As in XML, entries are appended to the existing list.
					JSONTools.ReadStringListInElement(Languages, context, "language");
					return true;
				case "userGroups":
					ListTools<TorroVan.Messages.MLTAUserGroup>.ReadListInJsonElement(UserGroups, context, "userGroup", typeof(TorroVan.Messages.MLTAUserGroup));
					return true;
			}

			return false;
		}
	} // class MLTADescriptionPackage

} // namespace TorroVan::Messages
