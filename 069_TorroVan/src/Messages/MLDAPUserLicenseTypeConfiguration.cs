using System.Collections.Generic;
using System.Linq;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;
using TorroVan.JsonAttributes;
using TorroVan.LowLevel;
using TorroVan.Types;

namespace TorroVan.Messages {
	/// <summary>
	/// Directory licence rules: a default licence type plus an ordered list of conditions.
	/// </summary>
	[System.Serializable]

	public class MLDAPUserLicenseTypeConfiguration : RestMessage, IMessage
	{
		/// <summary>
		/// Gets or Sets Update
		/// </summary>
		
		[JsonProperty(PropertyName = "update")]
		public bool Update = false;

		/// <summary>
		/// Gets or Sets DefaultLicenseType
		/// </summary>
		
		[JsonProperty(PropertyName = "defaultLicenseType")]
		public string DefaultLicenseType = null;

		/// <summary>
		/// Gets or Sets Conditions
		/// </summary>
		
		[JsonProperty(PropertyName = "conditions")]
		public IList<MLDAPUserLicenseTypeCondition> Conditions = new List<MLDAPUserLicenseTypeCondition>();

		/// <summary>
		/// Default constructor
		/// Inialize Attributes to their default values
		/// </summary>
	
		public MLDAPUserLicenseTypeConfiguration() 
		{
			// Update ends up true here, overriding the false field initializer.
			this.InitializeSpecificFields();
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="toCopy">Copy from</param>
		public MLDAPUserLicenseTypeConfiguration(MLDAPUserLicenseTypeConfiguration toCopy) 
		{	
			this.Update = toCopy.Update;
			// A new list holding the same condition objects as the source. A null source list
			// throws.
			this.Conditions = new List<MLDAPUserLicenseTypeCondition>(toCopy.Conditions);
			this.DefaultLicenseType = toCopy.DefaultLicenseType;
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
			// Update defaults to true, not false, after construction or Initialize().
			this.Update = true;
		}
	}
}
