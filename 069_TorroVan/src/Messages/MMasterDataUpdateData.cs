using System.Linq;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;
using TorroVan.JsonAttributes;
using TorroVan.LowLevel;
using TorroVan.Types;

namespace TorroVan.Messages {
	/// <summary>
	/// Update request carrying master data content as binary data on top of labels and
	/// descriptions.
	/// </summary>
	[System.Serializable]

	public class MMasterDataUpdateData : MMasterDataData
	{
		/// <summary>
		/// Gets or Sets BinaryData
		/// </summary>
		
		[JsonProperty(PropertyName = "binaryData")]
		public TorroVan.Types.BinaryData BinaryData = new TorroVan.Types.BinaryData();

		/// <summary>
		/// Default constructor
		/// Inialize Attributes to their default values
		/// </summary>
	
		public MMasterDataUpdateData() 
		{
			// BinaryData is a new empty instance from its field initializer, and nothing else is
			// set here.
			this.InitializeSpecificFields();
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="toCopy">Copy from</param>
		public MMasterDataUpdateData(MMasterDataUpdateData toCopy) : base(toCopy)
		{	
			this.BinaryData = toCopy.BinaryData;
		}

		/// <summary>
		/// Initialize all parameters to their default values
		/// </summary>
        public override void Initialize()
        {
			// Resets the inherited fields before this class's own, which are none.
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
