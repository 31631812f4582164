using System.Linq;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;
using TorroVan.JsonAttributes;
using TorroVan.LowLevel;
using TorroVan.Types;

namespace TorroVan.Messages {
	/// <summary>
	/// Data class containing license information.
	/// </summary>
	[System.Serializable]

	public class MLicenseInformation : RestMessage, IMessage
	{
		/// <summary>
		/// The type of the loaded ISE license.&lt;br&gt;&lt;ul&gt;&lt;li&gt;&lt;i&gt;INVALID&lt;/i&gt;: The license is not valid for some reason. Usually ISE cannot start with an invalid license.&lt;/li&gt;&lt;li&gt;&lt;i&gt;DATABASE&lt;/i&gt;: The license is dedicated to a specific database.&lt;/li&gt;&lt;li&gt;&lt;i&gt;SERVER&lt;/i&gt;: The license is dedicated to any database on the ISE server instance.&lt;/li&gt;&lt;li&gt;&lt;i&gt;CLUSTER_DATABASE&lt;/i&gt;: The license is dedicated to a specific cluster database.&lt;/li&gt;&lt;li&gt;&lt;i&gt;CLUSTER_SERVER&lt;/i&gt;: The license is dedicated to any cluster database on the ISE server instance.&lt;/li&gt;&lt;/ul&gt;
		/// </summary>
		
		[JsonProperty(PropertyName = "licenseType")]
		public string LicenseType = null;

		/// <summary>
		/// Defines the license owner.
		/// </summary>
		
		[JsonProperty(PropertyName = "companyName")]
		public string CompanyName = null;

		/// <summary>
		/// Defines the license expiration date. If the license is not limited by date, it is set to the max. value.
		/// </summary>
		
		[JsonProperty(PropertyName = "maxValidityDate")]
		public System.DateTime MaxValidityDate = default(System.DateTime);

		/// <summary>
		/// Defines the number of full users in the database.
		/// </summary>
		
		[JsonProperty(PropertyName = "maximumNumberOfGuaranteedFullUsersInDatabase")]
		public int MaximumNumberOfGuaranteedFullUsersInDatabase = 0;

		/// <summary>
		/// Defines the maximum number of no-workflow users in the database.
		/// </summary>
		
		[JsonProperty(PropertyName = "maximumNumberOfGuaranteedNoWorkflowUsersInDatabase")]
		public int MaximumNumberOfGuaranteedNoWorkflowUsersInDatabase = 0;

		/// <summary>
		/// Defines the maximum number of concurrent full user sessions.
		/// </summary>
		
		[JsonProperty(PropertyName = "maximumNumberOfConcurrentFullSeats")]
		public int MaximumNumberOfConcurrentFullSeats = 0;

		/// <summary>
		/// Defines the maximum number of concurrent sessions that are only readonly.
		/// </summary>
		
		[JsonProperty(PropertyName = "maximumNumberOfConcurrentReadOnlySeats")]
		public int MaximumNumberOfConcurrentReadOnlySeats = 0;

		/// <summary>
		/// A reservation cannot be shorter than the number of minutes set here.
		/// </summary>
		
		[JsonProperty(PropertyName = "minimumSeatReservationDurationInMinutes")]
		public long MinimumSeatReservationDurationInMinutes = default(long);

		/// <summary>
		/// Maximum number of authentications done with technical users within the configurable &lt;i&gt;numberOfRequestsResetDurationInMinutes &lt;/i&gt; duration before a warning occurs.
		/// </summary>
		
		[JsonProperty(PropertyName = "maximumNumberOfRequestsForTechnicalUsers")]
		public int MaximumNumberOfRequestsForTechnicalUsers = 0;

		/// <summary>
		/// Time before the &lt;i&gt;numberOfRequestsForTechnicalUsers&lt;/i&gt; counter is reset to 0.
		/// </summary>
		
		[JsonProperty(PropertyName = "numberOfRequestsResetDurationInMinutes")]
		public long NumberOfRequestsResetDurationInMinutes = default(long);

		/// <summary>
		/// Licence type values. ALL_LICENSETYPE lists them in this order.
		/// </summary>
		public static readonly string LICENSETYPE_INVALID = "INVALID";

		public static readonly string LICENSETYPE_DATABASE = "DATABASE";

		public static readonly string LICENSETYPE_SERVER = "SERVER";

		public static readonly string LICENSETYPE_CLUSTER_DATABASE = "CLUSTER_DATABASE";

		public static readonly string LICENSETYPE_CLUSTER_SERVER = "CLUSTER_SERVER";

		/// <summary>
		/// Gets all constant values defined in LicenseType enum
		/// </summary>
		public static readonly string[] ALL_LICENSETYPE = { LICENSETYPE_INVALID,LICENSETYPE_DATABASE,LICENSETYPE_SERVER,LICENSETYPE_CLUSTER_DATABASE,LICENSETYPE_CLUSTER_SERVER };

		/// <summary>
		/// Default constructor
		/// Inialize Attributes to their default values
		/// </summary>
	
		public MLicenseInformation() 
		{
			// Initialization sets nothing, so all counts are 0, the dates and durations are their
			// defaults, and the strings are null.
			this.InitializeSpecificFields();
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="toCopy">Copy from</param>
		public MLicenseInformation(MLicenseInformation toCopy) 
		{	
			// Every field is a value type or a string, so this is a full independent copy.
			this.LicenseType = toCopy.LicenseType;
			this.CompanyName = toCopy.CompanyName;
			// DateTime is a value type, so the copy cannot change the source date.
			this.MaxValidityDate = toCopy.MaxValidityDate;
			this.MaximumNumberOfGuaranteedFullUsersInDatabase = toCopy.MaximumNumberOfGuaranteedFullUsersInDatabase;
			this.MaximumNumberOfGuaranteedNoWorkflowUsersInDatabase = toCopy.MaximumNumberOfGuaranteedNoWorkflowUsersInDatabase;
			this.MaximumNumberOfConcurrentFullSeats = toCopy.MaximumNumberOfConcurrentFullSeats;
			this.MaximumNumberOfConcurrentReadOnlySeats = toCopy.MaximumNumberOfConcurrentReadOnlySeats;
			this.MinimumSeatReservationDurationInMinutes = toCopy.MinimumSeatReservationDurationInMinutes;
			this.MaximumNumberOfRequestsForTechnicalUsers = toCopy.MaximumNumberOfRequestsForTechnicalUsers;
			this.NumberOfRequestsResetDurationInMinutes = toCopy.NumberOfRequestsResetDurationInMinutes;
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
