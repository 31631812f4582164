using System.Collections.Generic;
using System.Linq;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;
using TorroVan.JsonAttributes;
using TorroVan.LowLevel;
using TorroVan.Types;

namespace TorroVan.Messages {
	/// <summary>
	/// Wraps a list of filters. An empty list is the starting state.
	/// </summary>
	[System.Serializable]

	public class MExternalTableListFilters : RestMessage, IMessage
	{
		/// <summary>
		/// Gets or Sets Filters
		/// </summary>
		
		[JsonProperty(PropertyName = "filters")]
		public IList<MExternalTableListFilter> Filters = new List<MExternalTableListFilter>();

		/// <summary>
		/// Default constructor
		/// Inialize Attributes to their default values
		/// </summary>
	
		public MExternalTableListFilters() 
		{
			this.InitializeSpecificFields();
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="toCopy">Copy from</param>
		public MExternalTableListFilters(MExternalTableListFilters toCopy) 
		{	
			// Creates a new list, but the filter objects themselves are shared with the source.
			// Editing one filter through the copy changes the original. A null source list throws.
			this.Filters = new List<MExternalTableListFilter>(toCopy.Filters);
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
