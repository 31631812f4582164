using System.Linq;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;
using TorroVan.JsonAttributes;
using TorroVan.LowLevel;
using TorroVan.Types;

namespace TorroVan.Messages {
	/// <summary>
	/// Request body for updating a stored document version. Of its fields, only GenerateBarcode is
	/// reset by initialization.
	/// </summary>
	[System.Serializable]

	public class MDCObjectVersionUpdateData : RestMessage, IMessage
	{
		/// <summary>
		/// Gets or Sets VersionToUpdate
		/// </summary>
		
		[JsonProperty(PropertyName = "versionToUpdate")]
		public MCode VersionToUpdate = null;

		/// <summary>
		/// FLAG WorkInProgress.
		/// </summary>
		
		[JsonProperty(PropertyName = "workInProgress")]
		public bool? WorkInProgress = null;

		/// <summary>
		/// FLAG GenerateBarcode.
		/// </summary>
		
		[JsonProperty(PropertyName = "generateBarcode")]
		public bool GenerateBarcode = false;

		/// <summary>
		/// Gets or Sets Data
		/// </summary>
		
		[JsonProperty(PropertyName = "data")]
		public MBinaryContentCreateData Data = null;

		/// <summary>
		/// Gets or Sets RenditionOptions
		/// </summary>
		
		[JsonProperty(PropertyName = "renditionOptions")]
		public MRenditionOptions RenditionOptions = null;

		/// <summary>
		/// Default constructor
		/// Inialize Attributes to their default values
		/// </summary>
	
		public MDCObjectVersionUpdateData() 
		{
			// This runs after the field initializers, so GenerateBarcode is false again and all
			// other fields stay null.
			this.InitializeSpecificFields();
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="toCopy">Copy from</param>
		public MDCObjectVersionUpdateData(MDCObjectVersionUpdateData toCopy) 
		{	
			// Activator.CreateInstance builds the runtime type of the source, so a subclass of
			// MCode stays that subclass. This requires that type to have a constructor taking the
			// instance to copy. A null source stays null.
			this.VersionToUpdate = (toCopy.VersionToUpdate != null) ? (MCode)System.Activator.CreateInstance(toCopy.VersionToUpdate.GetType(), toCopy.VersionToUpdate) : null;
			// A nullable flag, so null (not sent) is kept apart from an explicit false.
			this.WorkInProgress = toCopy.WorkInProgress;
			this.GenerateBarcode = toCopy.GenerateBarcode;
			this.Data = (toCopy.Data != null) ? (MBinaryContentCreateData)System.Activator.CreateInstance(toCopy.Data.GetType(), toCopy.Data) : null;
			this.RenditionOptions = (toCopy.RenditionOptions != null) ? (MRenditionOptions)System.Activator.CreateInstance(toCopy.RenditionOptions.GetType(), toCopy.RenditionOptions) : null;
		}

		/// <summary>
		/// Initialize all parameters to their default values
		/// </summary>
        public virtual void Initialize()
        {
			this.InitializeSpecificFields();
		}
		

		/// <summary>
		/// Initialize specific fields to their default values
		/// </summary>
		private void InitializeSpecificFields()
		{
			// Initialize() also resets this flag only; the other fields keep their current values.
			this.GenerateBarcode = false;
		}
	}
}
