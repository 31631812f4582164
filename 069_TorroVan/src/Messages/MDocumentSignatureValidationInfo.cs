using System.Collections.Generic;
using System.Linq;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;
using TorroVan.JsonAttributes;
using TorroVan.LowLevel;
using TorroVan.Types;

namespace TorroVan.Messages {
	/// <summary>
	/// Signature check results for one object version: both codes plus one entry per validated
	/// signature.
	/// </summary>
	[System.Serializable]

	public class MDocumentSignatureValidationInfo : RestMessage, IMessage
	{
		/// <summary>
		/// Gets or Sets Object
		/// </summary>
		
		[JsonProperty(PropertyName = "object")]
		public MCode Object = null;

		/// <summary>
		/// Gets or Sets Version
		/// </summary>
		
		[JsonProperty(PropertyName = "version")]
		public MCode Version = null;

		/// <summary>
		/// Gets or Sets SignaturesValidations
		/// </summary>
		
		[JsonProperty(PropertyName = "signaturesValidations")]
		public IList<MSignatureValidationInfo> SignaturesValidations = new List<MSignatureValidationInfo>();

		/// <summary>
		/// Default constructor
		/// Inialize Attributes to their default values
		/// </summary>
	
		public MDocumentSignatureValidationInfo() 
		{
			this.InitializeSpecificFields();
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="toCopy">Copy from</param>
		public MDocumentSignatureValidationInfo(MDocumentSignatureValidationInfo toCopy) 
		{	
			// The runtime type's copy constructor is used so subclasses of MCode are kept. Null
			// stays null.
			this.Object = (toCopy.Object != null) ? (MCode)System.Activator.CreateInstance(toCopy.Object.GetType(), toCopy.Object) : null;
			this.Version = (toCopy.Version != null) ? (MCode)System.Activator.CreateInstance(toCopy.Version.GetType(), toCopy.Version) : null;
			// Copies into a new list, but the MSignatureValidationInfo items are shared with the
			// source. A null source list throws ArgumentNullException.
			this.SignaturesValidations = new List<MSignatureValidationInfo>(toCopy.SignaturesValidations);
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
		}
	}
}
