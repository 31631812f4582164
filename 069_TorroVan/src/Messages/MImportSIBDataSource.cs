using System.Linq;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;
using TorroVan.JsonAttributes;
using TorroVan.LowLevel;
using TorroVan.Types;

namespace TorroVan.Messages {
	/// <summary>
	/// Import data source carrying a workflow code on top of the MImportDataSource fields.
	/// </summary>
	[System.Serializable]

	public class MImportSIBDataSource : MImportDataSource
	{
		/// <summary>
		/// Gets or Sets Workflow
		/// </summary>
		
		[JsonProperty(PropertyName = "workflow")]
		public MCode Workflow = null;

		/// <summary>
		/// Default constructor
		/// Inialize Attributes to their default values
		/// </summary>
	
		public MImportSIBDataSource() 
		{
			this.InitializeSpecificFields();
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="toCopy">Copy from</param>
		public MImportSIBDataSource(MImportSIBDataSource toCopy) : base(toCopy)
		{	
			// The base copy constructor has already copied the inherited fields. The workflow code
			// is copied through its runtime type so a subclass survives.
			this.Workflow = (toCopy.Workflow != null) ? (MCode)System.Activator.CreateInstance(toCopy.Workflow.GetType(), toCopy.Workflow) : null;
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
