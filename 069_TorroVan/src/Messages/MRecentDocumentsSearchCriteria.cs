using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
	/// <summary>
	/// Search criteria for a user's recently opened documents; sorting is by last access only, and
	/// the user is added to the inherited criteria.
	/// </summary>
	[Serializable]
	public class MRecentDocumentsSearchCriteria : MSearchCriteria
	{
		#region Constants

		// Declaration of sorting constants
		public const string SORTING_SORTCOLUMN_LAST_ACCESS = "LAST_ACCESS";

		#endregion

		public MCode User;

		/// <summary>
		/// Lists every allowed sort column; a new sort constant must be added here too to count as
		/// valid. This is an instance field, so each criteria object holds its own array.
		/// </summary>
		public string[] ALL_SORTING_SORTCOLUMN = new string[]
		{
			SORTING_SORTCOLUMN_LAST_ACCESS
		};

		/// <summary>
		/// Constructor
		/// </summary>
		public MRecentDocumentsSearchCriteria() : base() 
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="toCopy">Object to copy</param>
		public MRecentDocumentsSearchCriteria(MRecentDocumentsSearchCriteria toCopy) : base(toCopy)
		{
			// The user code is recreated with its own runtime type's copy constructor, so the copy
			// does not share it with the original; null stays null.
			this.User = toCopy.User != null ? (MCode)Activator.CreateInstance(toCopy.User.GetType(), toCopy.User) : null;
		}

		/// <summary>
		/// Field default value setting
		/// </summary>
		public override void Initialize()
		{
			// Base call
			base.Initialize();

			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}

		/// <summary>
		/// XML deserialization
		/// </summary>
		/// <param name="context">XML deserialization context</param>
		public override void ReadFromXML(DeserializationContext context)
		{
			// Only elements exactly one level below the current element are treated as fields.
			int idx_element = context.XmlTextReader.Depth + 1;

			// If the current element is Empty, just goes to the next element
			if (context.XmlTextReader.IsEmptyElement)
			{
				// A self-closing element has nothing to read, and reading on would enter the next
				// sibling.
				return;
			}

			while (true)
			{
				context.XmlTextReader.Read();

				if (context.XmlTextReader.Depth == idx_element && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					// Warnings raised while reading the field are logged under this tag name; the
					// context is always popped after the field.
					context.ErrorBag.PushContext(context.XmlTextReader.Name);

					if (!ReadFromXMLElem(context))
                    {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }

					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < idx_element)
				{
					// Dropping below the child depth means the closing tag of this element was
					// passed.
					break;
				}
			}
		}

		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			// Base call
			if (base.ReadFromXMLElem(context))
			{
				return true;
			}

			switch (context.XmlTextReader.Name)
			{
				// Reading field User
				case "user":
				{
					User = (MCode)XMLTools.ReadCompatibleObject(context, typeof (MCode));
					return true;
				}
			}

			return false;
		}

		/// <summary>
		/// Writes the current element in XML
		/// </summary>
		/// <param name="context">XML serialization context</param>
		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MRecentDocumentsSearchCriteria");
			}

			if ((defaultType != null) && (!defaultType.Equals(GetType())))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			}

			WriteToXMLElem(context);

			context.XmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// Writes the current element in XML
		/// </summary>
		/// <param name="context">XML serialization context</param>
		protected override void WriteToXMLElem(SerializationContext context)
		{
			// Base call
			base.WriteToXMLElem(context);

			// Writing field User
			XMLTools.WriteMessageInElement(User, context, "user", typeof(MCode));
		}

		/// <summary>
		/// Writes the current element in JSON
		/// </summary>
		/// <param name="context">JSON serialization context</param>
		public override void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			
			if ((defaultType != null) && (!defaultType.Equals(GetType())))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}

			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Writes the current element in JSON
		/// </summary>
		/// <param name="context">JSON serialization context</param>
		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MRecentDocumentsSearchCriteria");
			}
			
			context.JsonTextWriter.WriteStartObject();

			if ((defaultType != null) && (!defaultType.Equals(GetType())))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}

			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Writes the current element in JSON
		/// </summary>
		/// <param name="context">JSON serialization context</param>
		protected override void WriteToJSONElem(SerializationContext context)
		{
			// Base call
			base.WriteToJSONElem(context);

			// Writing field User
			JSONTools.WriteMessageInElement(User, context, "user", typeof(MCode));
		}

		/// <summary>
		/// JSON deserialization
		/// </summary>
		/// <param name="context">JSON deserialization context</param>
		public override void ReadFromJSON(DeserializationContext context)
		{
			// Reads properties until the object's closing brace; unknown properties are skipped
			// with their whole value.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if ((context.JsonTextReader.TokenType == JsonToken.PropertyName) && (!ReadFromJSONElem(context)))
				{
					context.JsonTextReader.Skip();
				}

				context.JsonTextReader.Read();
			}
		}

		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			// Base call
			if (base.ReadFromJSONElem(context))
			{
				return true;
			}

			switch (context.JsonTextReader.Value.ToString())
			{
				// Reading field User
				case "user":
				{
					// The reader is moved onto the value before the object reader is called.
					context.JsonTextReader.Read();
					User = (MCode)JSONTools.ReadCompatibleObject(context, typeof (MCode));
					return true;
				}
			}

			return false;
		}
	}
}
