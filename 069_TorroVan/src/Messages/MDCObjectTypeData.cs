using System;
using System.Collections.Generic;
using System.Collections;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Newtonsoft.Json.Serialization;
using System.Xml;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
	/// <summary>
	/// Represents the definition of a document type.
	/// </summary>
	
	[System.Serializable]
	public partial class MDCObjectTypeData : TorroVan.LowLevel.IMessage
	{
		/// <summary>
		/// The list of names used to identify the document type. 
		/// Each entry can be a label of this document type in a specific language, 
		/// or a reference code that can then be used by other documents when this document references this document type.
		/// </summary>
		public IList<MLocalizedLabel> Labels = new List<MLocalizedLabel>();
	
		/// <summary>
		/// A series of descriptions for this document type, each in a different language.
		/// </summary>
		public IList<MLocalizedDescription> Descriptions = new List<MLocalizedDescription>();
	
		/// <summary>
		/// The set of child object types allowed for documents of this document type. 
		/// A document of this document type can be a direct child of another document only if the document type of that 
		/// other document is in this set.
		/// </summary>
		public IList<MCode> ChildObjectTypes = new List<MCode>();
	
		/// <summary>
		/// The set of descendant objet types allowed for documents of this document type. 
		/// A document of this document type can be a descendant of another document only if the document type of that 
		/// other document is in this set.
		/// </summary>
		public IList<MCode> DescendantObjectTypes = new List<MCode>();
	
		/// <summary>
		/// Used to compute the title of each document of this type, according to the data in each document.
		/// </summary>
		public MCode IndexModel;
	
		/// <summary>
		/// Used to compute a JSON structure in documents of this type, giving details on the document, 
		/// based on the contents of the document.
		/// </summary>
		public MIndexCard IndexCard;
	
		/// <summary>
		/// Stored only for archival purposes. Not taken into account by BRAROZO or anything.
		/// </summary>
		public bool SimulateDocumentWithSinglePageFiles;
	
		/// <summary>
		/// Whether documents of this document type can appear in treeviews.
		/// </summary>
		public bool AppearsInTreeviews;
	
		/// <summary>
		/// Whether documents of this document type can appear in lists.
		/// </summary>
		public bool AppearsInLists;
	
		/// <summary>
		/// Whether documents of this document type can appear in the basket.
		/// </summary>
		public bool CanBePutInBasket;
	
		/// <summary>
		/// Whether documents of this document type can be searched with BRAROZO quicksearch.
		/// </summary>
		public bool CanBeQuicksearched;
	
		/// <summary>
		/// Whether documents of this document type can have a general overviewly computed.
		/// </summary>
		public bool CanGenerateOverview;
	
		/// <summary>
		/// Whether documents of this document type can have cross links with other documents.
		/// </summary>
		public bool CanHaveCrossLinks;
	
		/// <summary>
		/// Whether documents of this document type can have responses.
		/// </summary>
		public bool CanHaveResponse;
	
		/// <summary>
		/// Whether it is possible to request notifications for documents of this document type.
		/// </summary>
		public bool CanAskNotifications;
	
		/// <summary>
		/// Whether documents of this document type can have notes.
		/// </summary>
		public bool CanHaveNotes;
	
		/// <summary>
		/// Whether documents of this document type can have tasks.
		/// </summary>
		public bool CanHaveTasks;
	
		/// <summary>
		/// Whether edits on documents of this document type should be recorded in an event log.
		/// </summary>
		public bool CanSeeEventLog;
	
		/// <summary>
		/// Whether a docbase that contains documents of this document type can have a saved query data object.
		/// </summary>
		public bool CanHaveSavedQueryData;
	
		/// <summary>
		/// How a PDF rendition is computed for documents of this document type.
		/// </summary>
		public string ComputePdfRendition;
	
		/// <summary>
		/// Whether full text data should be computed for documents of this document type.
		/// </summary>
		public bool ComputeFullText;
	
		/// <summary>
		/// Whether a shortcut should be computed for documents of this type.
		/// </summary>
		public bool HasShortcutData;
	
		/// <summary>
		/// The options for WebDAV.
		/// </summary>
		public MDCObjectTypeWebDAVOptions WebdavOptions;
	
		/// <summary>
		/// The options for versions.
		/// </summary>
		public MDCObjectTypeVersionOptions VersionOptions;
	
		/// <summary>
		/// The options of the DC.ini file.
		/// </summary>
		public MDCObjectTypeDisplayOptions DisplayConfiguration;
	
		/// <summary>
		/// Tells wether the system should pre-generate the overview for the children of documents of this document type when overviews are generated for documents of this document type.
		/// </summary>
		public bool GenerateChildrenForOverview;
	
		/// <summary>
		/// The name of the tabular fields to display in the general overview of children documents
		/// </summary>
		public IList<MCode> ChildFieldsToDisplay = new List<MCode>();
	
		/// <summary>
		/// Sort options for children documents
		/// </summary>
		public IList<MDCObjectSortOption> ChildSortFields = new List<MDCObjectSortOption>();
	
		/// <summary>
		/// The names of the index fields to use to calculate tabular values corresponding to the values in the "childFieldsToDisplay" property. 
		/// </summary>
		public IList<MCode> PopupFields = new List<MCode>();
	
		/// <summary>
		/// Are children custom ordered ? Currently unused.
		/// </summary>
		public bool ChildCustomOrdered;
	
		/// <summary>
		/// Scripting options applicable to documents of this document type.
		/// </summary>
		public MDCObjectTypeScriptingOptions Scripting;
	
		/// <summary>
		/// The code of an icon associated with this document type.
		/// </summary>
		public string Icon;
	
		/// <summary>
		/// Documents of this document type can be children of root ?
		/// </summary>
		public bool IsRoot;
	
		/// <summary>
		/// Whether documents of this document type take focus in treeviews.
		/// </summary>
		public bool FocusTreeview;
	
		/// <summary>
		/// Whether documents of this document type ("F") cannot have a retention, or ("O") can have a retention or ("M") should have a retention
		/// </summary>
		public string CanHaveRetention;
	
		/// <summary>
		/// Whether documents of this document type have retention chosen by user's at each document creation, or not ("F" for "Forbidden") 
		/// </summary>
		public bool IsRetentionChosen;
	
		/// <summary>
		/// The default retention, if forbidden by "canHaveRetention" setting.
		/// </summary>
		public MCode DefaultRetention;
	
		/// <summary>
		/// Whether retention lives should start back from the time the retention is chaged or not. 
		/// </summary>
		public bool StartRentention;
	
		/// <summary>
		/// The lifeCycle to apply to documents of this document type.
		/// </summary>
		public MCode LifeCycle;
	
		/// <summary>
		/// The number of levels to deploy in the overview trees
		/// </summary>
		public int LevelsToDeploy;
	
		/// <summary>
		/// Shows how descriptions are edited.
		/// </summary>
		public string DecorationEditMode;
	
		/// <summary>
		/// The decoration computing mode.
		/// </summary>
		public string DecorationComputeMode;
	
		/// <summary>
		/// How labels are edited for documents of this document type.
		/// </summary>
		public string LabelEditMode;
	
		/// <summary>
		/// Label computing mode used for documents of this document type.
		/// </summary>
		public string LabelComputeMode;
	
		/// <summary>
		/// The list of index field used (in order) to compute labels of documents of this document type.
		/// </summary>
		public IList<MCode> LabelIndexFields = new List<MCode>();
	
		/// <summary>
		/// The separator to used between index fields used from computing a label.
		/// </summary>
		public string LabelIndexFieldSeparator;
	
		/// <summary>
		/// How acls are edited for documents of this document type.
		/// </summary>
		public string AclEditMode;
	
		/// <summary>
		/// Acl computing mode.
		/// </summary>
		public string AclComputeMode;
	
		/// <summary>
		/// List of index fields used to compute acls of documents of this document type.
		/// </summary>
		public IList<MCode> AclIndexFields = new List<MCode>();
	
		/// <summary>
		/// Default acl to use for documents of this document type.
		/// </summary>
		public MCode AclDefault;
	
		/// <summary> Default constructor </summary>
		public MDCObjectTypeData()
		{
			// The default constructor and Initialize share this hook so that both leave the object
			// in the same state; every field not set here keeps its C# default (false, 0, null
			// strings and nested objects, empty lists).
			InitializeSpecificFields();
		}
		
		/// <summary> Copy constructor </summary>
		public MDCObjectTypeData(MDCObjectTypeData toCopy)
		{
			// List fields are copied into new lists, so adding to or removing from one object's
			// list does not affect the other, but the elements themselves are shared between
			// source and copy.
			Labels = new List<MLocalizedLabel>(toCopy.Labels);
			Descriptions = new List<MLocalizedDescription>(toCopy.Descriptions);
			ChildObjectTypes = new List<MCode>(toCopy.ChildObjectTypes);
			DescendantObjectTypes = new List<MCode>(toCopy.DescendantObjectTypes);
			// Nested messages are rebuilt through the copy constructor of their runtime type, so a
			// subclass instance stays a subclass in the copy; each such type must expose a public
			// constructor taking an instance of itself, or this call fails at run time.
			IndexModel = toCopy.IndexModel != null ? (MCode)System.Activator.CreateInstance(toCopy.IndexModel.GetType(), toCopy.IndexModel) : null;
			IndexCard = toCopy.IndexCard != null ? (MIndexCard)System.Activator.CreateInstance(toCopy.IndexCard.GetType(), toCopy.IndexCard) : null;
			// Booleans, the int and strings are assigned directly; strings are immutable, so
			// sharing them with the source needs no deep copy.
			SimulateDocumentWithSinglePageFiles = toCopy.SimulateDocumentWithSinglePageFiles;
			AppearsInTreeviews = toCopy.AppearsInTreeviews;
			AppearsInLists = toCopy.AppearsInLists;
			CanBePutInBasket = toCopy.CanBePutInBasket;
			CanBeQuicksearched = toCopy.CanBeQuicksearched;
			CanGenerateOverview = toCopy.CanGenerateOverview;
			CanHaveCrossLinks = toCopy.CanHaveCrossLinks;
			CanHaveResponse = toCopy.CanHaveResponse;
			CanAskNotifications = toCopy.CanAskNotifications;
			CanHaveNotes = toCopy.CanHaveNotes;
			CanHaveTasks = toCopy.CanHaveTasks;
			CanSeeEventLog = toCopy.CanSeeEventLog;
			CanHaveSavedQueryData = toCopy.CanHaveSavedQueryData;
			ComputePdfRendition = toCopy.ComputePdfRendition;
			ComputeFullText = toCopy.ComputeFullText;
			HasShortcutData = toCopy.HasShortcutData;
			// The same null check and runtime-type copy applies to every optional nested option
			// object, so a null in the source stays null in the copy.
			WebdavOptions = toCopy.WebdavOptions != null ? (MDCObjectTypeWebDAVOptions)System.Activator.CreateInstance(toCopy.WebdavOptions.GetType(), toCopy.WebdavOptions) : null;
			VersionOptions = toCopy.VersionOptions != null ? (MDCObjectTypeVersionOptions)System.Activator.CreateInstance(toCopy.VersionOptions.GetType(), toCopy.VersionOptions) : null;
			DisplayConfiguration = toCopy.DisplayConfiguration != null ? (MDCObjectTypeDisplayOptions)System.Activator.CreateInstance(toCopy.DisplayConfiguration.GetType(), toCopy.DisplayConfiguration) : null;
			GenerateChildrenForOverview = toCopy.GenerateChildrenForOverview;
			ChildFieldsToDisplay = new List<MCode>(toCopy.ChildFieldsToDisplay);
			ChildSortFields = new List<MDCObjectSortOption>(toCopy.ChildSortFields);
			PopupFields = new List<MCode>(toCopy.PopupFields);
			ChildCustomOrdered = toCopy.ChildCustomOrdered;
			Scripting = toCopy.Scripting != null ? (MDCObjectTypeScriptingOptions)System.Activator.CreateInstance(toCopy.Scripting.GetType(), toCopy.Scripting) : null;
			Icon = toCopy.Icon;
			IsRoot = toCopy.IsRoot;
			FocusTreeview = toCopy.FocusTreeview;
			CanHaveRetention = toCopy.CanHaveRetention;
			IsRetentionChosen = toCopy.IsRetentionChosen;
			DefaultRetention = toCopy.DefaultRetention != null ? (MCode)System.Activator.CreateInstance(toCopy.DefaultRetention.GetType(), toCopy.DefaultRetention) : null;
			StartRentention = toCopy.StartRentention;
			LifeCycle = toCopy.LifeCycle != null ? (MCode)System.Activator.CreateInstance(toCopy.LifeCycle.GetType(), toCopy.LifeCycle) : null;
			LevelsToDeploy = toCopy.LevelsToDeploy;
			DecorationEditMode = toCopy.DecorationEditMode;
			DecorationComputeMode = toCopy.DecorationComputeMode;
			LabelEditMode = toCopy.LabelEditMode;
			LabelComputeMode = toCopy.LabelComputeMode;
			LabelIndexFields = new List<MCode>(toCopy.LabelIndexFields);
			LabelIndexFieldSeparator = toCopy.LabelIndexFieldSeparator;
			AclEditMode = toCopy.AclEditMode;
			AclComputeMode = toCopy.AclComputeMode;
			AclIndexFields = new List<MCode>(toCopy.AclIndexFields);
			AclDefault = toCopy.AclDefault != null ? (MCode)System.Activator.CreateInstance(toCopy.AclDefault.GetType(), toCopy.AclDefault) : null;
		}
	
		/// <summary> Initialization function </summary>
		public virtual void Initialize()
		{
			// Initialize re-runs only the specific-field hook; it does not clear lists or reset
			// fields already set, so calling it on a populated object leaves that data in place.
			InitializeSpecificFields();
		}
		
		/// <summary>
		/// Intentionally empty extension point shared by both construction paths; field
		/// initializers already supply empty lists.
		/// </summary>
		private void InitializeSpecificFields()
		{
		}
		
		/// <summary>
		/// Reads the children of the element the reader is positioned on, one level down, and
		/// returns once the reader climbs back above that level.
		/// </summary>
		public virtual void ReadFromXML(TorroVan.LowLevel.DeserializationContext context)
		{
			// Direct children of the current element sit one level deeper; only elements at
			// exactly this depth are dispatched, so nested content is consumed by the field
			// readers and not mistaken for top-level fields.
			int originalDepth = context.XmlTextReader.Depth + 1;
			// A self-closing element has no children and no end tag; entering the loop would read
			// past it into the parent's content.
			if (context.XmlTextReader.IsEmptyElement == true) return;
	
			// The loop relies on every field reader leaving the reader inside or at the end of its
			// own element; a reader that overshoots would make the depth test skip or stop early.
			while (true)
			{
				context.XmlTextReader.Read();
				if ((context.XmlTextReader.Depth == originalDepth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
				{
					// The element name is pushed so any warning or error raised while reading this
					// field is reported with its path; Pop must follow even when the field is
					// unknown, keeping the stack balanced.
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					// Unknown elements are only reported as warnings, so newer or extra tags do
					// not stop reading; their content is skipped by the depth test.
					if (ReadFromXMLElem(context) == false)
						context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < originalDepth)
				{
					// Depth below the child level means the closing tag of this element was
					// reached.
					break;
				}
			}
		}
	
		// Read a specific and known element from the input xml
		protected virtual bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context)
		{
			switch (context.XmlTextReader.Name)
			{
				case "labels":
					// List readers append to the existing list rather than replacing it, so
					// reading into an object that already holds items accumulates them.
					ListTools<MLocalizedLabel>.ReadListInElement(Labels, context, "label", typeof(MLocalizedLabel));
					break;
				case "descriptions":
					ListTools<MLocalizedDescription>.ReadListInElement(Descriptions, context, "description", typeof(MLocalizedDescription));
					break;
				case "childObjectTypes":
					ListTools<MCode>.ReadListInElement(ChildObjectTypes, context, "childObjectType", typeof(MCode));
					break;
				case "descendantObjectTypes":
					ListTools<MCode>.ReadListInElement(DescendantObjectTypes, context, "descendantObjectType", typeof(MCode));
					break;
				case "indexModel":
					// Nested objects are read through ReadCompatibleObject with the declared base
					// type, which lets the input name a derived type.
					IndexModel = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				case "indexCard":
					IndexCard = (MIndexCard)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MIndexCard));
					break;
				case "simulateDocumentWithSinglePageFiles":
					SimulateDocumentWithSinglePageFiles = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
					break;
				case "appearsInTreeviews":
					AppearsInTreeviews = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
					break;
				case "appearsInLists":
					AppearsInLists = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
					break;
				case "canBePutInBasket":
					CanBePutInBasket = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
					break;
				case "canBeQuicksearched":
					CanBeQuicksearched = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
					break;
				case "canGenerateOverview":
					CanGenerateOverview = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
					break;
				case "canHaveCrossLinks":
					CanHaveCrossLinks = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
					break;
				case "canHaveResponse":
					CanHaveResponse = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
					break;
				case "canAskNotifications":
					CanAskNotifications = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
					break;
				case "canHaveNotes":
					CanHaveNotes = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
					break;
				case "canHaveTasks":
					CanHaveTasks = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
					break;
				case "canSeeEventLog":
					CanSeeEventLog = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
					break;
				case "canHaveSavedQueryData":
					CanHaveSavedQueryData = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
					break;
				case "computePdfRendition":
					ComputePdfRendition = ZalmeZa.Tools.XMLTools.ReadMandatoryStringInElement(context);
					break;
				case "computeFullText":
					ComputeFullText = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
					break;
				case "hasShortcutData":
					HasShortcutData = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
					break;
				case "webdavOptions":
					WebdavOptions = (MDCObjectTypeWebDAVOptions)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MDCObjectTypeWebDAVOptions));
					break;
				case "versionOptions":
					VersionOptions = (MDCObjectTypeVersionOptions)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MDCObjectTypeVersionOptions));
					break;
				case "displayConfiguration":
					DisplayConfiguration = (MDCObjectTypeDisplayOptions)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MDCObjectTypeDisplayOptions));
					break;
				case "generateChildrenForOverview":
					GenerateChildrenForOverview = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
					break;
				case "childFieldsToDisplay":
					ListTools<MCode>.ReadListInElement(ChildFieldsToDisplay, context, "displayField", typeof(MCode));
					break;
				case "childSortFields":
					ListTools<MDCObjectSortOption>.ReadListInElement(ChildSortFields, context, "sortField", typeof(MDCObjectSortOption));
					break;
				case "popupFields":
					ListTools<MCode>.ReadListInElement(PopupFields, context, "popupField", typeof(MCode));
					break;
				case "childCustomOrdered":
					ChildCustomOrdered = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
					break;
				case "scripting":
					Scripting = (MDCObjectTypeScriptingOptions)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MDCObjectTypeScriptingOptions));
					break;
				case "icon":
					Icon = ZalmeZa.Tools.XMLTools.ReadMandatoryStringInElement(context);
					break;
				case "isRoot":
					IsRoot = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
					break;
				case "focusTreeview":
					FocusTreeview = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
					break;
				case "canHaveRetention":
					CanHaveRetention = ZalmeZa.Tools.XMLTools.ReadMandatoryStringInElement(context);
					break;
				case "isRetentionChosen":
					IsRetentionChosen = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
					break;
				case "defaultRetention":
					DefaultRetention = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				case "startRentention":
					StartRentention = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
					break;
				case "lifeCycle":
					LifeCycle = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				case "levelsToDeploy":
					LevelsToDeploy = ZalmeZa.Tools.XMLTools.ReadMandatoryIntInElement(context);
					// Optional strings here may be absent or empty in input, unlike the mandatory
					// string fields such as the edit modes read above.
					break;
				case "decorationEditMode":
					DecorationEditMode = ZalmeZa.Tools.XMLTools.ReadMandatoryStringInElement(context);
					break;
				case "decorationComputeMode":
					DecorationComputeMode = ZalmeZa.Tools.XMLTools.ReadOptionalStringInElement(context);
					break;
				case "labelEditMode":
					LabelEditMode = ZalmeZa.Tools.XMLTools.ReadMandatoryStringInElement(context);
					break;
				case "labelComputeMode":
					LabelComputeMode = ZalmeZa.Tools.XMLTools.ReadOptionalStringInElement(context);
					break;
				case "labelIndexFields":
					ListTools<MCode>.ReadListInElement(LabelIndexFields, context, "labelIndexField", typeof(MCode));
					break;
				case "labelIndexFieldSeparator":
					LabelIndexFieldSeparator = ZalmeZa.Tools.XMLTools.ReadOptionalStringInElement(context);
					break;
				case "aclEditMode":
					AclEditMode = ZalmeZa.Tools.XMLTools.ReadMandatoryStringInElement(context);
					break;
				case "aclComputeMode":
					AclComputeMode = ZalmeZa.Tools.XMLTools.ReadOptionalStringInElement(context);
					break;
				case "aclIndexFields":
					ListTools<MCode>.ReadListInElement(AclIndexFields, context, "aclIndexField", typeof(MCode));
					break;
				case "aclDefault":
					AclDefault = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				default:
					return false;
			}
			return true;
		}
	
		/// <summary> Serialization function </summary>
		public virtual void WriteToXML(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MDCObjectTypeData");
			// The sdstype attribute is written only when the runtime type differs from the
			// expected type, so a reader can rebuild the derived class; when defaultType is null
			// no type hint is ever written.
			if ((defaultType != null) && (defaultType.Equals(this.GetType()) == false))
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		
		/// <summary>
		/// Element order here matches the field order; list wrapper elements are always written,
		/// even when empty, so an empty list round-trips as an empty element rather than a missing
		/// one.
		/// </summary>
		protected virtual void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context)
		{
			context.XmlTextWriter.WriteStartElement("labels");
			// Each list element is written with the same item tag that ReadFromXMLElem expects,
			// for example label under labels; renaming one side alone would drop those items on
			// read.
			foreach(MLocalizedLabel val in Labels)
				val.WriteToXML(context, "label", typeof(MLocalizedLabel));
			context.XmlTextWriter.WriteEndElement();
			
			context.XmlTextWriter.WriteStartElement("descriptions");
			foreach(MLocalizedDescription val in Descriptions)
				val.WriteToXML(context, "description", typeof(MLocalizedDescription));
			context.XmlTextWriter.WriteEndElement();
			
			context.XmlTextWriter.WriteStartElement("childObjectTypes");
			foreach(MCode val in ChildObjectTypes)
				val.WriteToXML(context, "childObjectType", typeof(MCode));
			context.XmlTextWriter.WriteEndElement();
			
			context.XmlTextWriter.WriteStartElement("descendantObjectTypes");
			foreach(MCode val in DescendantObjectTypes)
				val.WriteToXML(context, "descendantObjectType", typeof(MCode));
			context.XmlTextWriter.WriteEndElement();
			
			// Nested messages go through a helper that takes the declared type, so it can add the
			// type hint for subclasses in the same way as WriteToXML.
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(IndexModel, context, "indexModel", typeof(MCode));
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(IndexCard, context, "indexCard", typeof(MIndexCard));
			ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(SimulateDocumentWithSinglePageFiles, context, "simulateDocumentWithSinglePageFiles");
			ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(AppearsInTreeviews, context, "appearsInTreeviews");
			ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(AppearsInLists, context, "appearsInLists");
			ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanBePutInBasket, context, "canBePutInBasket");
			ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanBeQuicksearched, context, "canBeQuicksearched");
			ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanGenerateOverview, context, "canGenerateOverview");
			ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanHaveCrossLinks, context, "canHaveCrossLinks");
			ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanHaveResponse, context, "canHaveResponse");
			ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanAskNotifications, context, "canAskNotifications");
			ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanHaveNotes, context, "canHaveNotes");
			ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanHaveTasks, context, "canHaveTasks");
			ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanSeeEventLog, context, "canSeeEventLog");
			ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanHaveSavedQueryData, context, "canHaveSavedQueryData");
			ZalmeZa.Tools.XMLTools.WriteMandatoryStringInElement(ComputePdfRendition, context, "computePdfRendition");
			ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(ComputeFullText, context, "computeFullText");
			ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(HasShortcutData, context, "hasShortcutData");
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(WebdavOptions, context, "webdavOptions", typeof(MDCObjectTypeWebDAVOptions));
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(VersionOptions, context, "versionOptions", typeof(MDCObjectTypeVersionOptions));
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(DisplayConfiguration, context, "displayConfiguration", typeof(MDCObjectTypeDisplayOptions));
			ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(GenerateChildrenForOverview, context, "generateChildrenForOverview");
			context.XmlTextWriter.WriteStartElement("childFieldsToDisplay");
			foreach(MCode val in ChildFieldsToDisplay)
				val.WriteToXML(context, "displayField", typeof(MCode));
			context.XmlTextWriter.WriteEndElement();
			
			context.XmlTextWriter.WriteStartElement("childSortFields");
			foreach(MDCObjectSortOption val in ChildSortFields)
				val.WriteToXML(context, "sortField", typeof(MDCObjectSortOption));
			context.XmlTextWriter.WriteEndElement();
			
			context.XmlTextWriter.WriteStartElement("popupFields");
			foreach(MCode val in PopupFields)
				val.WriteToXML(context, "popupField", typeof(MCode));
			context.XmlTextWriter.WriteEndElement();
			
			ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(ChildCustomOrdered, context, "childCustomOrdered");
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(Scripting, context, "scripting", typeof(MDCObjectTypeScriptingOptions));
			ZalmeZa.Tools.XMLTools.WriteMandatoryStringInElement(Icon, context, "icon");
			ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(IsRoot, context, "isRoot");
			ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(FocusTreeview, context, "focusTreeview");
			ZalmeZa.Tools.XMLTools.WriteMandatoryStringInElement(CanHaveRetention, context, "canHaveRetention");
			ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(IsRetentionChosen, context, "isRetentionChosen");
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(DefaultRetention, context, "defaultRetention", typeof(MCode));
			ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(StartRentention, context, "startRentention");
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(LifeCycle, context, "lifeCycle", typeof(MCode));
			ZalmeZa.Tools.XMLTools.WriteMandatoryIntInElement(LevelsToDeploy, context, "levelsToDeploy");
			ZalmeZa.Tools.XMLTools.WriteMandatoryStringInElement(DecorationEditMode, context, "decorationEditMode");
			ZalmeZa.Tools.XMLTools.WriteOptionalStringInElement(DecorationComputeMode, context, "decorationComputeMode");
			ZalmeZa.Tools.XMLTools.WriteMandatoryStringInElement(LabelEditMode, context, "labelEditMode");
			ZalmeZa.Tools.XMLTools.WriteOptionalStringInElement(LabelComputeMode, context, "labelComputeMode");
			context.XmlTextWriter.WriteStartElement("labelIndexFields");
			foreach(MCode val in LabelIndexFields)
				val.WriteToXML(context, "labelIndexField", typeof(MCode));
			context.XmlTextWriter.WriteEndElement();
			
			ZalmeZa.Tools.XMLTools.WriteOptionalStringInElement(LabelIndexFieldSeparator, context, "labelIndexFieldSeparator");
			ZalmeZa.Tools.XMLTools.WriteMandatoryStringInElement(AclEditMode, context, "aclEditMode");
			ZalmeZa.Tools.XMLTools.WriteOptionalStringInElement(AclComputeMode, context, "aclComputeMode");
			context.XmlTextWriter.WriteStartElement("aclIndexFields");
			foreach(MCode val in AclIndexFields)
				val.WriteToXML(context, "aclIndexField", typeof(MCode));
			context.XmlTextWriter.WriteEndElement();
			
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(AclDefault, context, "aclDefault", typeof(MCode));
		}
		
		/// <summary> Serialization function </summary>
		public virtual void WriteToJSON(TorroVan.LowLevel.SerializationContext context, System.Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			// As in XML, the sdstype property is the type hint for derived classes and must come
			// before the other properties so a reader sees it first.
			if ((defaultType != null) && (defaultType.Equals(this.GetType()) == false))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		
		/// <summary>
		/// Writes the object as a property of an enclosing JSON object; the caller must already
		/// have an object open, or the property name is invalid.
		/// </summary>
		public virtual void WriteToJSON(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MDCObjectTypeData");
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType != null) && (defaultType.Equals(this.GetType()) == false))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		
		/// <summary>
		/// Property names and order mirror WriteToXMLElem so both formats describe the same fields;
		/// arrays are written even when empty.
		/// </summary>
		protected virtual void WriteToJSONElem(TorroVan.LowLevel.SerializationContext context)
		{
			context.JsonTextWriter.WritePropertyName("labels");
			context.JsonTextWriter.WriteStartArray();
			foreach(MLocalizedLabel val in Labels)
				val.WriteToJSON(context, typeof(MLocalizedLabel));
			context.JsonTextWriter.WriteEndArray();
			
			context.JsonTextWriter.WritePropertyName("descriptions");
			context.JsonTextWriter.WriteStartArray();
			foreach(MLocalizedDescription val in Descriptions)
				val.WriteToJSON(context, typeof(MLocalizedDescription));
			context.JsonTextWriter.WriteEndArray();
			
			context.JsonTextWriter.WritePropertyName("childObjectTypes");
			context.JsonTextWriter.WriteStartArray();
			foreach(MCode val in ChildObjectTypes)
				val.WriteToJSON(context, typeof(MCode));
			context.JsonTextWriter.WriteEndArray();
			
			context.JsonTextWriter.WritePropertyName("descendantObjectTypes");
			context.JsonTextWriter.WriteStartArray();
			foreach(MCode val in DescendantObjectTypes)
				val.WriteToJSON(context, typeof(MCode));
			context.JsonTextWriter.WriteEndArray();
			
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(IndexModel, context, "indexModel", typeof(MCode));
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(IndexCard, context, "indexCard", typeof(MIndexCard));
			ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(SimulateDocumentWithSinglePageFiles, context, "simulateDocumentWithSinglePageFiles");
			ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(AppearsInTreeviews, context, "appearsInTreeviews");
			ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(AppearsInLists, context, "appearsInLists");
			ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanBePutInBasket, context, "canBePutInBasket");
			ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanBeQuicksearched, context, "canBeQuicksearched");
			ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanGenerateOverview, context, "canGenerateOverview");
			ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanHaveCrossLinks, context, "canHaveCrossLinks");
			ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanHaveResponse, context, "canHaveResponse");
			ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanAskNotifications, context, "canAskNotifications");
			ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanHaveNotes, context, "canHaveNotes");
			ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanHaveTasks, context, "canHaveTasks");
			ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanSeeEventLog, context, "canSeeEventLog");
			ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanHaveSavedQueryData, context, "canHaveSavedQueryData");
			ZalmeZa.Tools.JSONTools.WriteMandatoryStringInElement(ComputePdfRendition, context, "computePdfRendition");
			ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(ComputeFullText, context, "computeFullText");
			ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(HasShortcutData, context, "hasShortcutData");
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(WebdavOptions, context, "webdavOptions", typeof(MDCObjectTypeWebDAVOptions));
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(VersionOptions, context, "versionOptions", typeof(MDCObjectTypeVersionOptions));
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(DisplayConfiguration, context, "displayConfiguration", typeof(MDCObjectTypeDisplayOptions));
			ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(GenerateChildrenForOverview, context, "generateChildrenForOverview");
			context.JsonTextWriter.WritePropertyName("childFieldsToDisplay");
			context.JsonTextWriter.WriteStartArray();
			foreach(MCode val in ChildFieldsToDisplay)
				val.WriteToJSON(context, typeof(MCode));
			context.JsonTextWriter.WriteEndArray();
			
			context.JsonTextWriter.WritePropertyName("childSortFields");
			context.JsonTextWriter.WriteStartArray();
			foreach(MDCObjectSortOption val in ChildSortFields)
				val.WriteToJSON(context, typeof(MDCObjectSortOption));
			context.JsonTextWriter.WriteEndArray();
			
			context.JsonTextWriter.WritePropertyName("popupFields");
			context.JsonTextWriter.WriteStartArray();
			foreach(MCode val in PopupFields)
				val.WriteToJSON(context, typeof(MCode));
			context.JsonTextWriter.WriteEndArray();
			
			ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(ChildCustomOrdered, context, "childCustomOrdered");
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(Scripting, context, "scripting", typeof(MDCObjectTypeScriptingOptions));
			ZalmeZa.Tools.JSONTools.WriteMandatoryStringInElement(Icon, context, "icon");
			ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(IsRoot, context, "isRoot");
			ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(FocusTreeview, context, "focusTreeview");
			ZalmeZa.Tools.JSONTools.WriteMandatoryStringInElement(CanHaveRetention, context, "canHaveRetention");
			ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(IsRetentionChosen, context, "isRetentionChosen");
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(DefaultRetention, context, "defaultRetention", typeof(MCode));
			ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(StartRentention, context, "startRentention");
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(LifeCycle, context, "lifeCycle", typeof(MCode));
			ZalmeZa.Tools.JSONTools.WriteMandatoryIntInElement(LevelsToDeploy, context, "levelsToDeploy");
			ZalmeZa.Tools.JSONTools.WriteMandatoryStringInElement(DecorationEditMode, context, "decorationEditMode");
			ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(DecorationComputeMode, context, "decorationComputeMode");
			ZalmeZa.Tools.JSONTools.WriteMandatoryStringInElement(LabelEditMode, context, "labelEditMode");
			ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(LabelComputeMode, context, "labelComputeMode");
			context.JsonTextWriter.WritePropertyName("labelIndexFields");
			context.JsonTextWriter.WriteStartArray();
			foreach(MCode val in LabelIndexFields)
				val.WriteToJSON(context, typeof(MCode));
			context.JsonTextWriter.WriteEndArray();
			
			ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(LabelIndexFieldSeparator, context, "labelIndexFieldSeparator");
			ZalmeZa.Tools.JSONTools.WriteMandatoryStringInElement(AclEditMode, context, "aclEditMode");
			ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(AclComputeMode, context, "aclComputeMode");
			context.JsonTextWriter.WritePropertyName("aclIndexFields");
			context.JsonTextWriter.WriteStartArray();
			foreach(MCode val in AclIndexFields)
				val.WriteToJSON(context, typeof(MCode));
			context.JsonTextWriter.WriteEndArray();
			
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(AclDefault, context, "aclDefault", typeof(MCode));
		}
	
		/// <summary> Serialization function </summary>
		public virtual void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context)
		{
			while(context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				// Only property names are dispatched; every other token is passed over by the Read
				// at the end of the loop.
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					// Unknown properties are skipped whole with Skip, which moves past the value
					// including any nested object or array, so unknown content is ignored
					// silently, unlike XML, which warns.
					if (!ReadFromJSONElem(context))
						context.JsonTextReader.Skip();
				}
				// Each field reader is expected to leave the reader on the last token of its
				// value, so this Read advances to the next property or to EndObject.
				context.JsonTextReader.Read();
			}
		}
		
		/// <summary>
		/// Value holds the current property name; this assumes the reader is on a PropertyName
		/// token, which the caller guarantees.
		/// </summary>
		protected virtual bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context)
		{
			switch ((context.JsonTextReader.Value).ToString())
			{
				case "labels":
					ListTools<MLocalizedLabel>.ReadListInJsonElement(Labels, context, "label", typeof(MLocalizedLabel));
					break;
				case "descriptions":
					ListTools<MLocalizedDescription>.ReadListInJsonElement(Descriptions, context, "description", typeof(MLocalizedDescription));
					break;
				case "childObjectTypes":
					ListTools<MCode>.ReadListInJsonElement(ChildObjectTypes, context, "childObjectType", typeof(MCode));
					break;
				case "descendantObjectTypes":
					ListTools<MCode>.ReadListInJsonElement(DescendantObjectTypes, context, "descendantObjectType", typeof(MCode));
					break;
				case "indexModel":
					// Nested objects need an explicit Read to move from the property name onto the
					// StartObject token before ReadCompatibleObject runs; scalar and list helpers
					// do that move themselves.
					context.JsonTextReader.Read();
					IndexModel = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				case "indexCard":
					context.JsonTextReader.Read();
					IndexCard = (MIndexCard)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MIndexCard));
					break;
				case "simulateDocumentWithSinglePageFiles":
					SimulateDocumentWithSinglePageFiles = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
					break;
				case "appearsInTreeviews":
					AppearsInTreeviews = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
					break;
				case "appearsInLists":
					AppearsInLists = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
					break;
				case "canBePutInBasket":
					CanBePutInBasket = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
					break;
				case "canBeQuicksearched":
					CanBeQuicksearched = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
					break;
				case "canGenerateOverview":
					CanGenerateOverview = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
					break;
				case "canHaveCrossLinks":
					CanHaveCrossLinks = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
					break;
				case "canHaveResponse":
					CanHaveResponse = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
					break;
				case "canAskNotifications":
					CanAskNotifications = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
					break;
				case "canHaveNotes":
					CanHaveNotes = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
					break;
				case "canHaveTasks":
					CanHaveTasks = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
					break;
				case "canSeeEventLog":
					CanSeeEventLog = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
					break;
				case "canHaveSavedQueryData":
					CanHaveSavedQueryData = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
					break;
				case "computePdfRendition":
					ComputePdfRendition = ZalmeZa.Tools.JSONTools.ReadMandatoryStringInElement(context);
					break;
				case "computeFullText":
					ComputeFullText = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
					break;
				case "hasShortcutData":
					HasShortcutData = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
					break;
				case "webdavOptions":
					context.JsonTextReader.Read();
					WebdavOptions = (MDCObjectTypeWebDAVOptions)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MDCObjectTypeWebDAVOptions));
					break;
				case "versionOptions":
					context.JsonTextReader.Read();
					VersionOptions = (MDCObjectTypeVersionOptions)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MDCObjectTypeVersionOptions));
					break;
				case "displayConfiguration":
					context.JsonTextReader.Read();
					DisplayConfiguration = (MDCObjectTypeDisplayOptions)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MDCObjectTypeDisplayOptions));
					break;
				case "generateChildrenForOverview":
					GenerateChildrenForOverview = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
					break;
				case "childFieldsToDisplay":
					ListTools<MCode>.ReadListInJsonElement(ChildFieldsToDisplay, context, "displayField", typeof(MCode));
					break;
				case "childSortFields":
					ListTools<MDCObjectSortOption>.ReadListInJsonElement(ChildSortFields, context, "sortField", typeof(MDCObjectSortOption));
					break;
				case "popupFields":
					ListTools<MCode>.ReadListInJsonElement(PopupFields, context, "popupField", typeof(MCode));
					break;
				case "childCustomOrdered":
					ChildCustomOrdered = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
					break;
				case "scripting":
					context.JsonTextReader.Read();
					Scripting = (MDCObjectTypeScriptingOptions)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MDCObjectTypeScriptingOptions));
					break;
				case "icon":
					Icon = ZalmeZa.Tools.JSONTools.ReadMandatoryStringInElement(context);
					break;
				case "isRoot":
					IsRoot = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
					break;
				case "focusTreeview":
					FocusTreeview = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
					break;
				case "canHaveRetention":
					CanHaveRetention = ZalmeZa.Tools.JSONTools.ReadMandatoryStringInElement(context);
					break;
				case "isRetentionChosen":
					IsRetentionChosen = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
					break;
				case "defaultRetention":
					context.JsonTextReader.Read();
					DefaultRetention = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				case "startRentention":
					StartRentention = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
					break;
				case "lifeCycle":
					context.JsonTextReader.Read();
					LifeCycle = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				case "levelsToDeploy":
					LevelsToDeploy = ZalmeZa.Tools.JSONTools.ReadMandatoryIntInElement(context);
					break;
				case "decorationEditMode":
					DecorationEditMode = ZalmeZa.Tools.JSONTools.ReadMandatoryStringInElement(context);
					break;
				case "decorationComputeMode":
					DecorationComputeMode = ZalmeZa.Tools.JSONTools.ReadOptionalStringInElement(context);
					break;
				case "labelEditMode":
					LabelEditMode = ZalmeZa.Tools.JSONTools.ReadMandatoryStringInElement(context);
					break;
				case "labelComputeMode":
					LabelComputeMode = ZalmeZa.Tools.JSONTools.ReadOptionalStringInElement(context);
					break;
				case "labelIndexFields":
					ListTools<MCode>.ReadListInJsonElement(LabelIndexFields, context, "labelIndexField", typeof(MCode));
					break;
				case "labelIndexFieldSeparator":
					LabelIndexFieldSeparator = ZalmeZa.Tools.JSONTools.ReadOptionalStringInElement(context);
					break;
				case "aclEditMode":
					AclEditMode = ZalmeZa.Tools.JSONTools.ReadMandatoryStringInElement(context);
					break;
				case "aclComputeMode":
					AclComputeMode = ZalmeZa.Tools.JSONTools.ReadOptionalStringInElement(context);
					break;
				case "aclIndexFields":
					ListTools<MCode>.ReadListInJsonElement(AclIndexFields, context, "aclIndexField", typeof(MCode));
					break;
				case "aclDefault":
					context.JsonTextReader.Read();
					AclDefault = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				default:
					return false;
			}
			return true;
		}
	}
}
