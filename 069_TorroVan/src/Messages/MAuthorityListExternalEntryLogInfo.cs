/*
 * Holds five optional value-change records (the source table and the name, language, label and
 * description columns) and moves them to and from XML and JSON. The copy constructor rebuilds each
 * non-null record through a constructor of that record's own runtime type, so an instance of a
 * subclass stays a subclass. The readers walk the children of the current element or object and
 * pass each one, by name, to ReadFromXMLElem or ReadFromJSONElem, which subclasses override and
 * extend. The writers open the element or object, add an sdstype marker when needed, then call
 * WriteToXMLElem or WriteToJSONElem. Because reading dispatches on names, the order of children in
 * the input does not matter.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
	///<summary>
	/// Log information on value changes of an external authority list entry:
	/// the source table and the name, language, label and description columns.
	///</summary>
	[Serializable]
	public class MAuthorityListExternalEntryLogInfo : IMessage
	{
		#region Specific members

		///<summary>
		/// Value change information of the source table.
		///</summary>
		public MValueChangeInfo Table;

		///<summary>
		/// Value change information of the name column.
		/// </summary>
		public MValueChangeInfo NameColumn;

		///<summary>
		/// Value change information of the language column.
		/// </summary>
		public MValueChangeInfo LanguageColumn;

		///<summary>
		/// Value change information of the label column.
		/// </summary>
		public MValueChangeInfo LabelColumn;

		///<summary>
		/// Value change information of the description column.
		/// </summary>
		public MValueChangeInfo DescriptionColumn;

		#endregion


		#region Constructors

		/// <summary>
		/// InitializeSpecificFields has no body, so a new instance has all five records null.
		/// </summary>
		public MAuthorityListExternalEntryLogInfo()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// toCopy must not be null. Activator.CreateInstance passes each record to a constructor of
		/// its runtime type that accepts it. A null record stays null in the copy.
		/// </summary>
		public MAuthorityListExternalEntryLogInfo(MAuthorityListExternalEntryLogInfo toCopy)
		{
			Table = (toCopy.Table != null) ? (MValueChangeInfo)Activator.CreateInstance(toCopy.Table.GetType(), new object[]{toCopy.Table}) : null;

			NameColumn = (toCopy.NameColumn != null) ? (MValueChangeInfo)Activator.CreateInstance(toCopy.NameColumn.GetType(), new object[]{toCopy.NameColumn}) : null;

			LanguageColumn = (toCopy.LanguageColumn != null) ? (MValueChangeInfo)Activator.CreateInstance(toCopy.LanguageColumn.GetType(), new object[]{toCopy.LanguageColumn}) : null;

			LabelColumn = (toCopy.LabelColumn != null) ? (MValueChangeInfo)Activator.CreateInstance(toCopy.LabelColumn.GetType(), new object[]{toCopy.LabelColumn}) : null;

			DescriptionColumn = (toCopy.DescriptionColumn != null) ? (MValueChangeInfo)Activator.CreateInstance(toCopy.DescriptionColumn.GetType(), new object[]{toCopy.DescriptionColumn}) : null;
		}

		/// <summary>
		/// This is virtual so that subclasses can chain a reset. Here it only calls the empty
		/// InitializeSpecificFields, so the fields are left unchanged.
		/// </summary>
		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}
		private void InitializeSpecificFields()
		{
		}

		#endregion


		#region Accessors

		#endregion


		#region Xml read/write

		/// <summary>
		/// The reader must be on this object's start tag. Children sit one level deeper: with the
		/// element at depth 2, the loop handles elements at depth 3 and stops on the first node
		/// back at depth 2 or less, which is this element's end tag.
		/// </summary>
		public virtual void ReadFromXML(DeserializationContext context)
		{
			int startDepth = context.XmlTextReader.Depth + 1;
			// An empty element such as <info/> has no children and no end tag, so reading on would
			// consume the parent's following nodes.
			if (context.XmlTextReader.IsEmptyElement)
			{
				
				return;
			}

			while (true)
			{
				context.XmlTextReader.Read();

				// Only direct child elements are dispatched. Text, whitespace, end tags and deeper
				// nodes are passed over by later reads.
				if (context.XmlTextReader.Depth == startDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					// The tag name is pushed so that any warning logged while reading the child is
					// recorded under it. It is popped whether or not the tag was known.
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if ( ! ReadFromXMLElem(context))
					{
						// An unknown child is reported but does not stop reading. Its content is
						// then stepped over node by node, since none of it is a direct child
						// element.
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					context.ErrorBag.PopContext();
					continue;
				}

				if (context.XmlTextReader.Depth < startDepth)
				{
					break;
				}
			}
		}

		/// <summary>
		/// Returns true when the tag is one of the five known names and its record was read. A
		/// false result lets the caller, or an overriding subclass, treat the tag as unknown.
		/// </summary>
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			switch (context.XmlTextReader.Name)
			{
				case "table":
					Table = (MValueChangeInfo)XMLTools.ReadCompatibleObject(context, typeof (MValueChangeInfo));
					return true;
				case "nameColumn":
					NameColumn = (MValueChangeInfo)XMLTools.ReadCompatibleObject(context, typeof (MValueChangeInfo));
					return true;
				case "languageColumn":
					LanguageColumn = (MValueChangeInfo)XMLTools.ReadCompatibleObject(context, typeof (MValueChangeInfo));
					return true;
				case "labelColumn":
					LabelColumn = (MValueChangeInfo)XMLTools.ReadCompatibleObject(context, typeof (MValueChangeInfo));
					return true;
				case "descriptionColumn":
					DescriptionColumn = (MValueChangeInfo)XMLTools.ReadCompatibleObject(context, typeof (MValueChangeInfo));
					return true;
				default:
					return false;
			}
		}

		public virtual void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MAuthorityListExternalEntryLogInfo");
			}

			// The marker is written only when defaultType is non-null and differs from the runtime
			// type. It holds the simple class name, without namespace.
			if (defaultType != null && ! defaultType.Equals(this.GetType()))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}
			WriteToXMLElem(context);
			
			context.XmlTextWriter.WriteEndElement();
		}

		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			XMLTools.WriteMessageInElement(Table, context, "table", typeof(MValueChangeInfo));
			XMLTools.WriteMessageInElement(NameColumn, context, "nameColumn", typeof(MValueChangeInfo));
			XMLTools.WriteMessageInElement(LanguageColumn, context, "languageColumn", typeof(MValueChangeInfo));
			XMLTools.WriteMessageInElement(LabelColumn, context, "labelColumn", typeof(MValueChangeInfo));
			XMLTools.WriteMessageInElement(DescriptionColumn, context, "descriptionColumn", typeof(MValueChangeInfo));
		}

		#endregion


		#region Json read/write

		/// <summary>
		/// Writes a nameless object, for use as an array item or as the value after a property name
		/// the caller has already written.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();

			if (defaultType != null && ! defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Writes a named member of an enclosing object: first the property name, then the object.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MAuthorityListExternalEntryLogInfo");
			}
			context.JsonTextWriter.WriteStartObject();

			if (defaultType != null && ! defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();
		}

		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			JSONTools.WriteMessageInElement(Table, context, "table", typeof(MValueChangeInfo));
			JSONTools.WriteMessageInElement(NameColumn, context, "nameColumn", typeof(MValueChangeInfo));
			JSONTools.WriteMessageInElement(LanguageColumn, context, "languageColumn", typeof(MValueChangeInfo));
			JSONTools.WriteMessageInElement(LabelColumn, context, "labelColumn", typeof(MValueChangeInfo));
			JSONTools.WriteMessageInElement(DescriptionColumn, context, "descriptionColumn", typeof(MValueChangeInfo));
		}

		/// <summary>
		/// Loops until this object's closing brace. A known property is read by ReadFromJSONElem,
		/// and an unknown one has its value skipped. Either way the loop then advances one token,
		/// so a handler must stop on the last token of its value.
		/// </summary>
		public virtual void ReadFromJSON(DeserializationContext context)
		{
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					if ( ! ReadFromJSONElem(context))
					{
						// Skip on a property name moves past that property's whole value,
						// including nested objects.
						context.JsonTextReader.Skip();
					}
				}
				context.JsonTextReader.Read();
			}
		}

		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			// Value holds the property name here, because the caller only calls this method on a
			// PropertyName token.
			switch (context.JsonTextReader.Value.ToString())
			{
				case "table":
					// Moves from the property name onto its value before the value is read.
					context.JsonTextReader.Read();
					Table = (MValueChangeInfo)JSONTools.ReadCompatibleObject(context, typeof (MValueChangeInfo));
					return true;
				case "nameColumn":
					context.JsonTextReader.Read();
					NameColumn = (MValueChangeInfo)JSONTools.ReadCompatibleObject(context, typeof (MValueChangeInfo));
					return true;
				case "languageColumn":
					context.JsonTextReader.Read();
					LanguageColumn = (MValueChangeInfo)JSONTools.ReadCompatibleObject(context, typeof (MValueChangeInfo));
					return true;
				case "labelColumn":
					context.JsonTextReader.Read();
					LabelColumn = (MValueChangeInfo)JSONTools.ReadCompatibleObject(context, typeof (MValueChangeInfo));
					return true;
				case "descriptionColumn":
					context.JsonTextReader.Read();
					DescriptionColumn = (MValueChangeInfo)JSONTools.ReadCompatibleObject(context, typeof (MValueChangeInfo));
					return true;
				default:
					return false;
			}
		}

		#endregion
	}
}
