using System.Linq;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;
using TorroVan.JsonAttributes;
using TorroVan.LowLevel;
using TorroVan.Types;

namespace TorroVan.Messages {
	/// <summary>
	/// Identifies a long-term archive item and its transfer for a restore. Both start null.
	/// </summary>
	[System.Serializable]

	public class MLTARestoreData : RestMessage, IMessage
	{
		/// <summary>
		/// Gets or Sets LtaId
		/// </summary>
		
		[JsonProperty(PropertyName = "ltaId")]
		public MLTAID LtaId = null;

		/// <summary>
		/// Gets or Sets TransferId
		/// </summary>
		
		[JsonProperty(PropertyName = "transferId")]
		public MLTATransferID TransferId = null;

		/// <summary>
		/// Default constructor
		/// Inialize Attributes to their default values
		/// </summary>
	
		public MLTARestoreData() 
		{
			this.InitializeSpecificFields();
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="toCopy">Copy from</param>
		public MLTARestoreData(MLTARestoreData toCopy) 
		{	
			// Each ID is copied through its runtime type's copy constructor. Null stays null.
			this.LtaId = (toCopy.LtaId != null) ? (MLTAID)System.Activator.CreateInstance(toCopy.LtaId.GetType(), toCopy.LtaId) : null;
			this.TransferId = (toCopy.TransferId != null) ? (MLTATransferID)System.Activator.CreateInstance(toCopy.TransferId.GetType(), toCopy.TransferId) : null;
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
