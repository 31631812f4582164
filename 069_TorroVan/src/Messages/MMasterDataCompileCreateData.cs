using System.Linq;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;
using TorroVan.JsonAttributes;
using TorroVan.LowLevel;
using TorroVan.Types;

namespace TorroVan.Messages {
	/// <summary>
	/// Request to compile master data from binary content, with an optional compilation date.
	/// </summary>
	[System.Serializable]

	public class MMasterDataCompileCreateData : RestMessage, IMessage
	{
		/// <summary>
		/// Optional parameter: it indicates the date of the master data compilation. The default date value is the current date.
		/// </summary>
		
		[JsonProperty(PropertyName = "masterDataDate")]
		public System.DateTime MasterDataDate = default(System.DateTime);

		/// <summary>
		/// Gets or Sets BinaryData
		/// </summary>
		
		[JsonProperty(PropertyName = "binaryData")]
		public TorroVan.Types.BinaryData BinaryData = new TorroVan.Types.BinaryData();

		/// <summary>
		/// Default constructor
		/// Inialize Attributes to their default values
		/// </summary>
	
		public MMasterDataCompileCreateData() 
		{
			// Nothing is set here. MasterDataDate stays default(DateTime) and BinaryData is a new
			// empty instance from its initializer.
			this.InitializeSpecificFields();
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="toCopy">Copy from</param>
		public MMasterDataCompileCreateData(MMasterDataCompileCreateData toCopy) 
		{	
			// The date and the BinaryData are copied.
			this.MasterDataDate = toCopy.MasterDataDate;
			this.BinaryData = toCopy.BinaryData;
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
