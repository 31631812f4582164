using System.Linq;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;
using TorroVan.JsonAttributes;
using TorroVan.LowLevel;
using TorroVan.Types;

namespace TorroVan.Messages {
	/// <summary>
	/// Request to load an external table list entry, with an optional filter list. All three fields
	/// start null.
	/// </summary>
	[System.Serializable]

	public class MExternalTableListLoadData : RestMessage, IMessage
	{
		/// <summary>
		/// Gets or Sets Instance
		/// </summary>
		
		[JsonProperty(PropertyName = "instance")]
		public MCode Instance = null;

		/// <summary>
		/// Gets or Sets Entry
		/// </summary>
		
		[JsonProperty(PropertyName = "entry")]
		public MCode Entry = null;

		/// <summary>
		/// Gets or Sets Filters
		/// </summary>
		
		[JsonProperty(PropertyName = "filters")]
		public MExternalTableListFilterList Filters = null;

		/// <summary>
		/// Default constructor
		/// Inialize Attributes to their default values
		/// </summary>
	
		public MExternalTableListLoadData() 
		{
			this.InitializeSpecificFields();
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="toCopy">Copy from</param>
		public MExternalTableListLoadData(MExternalTableListLoadData toCopy) 
		{	
			// Each reference field is copied through its runtime type's copy constructor, so
			// subclasses are kept and nulls stay null.
			this.Instance = (toCopy.Instance != null) ? (MCode)System.Activator.CreateInstance(toCopy.Instance.GetType(), toCopy.Instance) : null;
			this.Entry = (toCopy.Entry != null) ? (MCode)System.Activator.CreateInstance(toCopy.Entry.GetType(), toCopy.Entry) : null;
			// Filters is MExternalTableListFilterList, which is a different type from
			// MExternalTableListFilters above.
			this.Filters = (toCopy.Filters != null) ? (MExternalTableListFilterList)System.Activator.CreateInstance(toCopy.Filters.GetType(), toCopy.Filters) : null;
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
			this.Instance = null;
			this.Entry = null;
			this.Filters = null;
		}
	}
}
