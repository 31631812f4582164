using System.Linq;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;
using TorroVan.JsonAttributes;
using TorroVan.LowLevel;
using TorroVan.Types;

namespace TorroVan.Messages {
	/// <summary>
	/// Create request that adds a code to the update data fields.
	/// </summary>
	[System.Serializable]

	public class MMasterDataCreateData : MMasterDataUpdateData
	{
		/// <summary>
		/// Gets or Sets Code
		/// </summary>
		
		[JsonProperty(PropertyName = "code")]
		public MCode Code = null;

		/// <summary>
		/// Default constructor
		/// Inialize Attributes to their default values
		/// </summary>
	
		public MMasterDataCreateData() 
		{
			// Base constructors run first, so the labels, descriptions and binary data are already
			// initialized here.
			this.InitializeSpecificFields();
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="toCopy">Copy from</param>
		public MMasterDataCreateData(MMasterDataCreateData toCopy) : base(toCopy)
		{	
			// The base copy constructor handled the inherited fields. The code is copied through
			// its runtime type so a subclass is kept.
			this.Code = (toCopy.Code != null) ? (MCode)System.Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null;
		}

		/// <summary>
		/// Initialize all parameters to their default values
		/// </summary>
        public override void Initialize()
        {
			// Resets the inherited fields before this class's own.
			base.Initialize();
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
