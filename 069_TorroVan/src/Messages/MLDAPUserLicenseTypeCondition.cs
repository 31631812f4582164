using System.Linq;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;
using TorroVan.JsonAttributes;
using TorroVan.LowLevel;
using TorroVan.Types;

namespace TorroVan.Messages {
	/// <summary>
	/// A rule that maps a directory group or attribute match to a licence type.
	/// </summary>
	[System.Serializable]

	public class MLDAPUserLicenseTypeCondition : RestMessage, IMessage
	{
		/// <summary>
		/// Type G for group or A for attribute.
		/// </summary>
		
		[JsonProperty(PropertyName = "conditionType")]
		public string ConditionType = null;

		/// <summary>
		/// Gets or Sets AttributeName
		/// </summary>
		
		[JsonProperty(PropertyName = "attributeName")]
		public string AttributeName = null;

		/// <summary>
		/// Gets or Sets ConditionValue
		/// </summary>
		
		[JsonProperty(PropertyName = "conditionValue")]
		public string ConditionValue = null;

		/// <summary>
		/// Gets or Sets LicenseType
		/// </summary>
		
		[JsonProperty(PropertyName = "licenseType")]
		public string LicenseType = null;

		/// <summary>
		/// When this type is used, AttributeName names the attribute to test against
		/// ConditionValue.
		/// </summary>
		public static readonly string CONDITIONTYPE_ATTRIBUTE = "A";

		/// <summary>
		/// The default condition type set by InitializeSpecificFields.
		/// </summary>
		public static readonly string CONDITIONTYPE_GROUP = "G";

		/// <summary>
		/// Gets all constant values defined in ConditionType enum
		/// </summary>
		public static readonly string[] ALL_CONDITIONTYPE = { CONDITIONTYPE_ATTRIBUTE,CONDITIONTYPE_GROUP };

		/// <summary>
		/// Default constructor
		/// Inialize Attributes to their default values
		/// </summary>
	
		public MLDAPUserLicenseTypeCondition() 
		{
			// ConditionType becomes "G" here, so a new condition is a group condition unless
			// changed.
			this.InitializeSpecificFields();
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="toCopy">Copy from</param>
		public MLDAPUserLicenseTypeCondition(MLDAPUserLicenseTypeCondition toCopy) 
		{	
			this.ConditionType = toCopy.ConditionType;
			this.AttributeName = toCopy.AttributeName;
			this.ConditionValue = toCopy.ConditionValue;
			this.LicenseType = toCopy.LicenseType;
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
			// This literal must equal CONDITIONTYPE_GROUP. Initialize() also overwrites a caller's
			// ConditionType.
			this.ConditionType = "G";
		}
	}
}
