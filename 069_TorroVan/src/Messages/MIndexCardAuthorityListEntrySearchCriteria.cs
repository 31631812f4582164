using System.Linq;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;
using TorroVan.JsonAttributes;
using TorroVan.LowLevel;
using TorroVan.Types;

namespace TorroVan.Messages {
	/// <summary>
	/// Search criteria pairing an authority list with one of its entries. Both start null, and
	/// nothing is set by default.
	/// </summary>
	[System.Serializable]

	public class MIndexCardAuthorityListEntrySearchCriteria : RestMessage, IMessage
	{
		/// <summary>
		/// Gets or Sets AuthList
		/// </summary>
		
		[JsonProperty(PropertyName = "authList")]
		public MCode AuthList = null;

		/// <summary>
		/// Gets or Sets Entry
		/// </summary>
		
		[JsonProperty(PropertyName = "entry")]
		public MCode Entry = null;

		/// <summary>
		/// Default constructor
		/// Inialize Attributes to their default values
		/// </summary>
	
		public MIndexCardAuthorityListEntrySearchCriteria() 
		{
			this.InitializeSpecificFields();
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="toCopy">Copy from</param>
		public MIndexCardAuthorityListEntrySearchCriteria(MIndexCardAuthorityListEntrySearchCriteria toCopy) 
		{	
			// Copies through the runtime type's copy constructor to keep subclasses. Null fields
			// give null in the copy.
			this.AuthList = (toCopy.AuthList != null) ? (MCode)System.Activator.CreateInstance(toCopy.AuthList.GetType(), toCopy.AuthList) : null;
			this.Entry = (toCopy.Entry != null) ? (MCode)System.Activator.CreateInstance(toCopy.Entry.GetType(), toCopy.Entry) : null;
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
