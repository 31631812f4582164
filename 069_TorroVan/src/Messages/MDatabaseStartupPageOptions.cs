/*
 * Carries a database's startup page settings (a computation mode code, a script and a page) and
 * moves them to and from XML and JSON. This class is the root of its own hierarchy: its read and
 * write methods are virtual, and its per-field hooks call no base. A subclass therefore extends it
 * by overriding the hooks and calling these first. The public XML and JSON entry points handle the
 * enclosing element or object and leave the fields to the hooks.
 */
using System;
using System.Xml;
using System.Runtime.InteropServices;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using TorroVan.LowLevel;


namespace TorroVan.Messages
{
	[System.SerializableAttribute()]
	public class
	MDatabaseStartupPageOptions : IMessage
	{
		/// <summary>
		/// Single-letter codes for the PageComputation modes. Nothing here checks PageComputation
		/// against them, so any string read from XML or JSON is stored as it is.
		/// </summary>
		public static readonly string	PAGECOMPUTATION_DISABLED = "D";
		public static readonly string	PAGECOMPUTATION_CONSTANT = "C";
		public static readonly string	PAGECOMPUTATION_SCRIPT = "S";
		public string		PageComputation;
		public string		Script;
		public string		StartupPage;
		/// <summary>
		/// Lists the three mode codes in disabled, constant, script order; being static readonly,
		/// the array reference is fixed, but its items can still be replaced.
		/// </summary>
		public static readonly string[]	ALL_PAGECOMPUTATION =
			new string[]
			{
				PAGECOMPUTATION_DISABLED,
				PAGECOMPUTATION_CONSTANT,
				PAGECOMPUTATION_SCRIPT,
			};
		public
		MDatabaseStartupPageOptions() : base()
		{
			InitializeSpecificFields();
		}
		/// <summary>
		/// Copies the three strings; since strings are immutable, the copy and the source stay
		/// independent.
		/// </summary>
		public
		MDatabaseStartupPageOptions(MDatabaseStartupPageOptions toCopy) : base()
		{
			PageComputation = toCopy.PageComputation;
			Script = toCopy.Script;
			StartupPage = toCopy.StartupPage;
		}
		public virtual void
		Initialize()
		{
			InitializeSpecificFields();
		}
		void
		InitializeSpecificFields()
		{
		}

		// ------------------------
		//	XML Deserialization
		// ------------------------

		public virtual void
		ReadFromXML(DeserializationContext	context)
		{
			// For example, a root element at depth 2 gives children at depth 3. The loop ends when
			// the depth drops back below 3 at the end tag, and a self-closing root returns before
			// any read.
			int	curdepth = context.XmlTextReader.Depth+1;

			if (context.XmlTextReader.IsEmptyElement)
			{
				return;
			}
			while(true)
			{
				context.XmlTextReader.Read();

				// The nested nodes of an unrecognized child are deeper than this level, so they
				// are passed over without further warnings.
				if (context.XmlTextReader.Depth == curdepth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!ReadFromXMLElem(context))
					{
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < curdepth)
				{
					break;
				}
			}
		}
		protected virtual bool
		ReadFromXMLElem(DeserializationContext context)
		{
			// Returns true when the tag is consumed. False tells ReadFromXML to warn and lets
			// overriding subclasses try their own tags.
			switch (context.XmlTextReader.Name)
			{
			case "pageComputation":
				PageComputation = XMLTools.ReadOptionalStringInElement(context);
				return true;
			case "script":
				Script = XMLTools.ReadOptionalStringInElement(context);
				return true;
			case "startupPage":
				StartupPage = XMLTools.ReadOptionalStringInElement(context);
				return true;
			}
			return false;
		}

		// ------------------------
		//	XML Serialization
		// ------------------------

		public virtual void
		WriteToXML(SerializationContext context, [Optional] string rootTagOverride, [Optional] Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MDatabaseStartupPageOptions");
			}

			// Records the runtime type name when it differs from the type the caller expects,
			// marking a subclass instance written where this class is expected.
			if (defaultType != null && ! defaultType.Equals(this.GetType()))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype",  this.GetType().Name);
			}

			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		
		protected virtual void
		WriteToXMLElem(SerializationContext context)
		{
			// Fields are written in this order, but reading matches by tag name, so the order does
			// not matter when reading back.
			XMLTools	.WriteOptionalStringInElement(PageComputation, context, "pageComputation");
			XMLTools	.WriteOptionalStringInElement(Script, context, "script");
			XMLTools	.WriteOptionalStringInElement(StartupPage, context, "startupPage");
		}

		// -------------------------
		//	JSON Serialization
		// -------------------------

		public virtual void
		WriteToJSON(SerializationContext context, [Optional] Type defaultType)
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
		/// Writes the property name (the override or the class name) and then the object, so the
		/// writer must already be inside an open object.
		/// </summary>
		public virtual void
		WriteToJSON(SerializationContext context, string rootTagOverride, [Optional] Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MDatabaseStartupPageOptions");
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
		
		protected virtual void
		WriteToJSONElem(SerializationContext context)
		{
			JSONTools	.WriteOptionalStringInElement(PageComputation, context, "pageComputation");
			JSONTools	.WriteOptionalStringInElement(Script, context, "script");
			JSONTools	.WriteOptionalStringInElement(StartupPage, context, "startupPage");
		}

		// ------------------------
		//	JSON Deserialization
		// ------------------------

		public virtual void
		ReadFromJSON(DeserializationContext context)
		{
			// Stops at the first EndObject the loop sees. Unknown properties are skipped whole, so
			// a nested object's EndObject cannot end the loop early.
			while(context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					if (! ReadFromJSONElem(context))
					{
						context.JsonTextReader.Skip();
					}
				}
				context.JsonTextReader.Read();
			}
		}

		protected virtual bool
		ReadFromJSONElem(DeserializationContext context)
		{
			// The reader is on a PropertyName token here, whose value is the name; ReadFromJSON
			// calls this only in that state.
			switch (context.JsonTextReader.Value.ToString())
			{
			case "pageComputation":
				PageComputation = JSONTools.ReadOptionalStringInElement(context);
				return true;
			case "script":
				Script = JSONTools.ReadOptionalStringInElement(context);
				return true;
			case "startupPage":
				StartupPage = JSONTools.ReadOptionalStringInElement(context);
				return true;
			}
			return false;
		}
	}	// MDatabaseStartupPageOptions

}
