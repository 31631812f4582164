namespace BRAROZO.X4D.CAT.Database
{
	/// <summary>
	/// RegexOption class for the option handling of <see cref="BRAROZO.X4D.CAT.RegularExpressions.EngineCollection"/>.
	/// </summary>
	public class RegexOptions
	{
		/// <summary>
		/// Determines whether case insensitive matching is performed.
		/// </summary>
		public bool IgnoreCase { get; set; }
		
		/// <summary>
		/// Determines whether whitespace in the dictionary is ignored.
		/// </summary>
		public bool IgnoreDictionaryWhitespace { get; set; }
		
		/// <summary>
		/// A string of ignored dictionary characters.
		/// </summary>
		public string IgnoreDictionaryCharacters { get; set; }
		
		/// <summary>
		/// Determines whether umlaut expansion is performed.
		/// </summary>
		public bool ExpandUmlauts { get; set; }
		
		/// <summary>
		/// <see cref="MaxDeviation"/> for the fuzzy matching.
		/// </summary>
		public MaxDeviation MaxDeviation {get;set;}
		
		/// <summary>
		/// Initializes a new instance of the <see cref="RegexOptions"/> class.
		/// </summary>
		public RegexOptions()
		{
			// Created up front, so a caller can set its fields without checking for null first.
			MaxDeviation	= new MaxDeviation();
		}
	}
}
