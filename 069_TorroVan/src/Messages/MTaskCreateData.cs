/*
 * Holds the data for creating a task: the date, priority, progress, description and recall fields
 * inherited from MTaskData, plus three MCode values for type, object and operator. Each
 * serialization method delegates to MTaskData first and then handles the three codes, so the seven
 * inherited fields come before type, object and operator in XML and JSON output. Reading
 * dispatches by tag or property name, trying base names first. None of the three names here is
 * among MTaskData's seven, so the base never claims them. The copy constructor copies the
 * inherited fields through MTaskData and rebuilds each code as a new object of its runtime type.
 */
namespace TorroVan.Messages
{	/// La structure des donnees de creation d'une nouvelle tache. Ces donnees viennent completer
	/// celles de la structure <code>TorroVan.Messages.MTaskData</code> avec a minima le type
	/// et l'objet de la tache a creer.
	/// Le champ operateur doit etre renseigne (voir les valeurs standards dans
	///  <code>TorroVan.Messages.MTask</code>) mais n'a aucun effet. C'est l'operateur connecte en session
	/// qui sera considere comme createur.

	[global::System.Serializable()]
	public class MTaskCreateData : MTaskData
	{
		#region DATA
		
		/// Le code type de ressource couverte par cette tache.
		public MCode Type;

		/// Le code objet de la ressource concernee par la tache.
		public MCode Object;

		/// Le code operateur a l'initiative de la tache. Ce code doit etre renseigne
		/// mais n'a aucun effet. C'est l'operateur connecte en session qui sera
		/// considere comme createur de la tache.
		public MCode Operator;
		#endregion
		
		#region CONSTRUCTOR
		/// <summary>
		/// base() runs MTaskData's own setup before this empty one.
		/// </summary>
		public MTaskCreateData()
			: base()
		{
			this.InitializeSpecificFields();
		}
		
		/// <summary>
		/// toCopy must not be null, because MTaskData's copy constructor dereferences it first and
		/// would throw NullReferenceException.
		/// </summary>
		public MTaskCreateData(MTaskCreateData toCopy)
			: base(toCopy)
		{															
			// Each code is rebuilt through a constructor of its runtime type that takes the
			// source, so a subclass stays a subclass and the copy does not share the object. A
			// null code stays null.
			this.Type = (toCopy.Type == null) ? null : (MCode)global::System.Activator.CreateInstance(toCopy.Type.GetType(), toCopy.Type);
			this.Object = (toCopy.Object == null) ? null : (MCode)global::System.Activator.CreateInstance(toCopy.Object.GetType(), toCopy.Object);
			this.Operator = (toCopy.Operator == null) ? null : (MCode)global::System.Activator.CreateInstance(toCopy.Operator.GetType(), toCopy.Operator);
			
		}
		
		#endregion
		
		#region INITIALIZATION
		
		public override void Initialize()
		{
			// Re-runs MTaskData's initialization, then this class's empty step, so values set
			// earlier are left in place.
			base.Initialize();
			
			this.InitializeSpecificFields();
		}
		
		private void InitializeSpecificFields()
		{
		}
		
		#endregion
				

		
		#region SERIALIZATION
				
		public override void ReadFromXML(TorroVan.LowLevel.DeserializationContext context)
		{
			// Child elements sit one level below the current node, and the loop ends at the first
			// node above that level, which is this element's end tag.
			int currentDepth = context.XmlTextReader.Depth + 1;
			
			// An empty element has no children and no end tag to consume.
			if (context.XmlTextReader.IsEmptyElement)
				return;
			
			while (true)
			{
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == currentDepth && 
					context.XmlTextReader.NodeType == global::System.Xml.XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					
					// An unknown tag only produces a warning. Its inner nodes are deeper than
					// currentDepth and are passed over by the else branch.
					if (!this.ReadFromXMLElem(context))					
						context.ErrorBag.AddEntry(LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
					
					context.ErrorBag.PopContext();
				}
				else
				{
					if (context.XmlTextReader.Depth < currentDepth)
						break;
				}
			}
		}
		
		/// <summary>
		/// Example: &lt;priority&gt; is claimed by MTaskData and returns true there. &lt;type&gt;
		/// falls through the base switch to the first branch here. &lt;foo&gt; reaches the final
		/// false.
		/// </summary>
		protected override bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context)
		{
			if (base.ReadFromXMLElem(context)) // le parent class a detecté le tag
				return true;
			else if (context.XmlTextReader.Name == "type")
			{
				// If the helper returns a non-null object that is not an MCode, the cast throws
				// InvalidCastException.
				this.Type = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
			}
			else if (context.XmlTextReader.Name == "object")
			{
				this.Object = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
			}
			else if (context.XmlTextReader.Name == "operator")
			{
				this.Operator = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
			}
			return false;
		}
		
		
		public override void WriteToXML(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType) 
		{
			if (rootTagOverride != null)			
				context.XmlTextWriter.WriteStartElement(rootTagOverride);			
			else						
				context.XmlTextWriter.WriteStartElement("MTaskCreateData"); 			
						
			// Writes the short runtime type name only when it differs from the expected type. It
			// must come before the child elements, since XmlWriter accepts attributes only before
			// child content.
			if (defaultType != null && !defaultType.Equals(this.GetType()))			
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);			

			this.WriteToXMLElem(context);
		
			context.XmlTextWriter.WriteEndElement();
			
		}
		
		protected override void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context) 
		{
			// The resulting element order is opportunDate, limit1Date, limit2Date, priority,
			// complete, description, recall, then type, object and operator.
			base.WriteToXMLElem(context);
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.Type, context, "type", typeof(MCode));
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.Object, context, "object", typeof(MCode));
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.Operator, context, "operator", typeof(MCode));
		} 
		
		public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, System.Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			this.WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		} 
		
		/// <summary>
		/// The property name is written first, so the writer must already be inside an open JSON
		/// object.
		/// </summary>
		public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MTaskCreateData");
			}
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			this.WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		} 
		
		protected override void WriteToJSONElem(TorroVan.LowLevel.SerializationContext context) 
		{
			base.WriteToJSONElem(context);
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.Type, context, "type", typeof(MCode));
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.Object, context, "object", typeof(MCode));
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.Operator, context, "operator", typeof(MCode));
		} 
		
		
		/// <summary>
		/// Loops until this object's EndObject, skipping each unknown property together with its
		/// entire value.
		/// </summary>
		public override void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context)
		{
			// prepared for nested object
			while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
				{
					if (!this.ReadFromJSONElem(context))
					{
						context.JsonTextReader.Skip();
					}
				}
				context.JsonTextReader.Read();
			}
		}
		
		protected override bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context))
			{
				return true;
			}
			
			// Value is the property name at this point, since ReadFromJSON calls this only on a
			// PropertyName token.
			switch (context.JsonTextReader.Value.ToString())
			{
				case "type":
					// Moves from the property name onto its value before the helper reads the
					// code.
					context.JsonTextReader.Read();
					this.Type = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "object":
					context.JsonTextReader.Read();
					this.Object = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "operator":
					context.JsonTextReader.Read();
					this.Operator = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				default:
					return false;
			}
		}
		#endregion

	}
}
