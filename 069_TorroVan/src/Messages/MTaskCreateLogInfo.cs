/*
 * Carries the logging detail for a task creation, adding one optional parent task code to the
 * fields of MLoggingDetail. Serialization follows the same pattern as MTaskData: the base class
 * handles its part first, then the parentTaskCode element or property is written or read. Unknown
 * XML tags produce a warning, and unknown JSON properties are skipped with their values.
 */
namespace TorroVan.Messages
{	/// La structure descriptive des informations de creation d'une tache.

	[global::System.Serializable()]
	public class MTaskCreateLogInfo : MLoggingDetail
	{
		#region DATA
		
		/// Le code parent de la tache, s'il existe.
		public MCode ParentTaskCode;
		#endregion
		
		#region CONSTRUCTOR
		public MTaskCreateLogInfo()
			: base()
		{
			this.InitializeSpecificFields();
		}
		
		/// <summary>
		/// toCopy must not be null. The parent code is rebuilt through a constructor of its runtime
		/// type that takes the source, so the copy owns a separate MCode of the same class. A null
		/// code stays null.
		/// </summary>
		public MTaskCreateLogInfo(MTaskCreateLogInfo toCopy)
			: base(toCopy)
		{															
			this.ParentTaskCode = (toCopy.ParentTaskCode == null) ? null : (MCode)global::System.Activator.CreateInstance(toCopy.ParentTaskCode.GetType(), toCopy.ParentTaskCode);
			
		}
		
		#endregion
		
		#region INITIALIZATION
		
		/// <summary>
		/// Base initialization runs before the empty local step, and ParentTaskCode is not reset.
		/// </summary>
		public override void Initialize()
		{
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
			// Children are read one level below the current node, and reaching a shallower node,
			// this element's end tag, stops the loop.
			int currentDepth = context.XmlTextReader.Depth + 1;
			
			// A self-closing element has nothing to read and no end tag to wait for.
			if (context.XmlTextReader.IsEmptyElement)
				return;
			
			while (true)
			{
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == currentDepth && 
					context.XmlTextReader.NodeType == global::System.Xml.XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					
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
		/// Anything the base does not claim and that is not parentTaskCode returns false, which
		/// ReadFromXML turns into a warning.
		/// </summary>
		protected override bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context)
		{
			if (base.ReadFromXMLElem(context)) // le parent class a detecté le tag
				return true;
			else if (context.XmlTextReader.Name == "parentTaskCode")
			{
				this.ParentTaskCode = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
			}
			return false;
		}
		
		
		public override void WriteToXML(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType) 
		{
			if (rootTagOverride != null)			
				context.XmlTextWriter.WriteStartElement(rootTagOverride);			
			else						
				context.XmlTextWriter.WriteStartElement("MTaskCreateLogInfo"); 			
						
			// Adds sdstype with the short runtime type name only for a type that differs from
			// defaultType. It comes before the children, because XmlWriter does not accept
			// attributes after child content.
			if (defaultType != null && !defaultType.Equals(this.GetType()))			
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);			

			this.WriteToXMLElem(context);
		
			context.XmlTextWriter.WriteEndElement();
			
		}
		
		protected override void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context) 
		{
			// The base fields are written before parentTaskCode, in both XML and JSON.
			base.WriteToXMLElem(context);
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.ParentTaskCode, context, "parentTaskCode", typeof(MCode));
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
		
		public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MTaskCreateLogInfo");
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
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.ParentTaskCode, context, "parentTaskCode", typeof(MCode));
		} 
		
		
		/// <summary>
		/// Runs from the current token up to this object's EndObject, skipping unknown properties
		/// together with their values.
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
			
			switch (context.JsonTextReader.Value.ToString())
			{
				case "parentTaskCode":
					// Advances from the property name to the value before reading the code.
					context.JsonTextReader.Read();
					this.ParentTaskCode = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				default:
					return false;
			}
		}
		#endregion

	}
}
