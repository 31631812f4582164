// Messages of the REST services (staged import batches, digital signatures, rendition and
// thumbnail settings, S3 storage, welcome-page tasks) that no folder declares: the names come from
// their callers, the fields are the few each service needs. RestMessage gives the messages that only
// travel over REST their IMessage side (JSON through Newtonsoft; the XML protocol is not offered).
using System;
using System.Collections.Generic;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using TorroVan.LowLevel;
using TorroVan.Types;

namespace TorroVan.Messages
{
	/// <summary>
	/// IMessage members of the REST-only messages: JSON read and write through Newtonsoft, as the
	/// REST services exchange them. These messages are never sent over the XML protocol.
	/// </summary>
	[Serializable]
	public abstract class RestMessage
	{
		/// <summary>
		/// These XML members are here so that the public methods of this class cover IMessage.
		/// RestMessage does not declare the interface itself. Each subclass names IMessage and
		/// inherits these implementations. Any XML read or write ends in a NotSupportedException
		/// that names the concrete message type.
		/// </summary>
		public void ReadFromXML(DeserializationContext context)
		{
			throw new NotSupportedException(GetType().Name + " is exchanged as JSON only.");
		}

		/// <summary>
		/// JObject.Load reads exactly one JSON object from the shared reader and stops after its
		/// closing brace, so the caller's reader stays in place for the tokens that follow. If a
		/// non-object token is at the reader's position, Load throws. Populate then writes into
		/// this instance, matching members by their JsonProperty names. Under default settings,
		/// unknown keys are ignored. Members missing from the JSON keep their current values, so a
		/// reused instance needs Initialize before reading.
		/// </summary>
		public void ReadFromJSON(DeserializationContext context)
		{
			JObject json = JObject.Load(context.JsonTextReader);
			// Populate works on a reader over the buffered object, so the outer reader is not
			// moved any further. The using block disposes only this inner reader, never the
			// context's reader.
			using (JsonReader reader = json.CreateReader())
			{
				// CreateDefault applies JsonConvert.DefaultSettings if the program sets any, so
				// global settings can change how every message here is read.
				JsonSerializer.CreateDefault().Populate(reader, this);
			}
		}

		public void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			throw new NotSupportedException(GetType().Name + " is exchanged as JSON only.");
		}

		/// <summary>
		/// With a root tag, the message is written as the value of a property with that name. For
		/// example, "batch" gives "batch": {"label": ..., "description": ...}. This works only
		/// while the writer is inside an enclosing object, because Newtonsoft rejects a property
		/// name anywhere else. With null, the bare object is written wherever the writer stands.
		/// </summary>
		public void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			WriteToJSON(context, defaultType);
		}

		/// <summary>
		/// JObject.FromObject builds a token tree from the fields, using their JsonProperty names
		/// and the default serializer. With default settings, null fields are written as JSON null
		/// rather than left out. The whole message is built in memory before it is streamed to the
		/// context writer.
		/// </summary>
		public void WriteToJSON(SerializationContext context, Type defaultType)
		{
			JObject.FromObject(this).WriteTo(context.JsonTextWriter);
		}
	}

	/// <summary>
	/// Body of a batch create request, with label and description only. The batch code comes back
	/// from StartCreateBatch and is not sent in this message.
	/// </summary>
	[Serializable]
	public class MSIBatchCreateData : RestMessage, IMessage
	{
		public MSIBatchCreateData()
		{
		}

		/// <summary>
		/// Copies field by field. Strings are immutable, so the copy does not depend on the
		/// original. A null toCopy throws NullReferenceException, as in every copy constructor
		/// here.
		/// </summary>
		public MSIBatchCreateData(MSIBatchCreateData toCopy)
		{
			this.Label = toCopy.Label;
			this.Description = toCopy.Description;
		}

		/// <summary>
		/// Resets each field to its default, which is null for these strings. This lets an instance
		/// be reused before it is filled from JSON again.
		/// </summary>
		public virtual void Initialize()
		{
			this.Label = default(string);
			this.Description = default(string);
		}

		[JsonProperty(PropertyName = "label")]
		public string Label;

		[JsonProperty(PropertyName = "description")]
		public string Description;
	}

	/// <summary>
	/// Has the same two fields as MSIBatchCreateData, but the two types share no base, so a field
	/// added to one does not appear in the other.
	/// </summary>
	[Serializable]
	public class MSIBatchUpdateData : RestMessage, IMessage
	{
		public MSIBatchUpdateData()
		{
		}

		public MSIBatchUpdateData(MSIBatchUpdateData toCopy)
		{
			this.Label = toCopy.Label;
			this.Description = toCopy.Description;
		}

		public virtual void Initialize()
		{
			this.Label = default(string);
			this.Description = default(string);
		}

		[JsonProperty(PropertyName = "label")]
		public string Label;

		[JsonProperty(PropertyName = "description")]
		public string Description;
	}

	/// <summary>
	/// Summary of a batch with id, label and state. It is the element type of SearchBatchShortInfo
	/// and the result of LoadBatchShortInfo. MSIBatchInfo extends it.
	/// </summary>
	[Serializable]
	public class MSIBatchShortInfo : RestMessage, IMessage
	{
		public MSIBatchShortInfo()
		{
		}

		public MSIBatchShortInfo(MSIBatchShortInfo toCopy)
		{
			this.Id = toCopy.Id;
			this.Label = toCopy.Label;
			this.State = toCopy.State;
		}

		public virtual void Initialize()
		{
			this.Id = default(MCode);
			this.Label = default(string);
			this.State = default(MState);
		}

		[JsonProperty(PropertyName = "id")]
		public MCode Id;

		[JsonProperty(PropertyName = "label")]
		public string Label;

		[JsonProperty(PropertyName = "state")]
		public MState State;
	}

	[Serializable]
	public class MSIBatchInfo : MSIBatchShortInfo, IMessage
	{
		public MSIBatchInfo()
		{
		}

		/// <summary>
		/// Chains to the base copy constructor first, so all five fields are copied: the three
		/// inherited ones and the two declared here.
		/// </summary>
		public MSIBatchInfo(MSIBatchInfo toCopy) : base(toCopy)
		{
			this.Description = toCopy.Description;
			this.CreationDate = toCopy.CreationDate;
		}

		[JsonProperty(PropertyName = "description")]
		public string Description;

		/// <summary>
		/// Nullable, so a missing date is written as JSON null. With default settings, a date that
		/// is set is written in ISO 8601 form.
		/// </summary>
		[JsonProperty(PropertyName = "creationDate")]
		public DateTime? CreationDate;
	}

	/// <summary>
	/// Unit messages follow the batch pattern one level lower. AddUnit takes this data and returns
	/// the new unit's code.
	/// </summary>
	[Serializable]
	public class MSIUnitCreateData : RestMessage, IMessage
	{
		public MSIUnitCreateData()
		{
		}

		public MSIUnitCreateData(MSIUnitCreateData toCopy)
		{
			this.Label = toCopy.Label;
			this.Description = toCopy.Description;
		}

		public virtual void Initialize()
		{
			this.Label = default(string);
			this.Description = default(string);
		}

		[JsonProperty(PropertyName = "label")]
		public string Label;

		[JsonProperty(PropertyName = "description")]
		public string Description;
	}

	[Serializable]
	public class MSIUnitUpdateData : RestMessage, IMessage
	{
		public MSIUnitUpdateData()
		{
		}

		public MSIUnitUpdateData(MSIUnitUpdateData toCopy)
		{
			this.Label = toCopy.Label;
			this.Description = toCopy.Description;
		}

		public virtual void Initialize()
		{
			this.Label = default(string);
			this.Description = default(string);
		}

		[JsonProperty(PropertyName = "label")]
		public string Label;

		[JsonProperty(PropertyName = "description")]
		public string Description;
	}

	/// <summary>
	/// Summary of a unit. Only its Id, Label and State exist at this level. MSIUnitInfo adds the
	/// rest.
	/// </summary>
	[Serializable]
	public class MSIUnitShortInfo : RestMessage, IMessage
	{
		public MSIUnitShortInfo()
		{
		}

		public MSIUnitShortInfo(MSIUnitShortInfo toCopy)
		{
			this.Id = toCopy.Id;
			this.Label = toCopy.Label;
			this.State = toCopy.State;
		}

		public virtual void Initialize()
		{
			this.Id = default(MCode);
			this.Label = default(string);
			this.State = default(MState);
		}

		[JsonProperty(PropertyName = "id")]
		public MCode Id;

		[JsonProperty(PropertyName = "label")]
		public string Label;

		[JsonProperty(PropertyName = "state")]
		public MState State;
	}

	[Serializable]
	public class MSIUnitInfo : MSIUnitShortInfo, IMessage
	{
		public MSIUnitInfo()
		{
		}

		public MSIUnitInfo(MSIUnitInfo toCopy) : base(toCopy)
		{
			this.Description = toCopy.Description;
			this.CreationDate = toCopy.CreationDate;
		}

		[JsonProperty(PropertyName = "description")]
		public string Description;

		[JsonProperty(PropertyName = "creationDate")]
		public DateTime? CreationDate;
	}

	/// <summary>
	/// Document creation adds FileName to label and description. The content itself is sent later
	/// through UploadDocument as BinaryData.
	/// </summary>
	[Serializable]
	public class MSIDocumentCreateData : RestMessage, IMessage
	{
		public MSIDocumentCreateData()
		{
		}

		public MSIDocumentCreateData(MSIDocumentCreateData toCopy)
		{
			this.Label = toCopy.Label;
			this.Description = toCopy.Description;
			this.FileName = toCopy.FileName;
		}

		public virtual void Initialize()
		{
			this.Label = default(string);
			this.Description = default(string);
			this.FileName = default(string);
		}

		[JsonProperty(PropertyName = "label")]
		public string Label;

		[JsonProperty(PropertyName = "description")]
		public string Description;

		[JsonProperty(PropertyName = "fileName")]
		public string FileName;
	}

	/// <summary>
	/// Has no FileName field, so the file name given at creation cannot be changed through this
	/// update message.
	/// </summary>
	[Serializable]
	public class MSIDocumentUpdateData : RestMessage, IMessage
	{
		public MSIDocumentUpdateData()
		{
		}

		public MSIDocumentUpdateData(MSIDocumentUpdateData toCopy)
		{
			this.Label = toCopy.Label;
			this.Description = toCopy.Description;
		}

		public virtual void Initialize()
		{
			this.Label = default(string);
			this.Description = default(string);
		}

		[JsonProperty(PropertyName = "label")]
		public string Label;

		[JsonProperty(PropertyName = "description")]
		public string Description;
	}

	[Serializable]
	public class MSIDocumentShortInfo : RestMessage, IMessage
	{
		public MSIDocumentShortInfo()
		{
		}

		public MSIDocumentShortInfo(MSIDocumentShortInfo toCopy)
		{
			this.Id = toCopy.Id;
			this.Label = toCopy.Label;
			this.State = toCopy.State;
		}

		public virtual void Initialize()
		{
			this.Id = default(MCode);
			this.Label = default(string);
			this.State = default(MState);
		}

		[JsonProperty(PropertyName = "id")]
		public MCode Id;

		[JsonProperty(PropertyName = "label")]
		public string Label;

		[JsonProperty(PropertyName = "state")]
		public MState State;
	}

	[Serializable]
	public class MSIDocumentInfo : MSIDocumentShortInfo, IMessage
	{
		public MSIDocumentInfo()
		{
		}

		/// <summary>
		/// Copies the three inherited fields through the base constructor, then Description,
		/// CreationDate and FileName. That makes six fields in all.
		/// </summary>
		public MSIDocumentInfo(MSIDocumentInfo toCopy) : base(toCopy)
		{
			this.Description = toCopy.Description;
			this.CreationDate = toCopy.CreationDate;
			this.FileName = toCopy.FileName;
		}

		[JsonProperty(PropertyName = "description")]
		public string Description;

		[JsonProperty(PropertyName = "creationDate")]
		public DateTime? CreationDate;

		[JsonProperty(PropertyName = "fileName")]
		public string FileName;
	}

	/// <summary>
	/// Page messages repeat the document shapes one level lower. This includes FileName, which is
	/// set at creation and absent from the update data.
	/// </summary>
	[Serializable]
	public class MSIPageCreateData : RestMessage, IMessage
	{
		public MSIPageCreateData()
		{
		}

		public MSIPageCreateData(MSIPageCreateData toCopy)
		{
			this.Label = toCopy.Label;
			this.Description = toCopy.Description;
			this.FileName = toCopy.FileName;
		}

		public virtual void Initialize()
		{
			this.Label = default(string);
			this.Description = default(string);
			this.FileName = default(string);
		}

		[JsonProperty(PropertyName = "label")]
		public string Label;

		[JsonProperty(PropertyName = "description")]
		public string Description;

		[JsonProperty(PropertyName = "fileName")]
		public string FileName;
	}

	[Serializable]
	public class MSIPageUpdateData : RestMessage, IMessage
	{
		public MSIPageUpdateData()
		{
		}

		public MSIPageUpdateData(MSIPageUpdateData toCopy)
		{
			this.Label = toCopy.Label;
			this.Description = toCopy.Description;
		}

		public virtual void Initialize()
		{
			this.Label = default(string);
			this.Description = default(string);
		}

		[JsonProperty(PropertyName = "label")]
		public string Label;

		[JsonProperty(PropertyName = "description")]
		public string Description;
	}

	[Serializable]
	public class MSIPageShortInfo : RestMessage, IMessage
	{
		public MSIPageShortInfo()
		{
		}

		public MSIPageShortInfo(MSIPageShortInfo toCopy)
		{
			this.Id = toCopy.Id;
			this.Label = toCopy.Label;
			this.State = toCopy.State;
		}

		public virtual void Initialize()
		{
			this.Id = default(MCode);
			this.Label = default(string);
			this.State = default(MState);
		}

		[JsonProperty(PropertyName = "id")]
		public MCode Id;

		[JsonProperty(PropertyName = "label")]
		public string Label;

		[JsonProperty(PropertyName = "state")]
		public MState State;
	}

	[Serializable]
	public class MSIPageInfo : MSIPageShortInfo, IMessage
	{
		public MSIPageInfo()
		{
		}

		public MSIPageInfo(MSIPageInfo toCopy) : base(toCopy)
		{
			this.Description = toCopy.Description;
			this.CreationDate = toCopy.CreationDate;
			this.FileName = toCopy.FileName;
		}

		[JsonProperty(PropertyName = "description")]
		public string Description;

		[JsonProperty(PropertyName = "creationDate")]
		public DateTime? CreationDate;

		[JsonProperty(PropertyName = "fileName")]
		public string FileName;
	}

	/// <summary>
	/// Shared by CountBatch and SearchBatchShortInfo, so a count and a search built from one
	/// instance use identical criteria. State is a non-nullable MState, so it always carries a
	/// value, which is default(MState) after Initialize.
	/// </summary>
	[Serializable]
	public class MSIBatchSearchCriteria : RestMessage, IMessage
	{
		public MSIBatchSearchCriteria()
		{
		}

		public MSIBatchSearchCriteria(MSIBatchSearchCriteria toCopy)
		{
			this.LabelContaining = toCopy.LabelContaining;
			this.State = toCopy.State;
		}

		public virtual void Initialize()
		{
			this.LabelContaining = default(string);
			this.State = default(MState);
		}

		[JsonProperty(PropertyName = "labelContaining")]
		public string LabelContaining;

		[JsonProperty(PropertyName = "state")]
		public MState State;
	}

	/// <summary>
	/// Definition of one signature: document code, reason, location and an optional page.
	/// PrepareSign takes and returns this same type. It is also the base of the create data sent to
	/// Sign.
	/// </summary>
	[Serializable]
	public class MSignatureData : RestMessage, IMessage
	{
		public MSignatureData()
		{
		}

		public MSignatureData(MSignatureData toCopy)
		{
			this.Document = toCopy.Document;
			this.Reason = toCopy.Reason;
			this.Location = toCopy.Location;
			this.Page = toCopy.Page;
		}

		public virtual void Initialize()
		{
			this.Document = default(MCode);
			this.Reason = default(string);
			this.Location = default(string);
			this.Page = default(int?);
		}

		[JsonProperty(PropertyName = "document")]
		public MCode Document;

		[JsonProperty(PropertyName = "reason")]
		public string Reason;

		[JsonProperty(PropertyName = "location")]
		public string Location;

		/// <summary>
		/// Nullable, so a missing page is written as JSON null. Zero is a separate value and is
		/// sent as 0.
		/// </summary>
		[JsonProperty(PropertyName = "page")]
		public int? Page;
	}

	/// <summary>
	/// The data given to Sign: the definition plus the certificate and its password. Its copy
	/// constructor takes only this derived type and chains to the base one, so all six fields are
	/// copied.
	/// </summary>
	[Serializable]
	public class MSignatureCreateData : MSignatureData, IMessage
	{
		public MSignatureCreateData()
		{
		}

		public MSignatureCreateData(MSignatureCreateData toCopy) : base(toCopy)
		{
			this.Certificate = toCopy.Certificate;
			this.CertificatePassword = toCopy.CertificatePassword;
		}

		[JsonProperty(PropertyName = "certificate")]
		public BinaryData Certificate;

		[JsonProperty(PropertyName = "certificatePassword")]
		public string CertificatePassword;
	}

	/// <summary>
	/// Definition for signing several documents at once, listing their codes in Documents.
	/// PrepareSignBatch takes and returns it.
	/// </summary>
	[Serializable]
	public class MSignatureBatchData : RestMessage, IMessage
	{
		public MSignatureBatchData()
		{
		}

		public MSignatureBatchData(MSignatureBatchData toCopy)
		{
			// Only the list reference is copied, so the copy and the original share one list. A
			// code added or removed through either one shows in both.
			this.Documents = toCopy.Documents;
			this.Reason = toCopy.Reason;
			this.Location = toCopy.Location;
		}

		public virtual void Initialize()
		{
			// Leaves Documents as null rather than an empty list. Code that iterates it after
			// Initialize must check for null first.
			this.Documents = default(List<MCode>);
			this.Reason = default(string);
			this.Location = default(string);
		}

		[JsonProperty(PropertyName = "documents")]
		public List<MCode> Documents;

		[JsonProperty(PropertyName = "reason")]
		public string Reason;

		[JsonProperty(PropertyName = "location")]
		public string Location;
	}

	/// <summary>
	/// The data given to SignBatch: the batch definition plus certificate and password. SignBatch
	/// answers with a list of codes.
	/// </summary>
	[Serializable]
	public class MSignatureBatchCreateData : MSignatureBatchData, IMessage
	{
		public MSignatureBatchCreateData()
		{
		}

		public MSignatureBatchCreateData(MSignatureBatchCreateData toCopy) : base(toCopy)
		{
			this.Certificate = toCopy.Certificate;
			this.CertificatePassword = toCopy.CertificatePassword;
		}

		[JsonProperty(PropertyName = "certificate")]
		public BinaryData Certificate;

		[JsonProperty(PropertyName = "certificatePassword")]
		public string CertificatePassword;
	}

	/// <summary>
	/// Carries a file that is already signed, for the document named by Document. AddSignature
	/// takes it and returns a code.
	/// </summary>
	[Serializable]
	public class MSignatureAddData : RestMessage, IMessage
	{
		public MSignatureAddData()
		{
		}

		public MSignatureAddData(MSignatureAddData toCopy)
		{
			this.Document = toCopy.Document;
			this.SignedFile = toCopy.SignedFile;
		}

		public virtual void Initialize()
		{
			this.Document = default(MCode);
			this.SignedFile = default(BinaryData);
		}

		[JsonProperty(PropertyName = "document")]
		public MCode Document;

		[JsonProperty(PropertyName = "signedFile")]
		public BinaryData SignedFile;
	}

	/// <summary>
	/// The signature record returned by Load and listed by Search. It has no Location, although the
	/// definition types carry one.
	/// </summary>
	[Serializable]
	public class MSignatureInfo : RestMessage, IMessage
	{
		public MSignatureInfo()
		{
		}

		public MSignatureInfo(MSignatureInfo toCopy)
		{
			this.Id = toCopy.Id;
			this.Document = toCopy.Document;
			this.Signer = toCopy.Signer;
			this.SigningDate = toCopy.SigningDate;
			this.Reason = toCopy.Reason;
		}

		public virtual void Initialize()
		{
			this.Id = default(MCode);
			this.Document = default(MCode);
			this.Signer = default(string);
			this.SigningDate = default(DateTime?);
			this.Reason = default(string);
		}

		[JsonProperty(PropertyName = "id")]
		public MCode Id;

		[JsonProperty(PropertyName = "document")]
		public MCode Document;

		[JsonProperty(PropertyName = "signer")]
		public string Signer;

		[JsonProperty(PropertyName = "signingDate")]
		public DateTime? SigningDate;

		[JsonProperty(PropertyName = "reason")]
		public string Reason;
	}

	/// <summary>
	/// One criteria type serves Count, SearchIds and Search alike.
	/// </summary>
	[Serializable]
	public class MSignatureSearchCriteria : RestMessage, IMessage
	{
		public MSignatureSearchCriteria()
		{
		}

		public MSignatureSearchCriteria(MSignatureSearchCriteria toCopy)
		{
			this.Document = toCopy.Document;
			this.Signer = toCopy.Signer;
		}

		public virtual void Initialize()
		{
			this.Document = default(MCode);
			this.Signer = default(string);
		}

		[JsonProperty(PropertyName = "document")]
		public MCode Document;

		[JsonProperty(PropertyName = "signer")]
		public string Signer;
	}

	/// <summary>
	/// Result of Validate for one signature. Valid is a plain bool, so it is false after Initialize
	/// and stays false if the JSON omits it.
	/// </summary>
	[Serializable]
	public class MSignatureValidationInfo : RestMessage, IMessage
	{
		public MSignatureValidationInfo()
		{
		}

		public MSignatureValidationInfo(MSignatureValidationInfo toCopy)
		{
			this.Id = toCopy.Id;
			this.Valid = toCopy.Valid;
			this.Message = toCopy.Message;
		}

		public virtual void Initialize()
		{
			this.Id = default(MCode);
			this.Valid = default(bool);
			this.Message = default(string);
		}

		[JsonProperty(PropertyName = "id")]
		public MCode Id;

		[JsonProperty(PropertyName = "valid")]
		public bool Valid;

		[JsonProperty(PropertyName = "message")]
		public string Message;
	}

	/// <summary>
	/// Rendition settings fields, used directly as the payload of IRenditionSettingsService.Update.
	/// They are also the base of the create and info types below.
	/// </summary>
	[Serializable]
	public class MRenditionSettingsData : RestMessage, IMessage
	{
		public MRenditionSettingsData()
		{
		}

		public MRenditionSettingsData(MRenditionSettingsData toCopy)
		{
			this.Label = toCopy.Label;
			this.Active = toCopy.Active;
			this.Format = toCopy.Format;
		}

		public virtual void Initialize()
		{
			this.Label = default(string);
			this.Active = default(bool);
			this.Format = default(string);
		}

		[JsonProperty(PropertyName = "label")]
		public string Label;

		[JsonProperty(PropertyName = "active")]
		public bool Active;

		[JsonProperty(PropertyName = "format")]
		public string Format;
	}

	/// <summary>
	/// Adds Code, which only the create request carries. Update takes the base type, so Code is not
	/// part of an update.
	/// </summary>
	[Serializable]
	public class MRenditionSettingsCreateData : MRenditionSettingsData, IMessage
	{
		public MRenditionSettingsCreateData()
		{
		}

		public MRenditionSettingsCreateData(MRenditionSettingsCreateData toCopy) : base(toCopy)
		{
			this.Code = toCopy.Code;
		}

		[JsonProperty(PropertyName = "code")]
		public MCode Code;
	}

	/// <summary>
	/// Adds the Id that Load and Search return. It has no Code field, unlike the create data.
	/// </summary>
	[Serializable]
	public class MRenditionSettingsInfo : MRenditionSettingsData, IMessage
	{
		public MRenditionSettingsInfo()
		{
		}

		public MRenditionSettingsInfo(MRenditionSettingsInfo toCopy) : base(toCopy)
		{
			this.Id = toCopy.Id;
		}

		[JsonProperty(PropertyName = "id")]
		public MCode Id;
	}

	/// <summary>
	/// Active is bool? so criteria can leave it null. The settings data always carries true or
	/// false.
	/// </summary>
	[Serializable]
	public class MRenditionSettingsSearchCriteria : RestMessage, IMessage
	{
		public MRenditionSettingsSearchCriteria()
		{
		}

		public MRenditionSettingsSearchCriteria(MRenditionSettingsSearchCriteria toCopy)
		{
			this.LabelContaining = toCopy.LabelContaining;
			this.Active = toCopy.Active;
		}

		public virtual void Initialize()
		{
			this.LabelContaining = default(string);
			this.Active = default(bool?);
		}

		[JsonProperty(PropertyName = "labelContaining")]
		public string LabelContaining;

		[JsonProperty(PropertyName = "active")]
		public bool? Active;
	}

	/// <summary>
	/// Thumbnail settings, shaped like the rendition settings but with Width and Height instead of
	/// Format. Both are plain ints and are 0 after Initialize.
	/// </summary>
	[Serializable]
	public class MThumbnailSettingsData : RestMessage, IMessage
	{
		public MThumbnailSettingsData()
		{
		}

		public MThumbnailSettingsData(MThumbnailSettingsData toCopy)
		{
			this.Label = toCopy.Label;
			this.Active = toCopy.Active;
			this.Width = toCopy.Width;
			this.Height = toCopy.Height;
		}

		public virtual void Initialize()
		{
			this.Label = default(string);
			this.Active = default(bool);
			this.Width = default(int);
			this.Height = default(int);
		}

		[JsonProperty(PropertyName = "label")]
		public string Label;

		[JsonProperty(PropertyName = "active")]
		public bool Active;

		[JsonProperty(PropertyName = "width")]
		public int Width;

		[JsonProperty(PropertyName = "height")]
		public int Height;
	}

	/// <summary>
	/// Adds Code for Create only. IThumbnailSettingsService.Update takes the base type.
	/// </summary>
	[Serializable]
	public class MThumbnailSettingsCreateData : MThumbnailSettingsData, IMessage
	{
		public MThumbnailSettingsCreateData()
		{
		}

		public MThumbnailSettingsCreateData(MThumbnailSettingsCreateData toCopy) : base(toCopy)
		{
			this.Code = toCopy.Code;
		}

		[JsonProperty(PropertyName = "code")]
		public MCode Code;
	}

	[Serializable]
	public class MThumbnailSettingsInfo : MThumbnailSettingsData, IMessage
	{
		public MThumbnailSettingsInfo()
		{
		}

		public MThumbnailSettingsInfo(MThumbnailSettingsInfo toCopy) : base(toCopy)
		{
			this.Id = toCopy.Id;
		}

		[JsonProperty(PropertyName = "id")]
		public MCode Id;
	}

	[Serializable]
	public class MThumbnailSettingsSearchCriteria : RestMessage, IMessage
	{
		public MThumbnailSettingsSearchCriteria()
		{
		}

		public MThumbnailSettingsSearchCriteria(MThumbnailSettingsSearchCriteria toCopy)
		{
			this.LabelContaining = toCopy.LabelContaining;
			this.Active = toCopy.Active;
		}

		public virtual void Initialize()
		{
			this.LabelContaining = default(string);
			this.Active = default(bool?);
		}

		[JsonProperty(PropertyName = "labelContaining")]
		public string LabelContaining;

		[JsonProperty(PropertyName = "active")]
		public bool? Active;
	}

	/// <summary>
	/// The S3 storage configuration, loaded and stored as one whole by IStorageEngineS3Service. Its
	/// copy constructor copies all five strings, including both keys, and Initialize resets all of
	/// them to null.
	/// </summary>
	[Serializable]
	public class MS3Configuration : RestMessage, IMessage
	{
		public MS3Configuration()
		{
		}

		public MS3Configuration(MS3Configuration toCopy)
		{
			this.Endpoint = toCopy.Endpoint;
			this.Region = toCopy.Region;
			this.Bucket = toCopy.Bucket;
			this.AccessKey = toCopy.AccessKey;
			this.SecretKey = toCopy.SecretKey;
		}

		public virtual void Initialize()
		{
			this.Endpoint = default(string);
			this.Region = default(string);
			this.Bucket = default(string);
			this.AccessKey = default(string);
			this.SecretKey = default(string);
		}

		[JsonProperty(PropertyName = "endpoint")]
		public string Endpoint;

		[JsonProperty(PropertyName = "region")]
		public string Region;

		[JsonProperty(PropertyName = "bucket")]
		public string Bucket;

		[JsonProperty(PropertyName = "accessKey")]
		public string AccessKey;

		[JsonProperty(PropertyName = "secretKey")]
		public string SecretKey;
	}

	/// <summary>
	/// Three independent flags, each false after Initialize and each written as a JSON boolean.
	/// </summary>
	[Serializable]
	public class MDatabaseWelcomePageTasksConfiguration : RestMessage, IMessage
	{
		public MDatabaseWelcomePageTasksConfiguration()
		{
		}

		public MDatabaseWelcomePageTasksConfiguration(MDatabaseWelcomePageTasksConfiguration toCopy)
		{
			this.HideMyTasks = toCopy.HideMyTasks;
			this.HideGroupTasks = toCopy.HideGroupTasks;
			this.HideDelegatedTasks = toCopy.HideDelegatedTasks;
		}

		public virtual void Initialize()
		{
			this.HideMyTasks = default(bool);
			this.HideGroupTasks = default(bool);
			this.HideDelegatedTasks = default(bool);
		}

		[JsonProperty(PropertyName = "hideMyTasks")]
		public bool HideMyTasks;

		[JsonProperty(PropertyName = "hideGroupTasks")]
		public bool HideGroupTasks;

		[JsonProperty(PropertyName = "hideDelegatedTasks")]
		public bool HideDelegatedTasks;
	}
}
