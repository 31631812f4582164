namespace TorroVan.Messages {
	// GENERATED FILE: Do not edit, will be overwritten
	using TorroVan.Types;
	using System;
	using TorroVan.LowLevel;
	using System.Xml;
	using Newtonsoft.Json;
	using ZalmeZa.Tools;

	/// <summary>
	///  Import Batch
	/// </summary>
	[Serializable]
	public class MImportBatchInfo	: TorroVan.LowLevel.IMessage {
		/// <summary>
		/// Unique identifier of import batch
		/// </summary>
		public MCode Id;

		/// <summary>
		/// Import batch state
		/// </summary>
		public MState State;

		/// <summary>
		/// Job of import batch
		/// </summary>
		public MCode Job;

		/// <summary>
		/// Creator of import batch
		/// </summary>
		public MCode CreateUser;

		/// <summary>
		/// Creation date of import batch
		/// </summary>
		public System.DateTime CreateDate;

		/// <summary>
		/// Path of import batch
		/// </summary>
		public System.String Path;

		/// <summary>
		/// Current processing count
		/// </summary>
		public System.Int32 ProcessingCount;

		// ------------------------------------------------------------------------
		#region Constructors
		/// <summary>
		/// Constructor - Create initialized instance
		/// </summary>
		public MImportBatchInfo() {
			InitializeSpecificFields();
		}

		/// <summary>
		/// Constructor - Copy an instance
		/// </summary>
		/// <param name="toCopy">instance to copy</param>
		public MImportBatchInfo(MImportBatchInfo toCopy) {
			Id = toCopy.Id != null ? (MCode)Activator.CreateInstance(toCopy.Id.GetType(), new object[]{toCopy.Id}) : null;
			State = toCopy.State != null ? (MState)Activator.CreateInstance(toCopy.State.GetType(), new object[]{toCopy.State}) : null;
			Job = toCopy.Job != null ? (MCode)Activator.CreateInstance(toCopy.Job.GetType(), new object[]{toCopy.Job}) : null;
			CreateUser = toCopy.CreateUser != null ? (MCode)Activator.CreateInstance(toCopy.CreateUser.GetType(), new object[]{toCopy.CreateUser}) : null;
			CreateDate = toCopy.CreateDate;
			Path = toCopy.Path;
			ProcessingCount = toCopy.ProcessingCount;
		}

		#region Initialise Methods
		public virtual void Initialize() {
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields() {
		}
		#endregion // Initialise Methods

		#endregion // Constructors


		#region ReadFromXML
		public virtual void ReadFromXML(DeserializationContext context) {
			int parentDepthP1 = context.XmlTextReader.Depth + 1;

			if (context.XmlTextReader.IsEmptyElement) {
				// no child nodes here
				return;
			}
			while (true) {
				context.XmlTextReader.Read();

				if (context.XmlTextReader.Depth == parentDepthP1) {
					if (context.XmlTextReader.NodeType == XmlNodeType.Element) {
						context.ErrorBag.PushContext(context.XmlTextReader.Name);

						if (!ReadFromXMLElem(context)) {
							context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
						}

						context.ErrorBag.PopContext();
					}
				} else if (context.XmlTextReader.Depth < parentDepthP1) {
					//  -> It's now a level higher than the starting level
					break;
				}
			}
		}

		protected virtual bool ReadFromXMLElem(DeserializationContext context) {
			switch (context.XmlTextReader.Name) {
				case "id":
						Id = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "state":
						State = (MState)XMLTools.ReadCompatibleObject(context, typeof(MState));
					return true;
				case "job":
						Job = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "createUser":
						CreateUser = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "createDate":
						CreateDate = XMLTools.ReadMandatoryDateTimeInElement(context);
					return true;
				case "path":
						 
						Path = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				case "processingCount":
						 
						ProcessingCount = XMLTools.ReadMandatoryIntInElement(context);
					return true;
				default:
					return false;
			}

		}
		#endregion // ReadFromXML

		#region WriteToXML
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
			// Write the root
			// -------------------------------------
			if (rootTagOverride != null) {
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			} else {
				context.XmlTextWriter.WriteStartElement("MImportBatchInfo");
				}

			if ((defaultType != null) && (!defaultType.Equals(GetType()))) {
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			}
			WriteToXMLElem(context);

			context.XmlTextWriter.WriteEndElement();
		}

		// Write all sub elements
		protected virtual void WriteToXMLElem(SerializationContext context) {
			XMLTools.WriteMessageInElement(Id, context, "id", typeof(MCode));
			XMLTools.WriteMessageInElement(State, context, "state", typeof(MState));
			XMLTools.WriteMessageInElement(Job, context, "job", typeof(MCode));
			XMLTools.WriteMessageInElement(CreateUser, context, "createUser", typeof(MCode));
			XMLTools.WriteMandatoryDateTimeInElement(CreateDate, context, "createDate");
			XMLTools.WriteMandatoryStringInElement(Path, context, "path");
			XMLTools.WriteMandatoryIntInElement(ProcessingCount, context, "processingCount");
		}
		#endregion // WriteToXML

		#region WriteToJSON
		// Write object into JSON stream as plain object
		public virtual void WriteToJSON(SerializationContext context, Type defaultType) {
			context.JsonTextWriter.WriteStartObject();

			if ((defaultType != null) && (!defaultType.Equals(GetType()))) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();
		}

		// Write object into JSON stream as property
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
			if (rootTagOverride != null) {
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			} else {
				context.JsonTextWriter.WritePropertyName("MImportBatchInfo");
			}

			context.JsonTextWriter.WriteStartObject();

			if ((defaultType != null) && (!defaultType.Equals(GetType()))) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();
		}

		protected virtual void WriteToJSONElem(SerializationContext context) {
			JSONTools.WriteMessageInElement(Id, context, "id", typeof(MCode));
			JSONTools.WriteMessageInElement(State, context, "state", typeof(MState));
			JSONTools.WriteMessageInElement(Job, context, "job", typeof(MCode));
			JSONTools.WriteMessageInElement(CreateUser, context, "createUser", typeof(MCode));
			JSONTools.WriteMandatoryDateTimeInElement(CreateDate, context, "createDate");
			JSONTools.WriteMandatoryStringInElement(Path, context, "path");
			JSONTools.WriteMandatoryIntInElement(ProcessingCount, context, "processingCount");
		}
		#endregion // WriteToJSON

		#region ReadFromJSON
		public virtual void ReadFromJSON(DeserializationContext context) {
			while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
					if (!ReadFromJSONElem(context)) {
						context.JsonTextReader.Skip();
					}
				}

				context.JsonTextReader.Read();
			}
		}

		protected virtual bool ReadFromJSONElem(DeserializationContext context) {
			switch (context.JsonTextReader.Value.ToString()) {
				case "id":
						context.JsonTextReader.Read();

						Id = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "state":
						context.JsonTextReader.Read();

						State = (MState)JSONTools.ReadCompatibleObject(context, typeof(MState));
					return true;
				case "job":
						context.JsonTextReader.Read();

						Job = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "createUser":
						context.JsonTextReader.Read();

						CreateUser = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "createDate":
						
						CreateDate = JSONTools.ReadMandatoryDateTimeInElement(context);
					return true;
				case "path":
						
						Path = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				case "processingCount":
						
						ProcessingCount = JSONTools.ReadMandatoryIntInElement(context);
					return true;
				default:
					return false;
			}
		}

		#endregion // ReadFromJSON
	}
}
