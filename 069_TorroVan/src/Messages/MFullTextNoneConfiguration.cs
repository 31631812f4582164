using System.Linq;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;
using TorroVan.JsonAttributes;
using TorroVan.LowLevel;
using TorroVan.Types;

namespace TorroVan.Messages {
	/// <summary>
	/// Full Text index configuration that always returns no values.
	/// </summary>
	[System.Serializable]

	public class MFullTextNoneConfiguration : MFullTextConfiguration
	{
	
		/// <summary>
		/// Default constructor
		/// Inialize Attributes to their default values
		/// </summary>
	
		public MFullTextNoneConfiguration() 
		{
			// Adds no fields, so all state comes from MFullTextConfiguration.
			this.InitializeSpecificFields();
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="toCopy">Copy from</param>
		public MFullTextNoneConfiguration(MFullTextNoneConfiguration toCopy) : base(toCopy)
		{	
		}

		/// <summary>
		/// Initialize all parameters to their default values
		/// </summary>
        public override void Initialize()
        {
			// The base is reset first, then this class's own fields, which are none.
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
