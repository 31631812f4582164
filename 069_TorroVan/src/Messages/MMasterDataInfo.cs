using System.Linq;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;
using TorroVan.JsonAttributes;
using TorroVan.LowLevel;
using TorroVan.Types;

namespace TorroVan.Messages {
	/// <summary>
	/// Read-side master data record with code, state, dates and original file name.
	/// </summary>
	[System.Serializable]

	public class MMasterDataInfo : MMasterDataData
	{
		/// <summary>
		/// Gets or Sets Code
		/// </summary>
		
		[JsonProperty(PropertyName = "code")]
		public MCode Code = null;

		/// <summary>
		/// Gets or Sets State
		/// </summary>
		
		[JsonProperty(PropertyName = "state")]
		public MState State = null;

		/// <summary>
		/// Gets or Sets CreationDate
		/// </summary>
		
		[JsonProperty(PropertyName = "creationDate")]
		public System.DateTime CreationDate = default(System.DateTime);

		/// <summary>
		/// Gets or Sets UpdateDate
		/// </summary>
		
		[JsonProperty(PropertyName = "updateDate")]
		public System.DateTime UpdateDate = default(System.DateTime);

		/// <summary>
		/// Gets or Sets OriginalFileName
		/// </summary>
		
		[JsonProperty(PropertyName = "originalFileName")]
		public string OriginalFileName = null;

		/// <summary>
		/// Gets or Sets CompiledVersionDate
		/// </summary>
		
		[JsonProperty(PropertyName = "compiledVersionDate")]
		public System.DateTime? CompiledVersionDate = null;

		/// <summary>
		/// Default constructor
		/// Inialize Attributes to their default values
		/// </summary>
	
		public MMasterDataInfo() 
		{
			// Dates start at default(DateTime). CompiledVersionDate starts null.
			this.InitializeSpecificFields();
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="toCopy">Copy from</param>
		public MMasterDataInfo(MMasterDataInfo toCopy) : base(toCopy)
		{	
			// Copies through the runtime type's copy constructor so subclasses of MCode and MState
			// survive. Null stays null.
			this.Code = (toCopy.Code != null) ? (MCode)System.Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null;
			this.State = (toCopy.State != null) ? (MState)System.Activator.CreateInstance(toCopy.State.GetType(), toCopy.State) : null;
			this.CreationDate = toCopy.CreationDate;
			this.UpdateDate = toCopy.UpdateDate;
			this.OriginalFileName = toCopy.OriginalFileName;
			// Nullable copy, so null stays null rather than becoming default(DateTime).
			this.CompiledVersionDate = toCopy.CompiledVersionDate;
		}

		/// <summary>
		/// Initialize all parameters to their default values
		/// </summary>
        public override void Initialize()
        {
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
