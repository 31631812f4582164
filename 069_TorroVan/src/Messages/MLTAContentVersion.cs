/*
 * Holds one version of a content item and converts it to and from XML and JSON. It carries its own
 * and its parent's ids, a version number, rank, creation data, type, language, two nullable flags,
 * a list of renditions and a binary descriptor. Writers name the root by the override or the class
 * name, add sdstype when the runtime type differs from defaultType, then emit the fields;
 * renditions go out as a renditions element or array holding one entry per item, each written by
 * the rendition's own serializer. Readers dispatch each child tag or property name in
 * ReadFrom*Elem and fill the Renditions list in place through ListTools. The copy constructor
 * rebuilds the nested objects but shares the rendition instances.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages {
// MLTA specific container for all versions of an MLTA Content

	[Serializable]
	public class MLTAContentVersion :IMessage {

		#region Attributes
		public MLTASEQ Seq;                                     // Id
		public MLTASEQ Parent;                                  // Id
		public string VersionNumber;                            // Myriade Version Number
		public int Rank;                                        // Rank of the version
		public DateTime CreationDate;                           // Creation Date of the version
		public MCode Creator;                                   // Code of the creator
		public string VersionType;                              // angular, elevation, orbital, ...
		public string Language;                                 // Language of the verion
		/// <summary>
		/// Nullable, so that no value (null) stays distinct from false; written and read with the
		/// optional-bool helpers, as is WorkInProgress.
		/// </summary>
		public bool? Vo;                                        // Virtual Object (for image case)
		/// <summary>
		/// Starts as an empty list, so the writers' foreach loops and the list readers, which fill
		/// this instance in place, work on a newly constructed version.
		/// </summary>
		public IList<MLTARendition> Renditions = new List<MLTARendition>();        // List of the rendition of the version
		public MLTABinaryContent BinaryInfo;                    // Definition of a binary file (syze + MD5)
		public bool? WorkInProgress;                            // "work in progress" option
		#endregion
		
		#region Constructor
		public MLTAContentVersion()
		{ InitializeSpecificFields(); }

		/// <summary>
		/// Copies field by field; the nested id, code and binary objects are rebuilt on their
		/// runtime type through Activator.CreateInstance with the source as argument, so each type
		/// needs a matching public constructor, and null fields stay null.
		/// </summary>
		public MLTAContentVersion(MLTAContentVersion toCopy)
		{
			Seq				= toCopy.Seq != null ? (MLTASEQ)Activator.CreateInstance(toCopy.Seq.GetType(),toCopy.Seq) : null;
			Parent			= toCopy.Parent != null ? (MLTASEQ)Activator.CreateInstance(toCopy.Parent.GetType(),toCopy.Parent) : null;
			VersionNumber	= toCopy.VersionNumber;
			Rank			= toCopy.Rank;
			CreationDate	= toCopy.CreationDate;
			Creator			= toCopy.Creator != null ? (MCode)Activator.CreateInstance(toCopy.Creator.GetType(),toCopy.Creator) : null;
			VersionType		= toCopy.VersionType;
			Language		= toCopy.Language;
			Vo				= toCopy.Vo;
			WorkInProgress	= toCopy.WorkInProgress;
			// Only the list is new: both copies hold the same MLTARendition objects, so changing a
			// rendition through one copy is seen through the other, while adding or removing items
			// is not. toCopy.Renditions must not be null here.
			Renditions		= new List<MLTARendition>(toCopy.Renditions);
			BinaryInfo		= toCopy.BinaryInfo != null ? (MLTABinaryContent)Activator.CreateInstance(toCopy.BinaryInfo.GetType(),toCopy.BinaryInfo) : null;
		}
		#endregion
		
		#region Methods
		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}
		
		private void InitializeSpecificFields()
		{
		}
		
		
		public virtual void ReadFromXML(DeserializationContext context)
		{
			// Fields sit one level below the version element: a version at depth 3 reads its
			// children at depth 4 and stops when a node comes back to depth 3 or less.
			int depth = context.XmlTextReader.Depth+1;
		
			if(context.XmlTextReader.IsEmptyElement)
				return;
		
			while (true)
			{
				context.XmlTextReader.Read();

				// Only element nodes at child depth are handed to ReadFromXMLElem; other nodes and
				// deeper ones are passed by the next Read, and the pushed tag name is popped after
				// each known or unknown child.
				if(context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if(!ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning,"Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < depth)
					break;
			}
		}
		
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			switch (context.XmlTextReader.Name)
			{
				case "seq":
					Seq = (MLTASEQ)XMLTools.ReadCompatibleObject(context,typeof(MLTASEQ));
					return true;
				
				case "parent":
					Parent = (MLTASEQ)XMLTools.ReadCompatibleObject(context,typeof(MLTASEQ));
					return true;
				
				case "versionNumber":
					VersionNumber = XMLTools.ReadOptionalStringInElement(context);
					return true;
				
				case "rank":
					Rank = XMLTools.ReadMandatoryIntInElement(context);
					return true;
				
				case "creationDate":
					CreationDate = XMLTools.ReadMandatoryDateTimeInElement(context);
					return true;
				
				case "creator":
					Creator = (MCode)XMLTools.ReadCompatibleObject(context,typeof(MCode));
					return true;
				
				case "versionType":
					VersionType = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				
				case "language":
					Language = XMLTools.ReadOptionalStringInElement(context);
					return true;
				
				case "vo":
					Vo = XMLTools.ReadOptionalBoolInElement(context);
					return true;
				
				case "workInProgress":
					WorkInProgress = XMLTools.ReadOptionalBoolInElement(context);
					return true;
				
				case "renditions":
					// The existing Renditions list is passed in and filled by ListTools, with
					// rendition as the item tag and MLTARendition as the expected type, instead of
					// the field being reassigned.
					ListTools<MLTARendition>.ReadListInElement(this.Renditions, context, "rendition", typeof(MLTARendition));
					return true;
				
				case "binaryInfo":
					BinaryInfo = (MLTABinaryContent)XMLTools.ReadCompatibleObject(context,typeof(MLTABinaryContent));
					return true;
				
				default:
					return false;
			}
		}
		
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if(rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MLTAContentVersion");
				
			// sdstype carries the runtime class name only when defaultType is given and differs,
			// e.g. a subclass of MLTAContentVersion written where the base type is expected.
			if(defaultType != null && !defaultType.Equals(GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype",GetType().Name);
			
			WriteToXMLElem(context);
			
			context.XmlTextWriter.WriteEndElement();
		}
		
		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			XMLTools.WriteMessageInElement(Seq,context,"seq",typeof(MLTASEQ));
			XMLTools.WriteMessageInElement(Parent,context,"parent",typeof(MLTASEQ));
			XMLTools.WriteOptionalStringInElement(VersionNumber,context,"versionNumber");
			XMLTools.WriteMandatoryIntInElement(Rank,context,"rank");
			XMLTools.WriteMandatoryDateTimeInElement(CreationDate,context,"creationDate");
			XMLTools.WriteMessageInElement(Creator,context,"creator",typeof(MCode));
			XMLTools.WriteMandatoryStringInElement(VersionType,context,"versionType");
			XMLTools.WriteOptionalStringInElement(Language,context,"language");
			XMLTools.WriteOptionalBoolInElement(Vo,context,"vo");
			XMLTools.WriteOptionalBoolInElement(WorkInProgress,context,"workInProgress");
			// The renditions element is written even for an empty list, giving an empty wrapper;
			// each item is written by its own WriteToXML under the tag rendition, with
			// MLTARendition as the expected type.
			context.XmlTextWriter.WriteStartElement("renditions");
			foreach(MLTARendition Renditions1 in this.Renditions)
				Renditions1.WriteToXML(context,"rendition",typeof(MLTARendition));
			context.XmlTextWriter.WriteEndElement();
			XMLTools.WriteMessageInElement(BinaryInfo,context,"binaryInfo",typeof(MLTABinaryContent));
		}
		
		/// <summary>
		/// Writes a bare object with no property name; the renditions array below relies on this
		/// same form of WriteToJSON on each rendition.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, Type defaultType)
		{

			context.JsonTextWriter.WriteStartObject();
			
			if(defaultType != null && !defaultType.Equals(GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{

			if(rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MLTAContentVersion");
			
			context.JsonTextWriter.WriteStartObject();
			
			if(defaultType != null && !defaultType.Equals(GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		
		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			JSONTools.WriteMessageInElement(Seq,context,"seq",typeof(MLTASEQ));
			JSONTools.WriteMessageInElement(Parent,context,"parent",typeof(MLTASEQ));
			JSONTools.WriteOptionalStringInElement(VersionNumber,context,"versionNumber");
			JSONTools.WriteMandatoryIntInElement(Rank,context,"rank");
			JSONTools.WriteMandatoryDateTimeInElement(CreationDate,context,"creationDate");
			JSONTools.WriteMessageInElement(Creator,context,"creator",typeof(MCode));
			JSONTools.WriteMandatoryStringInElement(VersionType,context,"versionType");
			JSONTools.WriteOptionalStringInElement(Language,context,"language");
			JSONTools.WriteOptionalBoolInElement(Vo,context,"vo");
			JSONTools.WriteOptionalBoolInElement(WorkInProgress,context,"workInProgress");
			// An empty list still yields a renditions property holding an empty array, and each
			// item goes out as an unnamed object.
			context.JsonTextWriter.WritePropertyName("renditions");
			context.JsonTextWriter.WriteStartArray();
			foreach(MLTARendition Renditions1 in this.Renditions)
				Renditions1.WriteToJSON(context,typeof(MLTARendition));
			context.JsonTextWriter.WriteEndArray();
			JSONTools.WriteMessageInElement(BinaryInfo,context,"binaryInfo",typeof(MLTABinaryContent));
		}

		public virtual void ReadFromJSON(DeserializationContext context)
		{
			// Loops until the reader sits on an EndObject token, dispatching property names and
			// stepping over every other token with Read.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)  // Others default properties are not dealt with for the moment
			{	
				// An unhandled property name is skipped together with its value, nested content
				// included.
				if(context.JsonTextReader.TokenType == JsonToken.PropertyName && !ReadFromJSONElem(context))
					context.JsonTextReader.Skip();
				context.JsonTextReader.Read();
			}
		}
		
		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			// Object-valued cases Read onto their value first; the scalar cases and renditions
			// leave the reader on the property name for the helper to read from.
			switch (context.JsonTextReader.Value.ToString())
			{
				case "seq":
					context.JsonTextReader.Read();
					Seq = (MLTASEQ)JSONTools.ReadCompatibleObject(context,typeof(MLTASEQ));
					return true;
				
				case "parent":
					context.JsonTextReader.Read();
					Parent = (MLTASEQ)JSONTools.ReadCompatibleObject(context,typeof(MLTASEQ));
					return true;
				
				case "versionNumber":
					VersionNumber = JSONTools.ReadOptionalStringInElement(context);
					return true;
				
				case "rank":
					Rank = JSONTools.ReadMandatoryIntInElement(context);
					return true;
				
				case "creationDate":
					CreationDate = JSONTools.ReadMandatoryDateTimeInElement(context);
					return true;
				
				case "creator":
					context.JsonTextReader.Read();
					Creator = (MCode)JSONTools.ReadCompatibleObject(context,typeof(MCode));
					return true;
				
				case "versionType":
					VersionType = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				
				case "language":
					Language = JSONTools.ReadOptionalStringInElement(context);
					return true;
				
				case "vo":
					Vo = JSONTools.ReadOptionalBoolInElement(context);
					return true;
				
				case "workInProgress":
					WorkInProgress = JSONTools.ReadOptionalBoolInElement(context);
					return true;
				
				case "renditions":
					// As in the XML case, the existing list is filled by ListTools rather than
					// replaced; the reader is still on the renditions property name when the
					// helper is called.
					ListTools<MLTARendition>.ReadListInJsonElement(this.Renditions, context, "rendition", typeof(MLTARendition));
					return true;
				
				case "binaryInfo":
					context.JsonTextReader.Read();
					BinaryInfo = (MLTABinaryContent)JSONTools.ReadCompatibleObject(context,typeof(MLTABinaryContent));
					return true;
				
				default:
					return false;
			}
		}
		#endregion
	}
}
