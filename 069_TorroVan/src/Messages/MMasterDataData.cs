using System.Collections.Generic;
using System.Linq;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;
using TorroVan.JsonAttributes;
using TorroVan.LowLevel;
using TorroVan.Types;

namespace TorroVan.Messages {
	/// <summary>
	/// Abstract base for master data messages. The JsonSubtypes converter uses the "sdstype"
	/// property to pick the concrete class.
	/// </summary>
	[System.Serializable]
	[JsonConverter(typeof(JsonSubtypes), "sdstype")]

	public abstract class MMasterDataData : RestMessage, IMessage
	{
		/// <summary>
		/// Gets or Sets Labels
		/// </summary>
		
		[JsonProperty(PropertyName = "labels")]
		public IList<MLocalizedLabel> Labels = new List<MLocalizedLabel>();

		/// <summary>
		/// Gets or Sets Descriptions
		/// </summary>
		
		[JsonProperty(PropertyName = "descriptions")]
		public IList<MLocalizedDescription> Descriptions = new List<MLocalizedDescription>();

		/// <summary>
		/// Gets or Sets SdsType
		/// Normally used for deserialization
		/// </summary>
		[JsonProperty(PropertyName = "sdstype")]
		public string SdsType { get { return this.GetType().Name; } }
		
		/// <summary>
		/// Default constructor
		/// Inialize Attributes to their default values
		/// </summary>
	
		public MMasterDataData() 
		{
			// Labels and Descriptions start as empty lists, not null.
			this.InitializeSpecificFields();
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="toCopy">Copy from</param>
		public MMasterDataData(MMasterDataData toCopy) 
		{	
			// New lists, but the label and description objects are shared with the source. A null
			// source list throws.
			this.Labels = new List<MLocalizedLabel>(toCopy.Labels);
			this.Descriptions = new List<MLocalizedDescription>(toCopy.Descriptions);
		}

		/// <summary>
		/// Initialize all parameters to their default values
		/// </summary>
        public virtual void Initialize()
        {
			// Subclasses override this and call base.Initialize() before resetting their own
			// fields.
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
