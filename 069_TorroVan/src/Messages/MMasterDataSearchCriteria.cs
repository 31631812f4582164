using System.Linq;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;
using TorroVan.JsonAttributes;
using TorroVan.LowLevel;
using TorroVan.Types;

namespace TorroVan.Messages {
	/// <summary>
	/// Adds text filters to MSearchCriteria. All three start null.
	/// </summary>
	[System.Serializable]

	public class MMasterDataSearchCriteria : MSearchCriteria
	{
		/// <summary>
		/// Gets or Sets CodeContaining
		/// </summary>
		
		[JsonProperty(PropertyName = "codeContaining")]
		public string CodeContaining = null;

		/// <summary>
		/// Gets or Sets LabelContaining
		/// </summary>
		
		[JsonProperty(PropertyName = "labelContaining")]
		public string LabelContaining = null;

		/// <summary>
		/// Gets or Sets DescriptionContaining
		/// </summary>
		
		[JsonProperty(PropertyName = "descriptionContaining")]
		public string DescriptionContaining = null;

		/// <summary>
		/// Sort column values. The creation and update date columns use the shortened names
		/// "CRDATE" and "UPDDATE", not their constant names.
		/// </summary>
		public static readonly string SORTING_SORTCOLUMN_CODE = "CODE";

		public static readonly string SORTING_SORTCOLUMN_LABEL = "LABEL";

		public static readonly string SORTING_SORTCOLUMN_DESCRIPTION = "DESCRIPTION";

		public static readonly string SORTING_SORTCOLUMN_CREATION_DATE = "CRDATE";

		public static readonly string SORTING_SORTCOLUMN_UPDATE_DATE = "UPDDATE";

		/// <summary>
		/// Gets all constant values defined in SortColumn enum
		/// </summary>
		public static readonly string[] ALL_SORTING_SORTCOLUMN = { SORTING_SORTCOLUMN_CODE,SORTING_SORTCOLUMN_LABEL,SORTING_SORTCOLUMN_DESCRIPTION,SORTING_SORTCOLUMN_CREATION_DATE,SORTING_SORTCOLUMN_UPDATE_DATE };

		/// <summary>
		/// Default constructor
		/// Inialize Attributes to their default values
		/// </summary>
	
		public MMasterDataSearchCriteria() 
		{
			// Nothing is set here, so all three text filters stay null.
			this.InitializeSpecificFields();
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="toCopy">Copy from</param>
		public MMasterDataSearchCriteria(MMasterDataSearchCriteria toCopy) : base(toCopy)
		{	
			// String fields, so these copies do not share mutable state with the source.
			this.CodeContaining = toCopy.CodeContaining;
			this.LabelContaining = toCopy.LabelContaining;
			this.DescriptionContaining = toCopy.DescriptionContaining;
		}

		/// <summary>
		/// Initialize all parameters to their default values
		/// </summary>
        public override void Initialize()
        {
			// Resets the inherited search criteria before this class's own fields.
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
