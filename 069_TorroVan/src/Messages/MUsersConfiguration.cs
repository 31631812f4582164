/*
 * Holds user settings (a welcome email switch, nested scripting options, two panel mode strings,
 * two sizes and an MCode index model) and converts them to and from XML and JSON in the same
 * pattern as MUserScriptingOptions. Scalar fields go through the XMLTools and JSONTools helpers;
 * the two nested objects are written with WriteMessageInElement and read with
 * ReadCompatibleObject, each given the field's declared type. The copy constructor duplicates both
 * nested objects instead of sharing them.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;


namespace TorroVan.Messages {
	[Serializable]
	public class MUsersConfiguration : IMessage 
	{
		
		public static readonly string LEFTPANELMODE_STATE_OPEN = "LP_OPEN";
		public static readonly string LEFTPANELMODE_STATE_CLOSED = "LP_CLOSED";
		public static readonly string LEFTPANELMODE_STATE_SAVE = "LP_SAVE";
		/// <summary>
		/// Lists the three LeftPanelMode values; reading does not check the field against this
		/// array, so any string is kept.
		/// </summary>
		public static readonly string[] ALL_LEFTPANELMODE = { LEFTPANELMODE_STATE_OPEN, LEFTPANELMODE_STATE_CLOSED, LEFTPANELMODE_STATE_SAVE};
		
		public static readonly string SEARCHPANELMODE_STATE_OPEN = "SP_OPEN";
		public static readonly string SEARCHPANELMODE_STATE_CLOSED = "SP_CLOSED";
		public static readonly string SEARCHPANELMODE_STATE_CLOSED_AFTER_SEARCH = "SP_CLOSE_AFTER_SEARCH";
		public static readonly string SEARCHPANELMODE_STATE_SAVE = "SP_SAVE";
		/// <summary>
		/// Lists the four SearchPanelMode values; like the left panel list, it is not consulted
		/// when the field is read.
		/// </summary>
		public static readonly string[] ALL_SEARCHPANELMODE = { SEARCHPANELMODE_STATE_OPEN, SEARCHPANELMODE_STATE_CLOSED, SEARCHPANELMODE_STATE_CLOSED_AFTER_SEARCH, SEARCHPANELMODE_STATE_SAVE};
		
		public bool SendCreationWelcomeEmail;
		/// <summary>
		/// May be null; both copy and write handle it, passing the declared type
		/// MUserScriptingOptions so a subclass can be told apart.
		/// </summary>
		public MUserScriptingOptions Scripting;
		public string LeftPanelMode; // Enum of ["LP_OPEN", "LP_CLOSED", "LP_SAVE"]
		public string SearchPanelMode; // Enum of ["SP_OPEN", "SP_CLOSED", "SP_CLOSE_AFTER_SEARCH", "SP_SAVE"]
		/// <summary>
		/// No range is enforced in this class: a zero or negative value read from XML or JSON is
		/// stored unchanged, as is RecentDocumentsSize.
		/// </summary>
		public int PageSize;
		public int RecentDocumentsSize;
		public MCode IndexModel;

		public MUsersConfiguration()
			: base()
		{
			
			InitializeSpecificFields();
		}
		
		// Copy constructor
		public MUsersConfiguration ( MUsersConfiguration toCopy ) 
		: base()
		{
			SendCreationWelcomeEmail = toCopy.SendCreationWelcomeEmail;
			// Builds a new object of the same runtime type by passing the source to that type's
			// constructor, which for MUserScriptingOptions is its copy constructor; a type lacking
			// such a public constructor makes Activator throw.
			Scripting = toCopy.Scripting != null ? (MUserScriptingOptions)Activator.CreateInstance(toCopy.Scripting.GetType(), toCopy.Scripting) : null;
			LeftPanelMode = toCopy.LeftPanelMode;
			SearchPanelMode = toCopy.SearchPanelMode;
			PageSize = toCopy.PageSize;
			RecentDocumentsSize = toCopy.RecentDocumentsSize;
			// Same copy rule as Scripting, so the runtime type of IndexModel needs a public
			// constructor taking the source instance.
			IndexModel = toCopy.IndexModel != null ? (MCode)Activator.CreateInstance(toCopy.IndexModel.GetType(), toCopy.IndexModel) : null;
		}
		
		public virtual void Initialize ()
		{
			InitializeSpecificFields();
		}
		
		void InitializeSpecificFields()
		{
		}

		/// <summary>
		/// Same depth-based walk as MUserScriptingOptions.ReadFromXML; nested scripting and
		/// indexModel elements are read by their helpers, and deeper nodes are passed over.
		/// </summary>
		public virtual void ReadFromXML(DeserializationContext context)
		{
			int initDepth = context.XmlTextReader.Depth + 1;

			if (context.XmlTextReader.IsEmptyElement)
				return;
			
			while(true)
			{
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == initDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < initDepth)
					break;
			}
		}
		
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			switch(context.XmlTextReader.Name)
			{
				case "sendCreationWelcomeEmail":
					SendCreationWelcomeEmail = XMLTools.ReadMandatoryBoolInElement(context);
					return true;
					
				case "scripting":
					// ReadCompatibleObject receives the expected base type, and the cast requires
					// that whatever it returns is an MUserScriptingOptions or a subclass.
					Scripting = (MUserScriptingOptions)XMLTools.ReadCompatibleObject(context, typeof(MUserScriptingOptions));
					return true;
					
				case "leftPanelMode":
					LeftPanelMode = XMLTools.ReadMandatoryStringInElement(context);
					return true;
					
				case "searchPanelMode":
					SearchPanelMode = XMLTools.ReadMandatoryStringInElement(context);
					return true;
					
				case "pageSize":
					PageSize = XMLTools.ReadMandatoryIntInElement(context);
					return true;
					
				case "recentDocumentsSize":
					RecentDocumentsSize = XMLTools.ReadMandatoryIntInElement(context);
					return true;
					
				case "indexModel":
					IndexModel = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
			}
			return false;
		}
		
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MUsersConfiguration");
			// A subclass written where MUsersConfiguration is expected gets sdstype set to its
			// short class name.
			if (defaultType != null && !defaultType.Equals(GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
			
		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			XMLTools.WriteMandatoryBoolInElement(SendCreationWelcomeEmail, context, "sendCreationWelcomeEmail");
			// The declared type given here lets the nested write mark a subclass value with
			// sdstype.
			XMLTools.WriteMessageInElement(Scripting, context, "scripting", typeof(MUserScriptingOptions));
			XMLTools.WriteMandatoryStringInElement(LeftPanelMode, context, "leftPanelMode");
			XMLTools.WriteMandatoryStringInElement(SearchPanelMode, context, "searchPanelMode");
			XMLTools.WriteMandatoryIntInElement(PageSize, context, "pageSize");
			XMLTools.WriteMandatoryIntInElement(RecentDocumentsSize, context, "recentDocumentsSize");
			XMLTools.WriteMessageInElement(IndexModel, context, "indexModel", typeof(MCode));
		}
		
		public virtual void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MUsersConfiguration");
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		
		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			JSONTools.WriteMandatoryBoolInElement(SendCreationWelcomeEmail, context, "sendCreationWelcomeEmail");
			JSONTools.WriteMessageInElement(Scripting, context, "scripting", typeof(MUserScriptingOptions));
			JSONTools.WriteMandatoryStringInElement(LeftPanelMode, context, "leftPanelMode");
			JSONTools.WriteMandatoryStringInElement(SearchPanelMode, context, "searchPanelMode");
			JSONTools.WriteMandatoryIntInElement(PageSize, context, "pageSize");
			JSONTools.WriteMandatoryIntInElement(RecentDocumentsSize, context, "recentDocumentsSize");
			JSONTools.WriteMessageInElement(IndexModel, context, "indexModel", typeof(MCode));
		}
		
		/// <summary>
		/// The loop stops at the first EndObject it meets, so a nested object's tokens must be
		/// fully consumed inside ReadFromJSONElem or the outer read would end early.
		/// </summary>
		public virtual void ReadFromJSON(DeserializationContext context)
		{
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName && !ReadFromJSONElem(context))
					context.JsonTextReader.Skip();

				context.JsonTextReader.Read();
			}
		}
		
		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			switch(context.JsonTextReader.Value.ToString())
			{
				case "sendCreationWelcomeEmail":
					SendCreationWelcomeEmail = JSONTools.ReadMandatoryBoolInElement(context);
					return true;
					
				case "scripting":
					// Moves from the property name onto the value token before
					// ReadCompatibleObject runs, unlike the scalar cases, which are entered on the
					// name.
					context.JsonTextReader.Read();
					Scripting = (MUserScriptingOptions)JSONTools.ReadCompatibleObject(context, typeof(MUserScriptingOptions));
					return true;
					
				case "leftPanelMode":
					LeftPanelMode = JSONTools.ReadMandatoryStringInElement(context);
					return true;
					
				case "searchPanelMode":
					SearchPanelMode = JSONTools.ReadMandatoryStringInElement(context);
					return true;
					
				case "pageSize":
					PageSize = JSONTools.ReadMandatoryIntInElement(context);
					return true;
					
				case "recentDocumentsSize":
					RecentDocumentsSize = JSONTools.ReadMandatoryIntInElement(context);
					return true;
					
				case "indexModel":
					// Same step as for scripting: the reader must be on the value, not the name,
					// before the nested object is read.
					context.JsonTextReader.Read();
					IndexModel = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
			}
			return false;
		}
	}
}
