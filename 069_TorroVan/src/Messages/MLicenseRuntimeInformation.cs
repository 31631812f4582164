using System.Collections.Generic;
using System.Linq;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;
using TorroVan.JsonAttributes;
using TorroVan.LowLevel;
using TorroVan.Types;

namespace TorroVan.Messages {
	/// <summary>
	/// Data class containing license runtime information.
	/// </summary>
	[System.Serializable]

	public class MLicenseRuntimeInformation : RestMessage, IMessage
	{
		/// <summary>
		/// Number of users bought for the current Oracle user. Always 0 for cluster license.<br/> <br/> Sybase specific: This value is 0 when the datapool connection is not yet established.
		/// </summary>
		
		[JsonProperty(PropertyName = "numberOfGuaranteedFullUsers")]
		public int NumberOfGuaranteedFullUsers = 0;

		/// <summary>
		/// Number of users bought for the current Oracle user that won't use the Workflow. These users are taken into account only for Oracle.
		/// </summary>
		
		[JsonProperty(PropertyName = "numberOfGuaranteedNoWorkflowUsersInDatabase")]
		public int NumberOfGuaranteedNoWorkflowUsersInDatabase = 0;

		/// <summary>
		/// Number of users connected to the server. Used to determine if a user can be connected on the server.
		/// </summary>
		
		[JsonProperty(PropertyName = "numberOfConcurrentFullSeats")]
		public int NumberOfConcurrentFullSeats = 0;

		/// <summary>
		/// Available seats for users that will only use the read-only user interface of BRAROZO
		/// </summary>
		
		[JsonProperty(PropertyName = "numberOfConcurrentReadOnlySeats")]
		public int NumberOfConcurrentReadOnlySeats = 0;

		/// <summary>
		/// The number of requests to authenticate to BRAROZO with &lt;i&gt;technical users&lt;/i&gt; within a configurable time. Null if unlimited.
		/// </summary>
		
		[JsonProperty(PropertyName = "numberOfTechnicalRequests")]
		public int? NumberOfTechnicalRequests = null;

		/// <summary>
		/// Gets or Sets ConcurrentSessions
		/// </summary>
		
		[JsonProperty(PropertyName = "concurrentSessions")]
		public IList<MSessionInfo> ConcurrentSessions = new List<MSessionInfo>();

		/// <summary>
		/// Default constructor
		/// Inialize Attributes to their default values
		/// </summary>
	
		public MLicenseRuntimeInformation() 
		{
			// Counts start at 0 and NumberOfTechnicalRequests starts null, which the field comment
			// reads as unlimited.
			this.InitializeSpecificFields();
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="toCopy">Copy from</param>
		public MLicenseRuntimeInformation(MLicenseRuntimeInformation toCopy) 
		{	
			this.NumberOfGuaranteedFullUsers = toCopy.NumberOfGuaranteedFullUsers;
			this.NumberOfGuaranteedNoWorkflowUsersInDatabase = toCopy.NumberOfGuaranteedNoWorkflowUsersInDatabase;
			this.NumberOfConcurrentFullSeats = toCopy.NumberOfConcurrentFullSeats;
			this.NumberOfConcurrentReadOnlySeats = toCopy.NumberOfConcurrentReadOnlySeats;
			// Nullable copy, so an unlimited (null) value stays null rather than becoming 0.
			this.NumberOfTechnicalRequests = toCopy.NumberOfTechnicalRequests;
			// New list, same MSessionInfo objects as the source. A null source list throws.
			this.ConcurrentSessions = new List<MSessionInfo>(toCopy.ConcurrentSessions);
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
