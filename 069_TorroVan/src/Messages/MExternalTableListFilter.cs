using System.Linq;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;
using TorroVan.JsonAttributes;
using TorroVan.LowLevel;
using TorroVan.Types;

namespace TorroVan.Messages {
	/// <summary>
	/// A filter to be applied onto external tables.Right now, this filter only supports the VARCHAR sql type an&#x27; can&#x27;t be used for &#x27;IN&#x27; criterias.
	/// </summary>
	[System.Serializable]

	public class MExternalTableListFilter : RestMessage, IMessage
	{
		/// <summary>
		/// The column used for the filter.
		/// </summary>
		
		[JsonProperty(PropertyName = "expression")]
		public string Expression = null;

		/// <summary>
		/// The type of the value,defines the sql type.
		/// </summary>
		
		[JsonProperty(PropertyName = "type")]
		public string Type = null;

		/// <summary>
		/// The value to search.
		/// </summary>
		
		[JsonProperty(PropertyName = "value")]
		public string Value = null;

		/// <summary>
		/// Defines the search operator.
		/// </summary>
		
		[JsonProperty(PropertyName = "operator")]
		public string Operator = null;

		/// <summary>
		/// Defines how the comparison behaves,allowed values: &lt;br /&gt;&lt;ul&gt;&lt;li&gt;&lt;b&gt; DB&lt;/b&gt; &lt;i&gt;Default comparison of the database&lt;/i&gt;&lt;/li&gt; &lt;li&gt;&lt;b&gt;CI&lt;/b&gt; &lt;i&gt;Case insensitive using UPPER function&lt;/i&gt;&lt;/li&gt; &lt;li&gt;&lt;b&gt;AI&lt;/b&gt; &lt;i&gt;Accent insensitive using UTF8-translation-table&lt;/i&gt;&lt;/li&gt;
		/// </summary>
		
		[JsonProperty(PropertyName = "comparisonMode")]
		public string ComparisonMode = null;

		/// <summary>
		/// The only value listed in ALL_TYPE, and also the default applied by
		/// InitializeSpecificFields.
		/// </summary>
		public static readonly string TYPE_VARCHAR = "VARCHAR";

		/// <summary>
		/// Gets all constant values defined in Type enum
		/// </summary>
		public static readonly string[] ALL_TYPE = { TYPE_VARCHAR };

		/// <summary>
		/// The default operator set by InitializeSpecificFields.
		/// </summary>
		public static readonly string OPERATOR_CONTAINS = "CONTAINS";

		public static readonly string OPERATOR_STARTS_WITH = "STARTS_WITH";

		/// <summary>
		/// Gets all constant values defined in Operator enum
		/// </summary>
		public static readonly string[] ALL_OPERATOR = { OPERATOR_CONTAINS,OPERATOR_STARTS_WITH };

		/// <summary>
		/// DB comparison.
		/// </summary>
		public static readonly string COMPARISONMODE_DB_DEFAULT = "DB";

		/// <summary>
		/// Case Insensitive Comparison.
		/// </summary>
		public static readonly string COMPARISONMODE_CASE_INSENSITIVE = "CI";

		/// <summary>
		/// Accent Insensitive Comparison.
		/// </summary>
		public static readonly string COMPARISONMODE_ACCENT_INSENSITIVE = "AI";

		/// <summary>
		/// Gets all constant values defined in ComparisonMode enum
		/// </summary>
		public static readonly string[] ALL_COMPARISONMODE = { COMPARISONMODE_DB_DEFAULT,COMPARISONMODE_CASE_INSENSITIVE,COMPARISONMODE_ACCENT_INSENSITIVE };

		/// <summary>
		/// Default constructor
		/// Inialize Attributes to their default values
		/// </summary>
	
		public MExternalTableListFilter() 
		{
			// Sets Type, Operator and ComparisonMode to their defaults. Expression and Value stay
			// null until the caller sets them.
			this.InitializeSpecificFields();
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="toCopy">Copy from</param>
		public MExternalTableListFilter(MExternalTableListFilter toCopy) 
		{	
			// The fields are strings, so copying the references gives an independent copy in
			// practice.
			this.Expression = toCopy.Expression;
			this.Type = toCopy.Type;
			this.Value = toCopy.Value;
			this.Operator = toCopy.Operator;
			this.ComparisonMode = toCopy.ComparisonMode;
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
			// These literals must match TYPE_VARCHAR, OPERATOR_CONTAINS and
			// COMPARISONMODE_DB_DEFAULT. If a constant changes, change the matching literal here
			// too. Initialize() overwrites any values the caller set, which is not the case for
			// Expression and Value.
			this.Type = "VARCHAR";
			this.Operator = "CONTAINS";
			this.ComparisonMode = "DB";
		}
	}
}
