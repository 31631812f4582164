/*
 * Holds a routing action, an action that carries a list of conditions, each naming a target arc,
 * and moves it to and from XML and JSON. Inherited fields are handled by the base class, whose
 * readers and writers run before the conditions. Conditions are written inside a conditions
 * wrapper, as condition elements in XML and as an array of unnamed objects in JSON. On reading,
 * ListTools adds them to the existing list.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
	/// <summary>
	/// Defines a routing action that can be attached to an Action. A routing action is a rule to send declarations to a workflow.
	/// </summary>
	[Serializable]
	public class MActionRouting : MAction
	{
		/// <summary>
		/// Conditions that shall be fulfilled for this RouteAction to be applied.
		/// </summary>
		public System.Collections.Generic.IList<MActionRoutingCondition> Conditions = new System.Collections.Generic.List<MActionRoutingCondition>();

		/// <summary>
		/// The Conditions initializer runs before this body, so a new action starts with an empty
		/// list rather than null.
		/// </summary>
		public MActionRouting()
		{
			InitializeSpecificFields();
		}

		public MActionRouting(MActionRouting toCopy) : base(toCopy)
		{
			// The copy gets its own list, and each condition in it is a copy of the one in the
			// source, so changing one condition does not show in the other action.
			Conditions = new System.Collections.Generic.List<MActionRoutingCondition>();
			foreach (MActionRoutingCondition c in toCopy.Conditions)
			{
				// Each copy is built from the condition's runtime type, so subclasses keep their
				// class; that type needs a public constructor taking one condition. A null entry
				// in the source list throws here, because GetType is called on it.
				Conditions.Add((MActionRoutingCondition)Activator.CreateInstance(c.GetType(), c));
			}
		}

		#region Initialization & cloning

		public override void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}

		/// <summary>
		/// Sets nothing, so Initialize leaves the Conditions list and its contents as they were.
		/// </summary>
		private void InitializeSpecificFields()
		{
		}

		#endregion

		#region XML serialization

		/// <summary>
		/// Dispatches the direct children of the current element until the reader reaches that
		/// element's end tag; a self-closing element returns at once.
		/// </summary>
		public override void ReadFromXML(DeserializationContext context)
		{
			int depth = context.XmlTextReader.Depth + 1;

			if (context.XmlTextReader.IsEmptyElement)
			{
				return;
			}

			while (true)
			{
				context.XmlTextReader.Read();

				if (context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);

					if (!ReadFromXMLElem(context))
					{
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}

					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < depth)
				{
					break;
				}
			}
		}

		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			if (base.ReadFromXMLElem(context))
			{
				return true;
			}
			
			switch (context.XmlTextReader.Name)
			{
				case "conditions":
					// Reads the condition children of the conditions element into the existing
					// list instance, with MActionRoutingCondition as the expected type so a
					// subtype can be built.
					ListTools<MActionRoutingCondition>.ReadListInElement(Conditions, context, "condition", typeof(MActionRoutingCondition));
					return true;
				default:
					return false;
			}
		}

		public override void WriteToXML(SerializationContext context, string rootTagOverride = null, Type defaultType = null)
		{
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MActionRouting");
			}

			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}

			WriteToXMLElem(context);

			context.XmlTextWriter.WriteEndElement();
		}

		protected override void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);

			// The wrapper is written even when the list is empty, which gives an empty conditions
			// element.
			context.XmlTextWriter.WriteStartElement("conditions");
			
			foreach (MActionRoutingCondition e in Conditions)
			{
				// Passing the base condition type as the default means a subclass condition
				// carries an sdstype attribute naming its class.
				e.WriteToXML(context, "condition", typeof(MActionRoutingCondition));
			}

			context.XmlTextWriter.WriteEndElement();
		}

		#endregion
		
		#region JSON serialization		

		public override void WriteToJSON(SerializationContext context, Type defaultType = null)
		{
			context.JsonTextWriter.WriteStartObject();

			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}

			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		public override void WriteToJSON(SerializationContext context, string rootTagOverride = null, Type defaultType = null)
		{
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MActionRouting");
			}

			context.JsonTextWriter.WriteStartObject();

			if (defaultType != null && !defaultType.Equals(this.GetType()))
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

			context.JsonTextWriter.WritePropertyName("conditions");
			context.JsonTextWriter.WriteStartArray();

			foreach (MActionRoutingCondition e in Conditions)
			{
				// Array items cannot carry property names, so the unnamed overload is used; the
				// Type argument selects it over the overload that takes a root tag.
				e.WriteToJSON(context, typeof(MActionRoutingCondition));
			}

			context.JsonTextWriter.WriteEndArray();
		}

		/// <summary>
		/// Reads property by property until the action's EndObject; an unknown property has its
		/// whole value skipped, so a nested array or object cannot end the loop early.
		/// </summary>
		public override void ReadFromJSON(DeserializationContext context)
		{
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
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

		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context))
			{
				return true;
			}
			
			switch (context.JsonTextReader.Value.ToString())
			{
				case "conditions":
					// Reads the array value of this property into the existing list, building each
					// item as MActionRoutingCondition or a subtype.
					ListTools<MActionRoutingCondition>.ReadListInJsonElement(Conditions, context, "condition", typeof(MActionRoutingCondition));
					return true;
				default:
					return false;
			}
		}

		#endregion
	}
}
