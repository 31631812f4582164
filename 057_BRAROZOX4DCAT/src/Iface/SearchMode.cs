namespace BRAROZO.X4D.CAT.Iface
{
	/// <summary>
	/// Describes how Text is to be looked up:
	/// </summary>
	public enum SearchMode
	{
		/// <summary>
		/// Whole text is an aggregation of individual characters that are catenated one at a time, no spacing.
		/// </summary>
		WholeText	= 0,		// .............
		/// <summary>
		/// Whole text really is a single word. Not catenated, spaced.
		/// </summary>
		Completion	= 1,		// .Wo.r.d.????*
		/// <summary>
		/// Whole text is catenated where space is an indicator for searching for a whole word.
		/// </summary>
		WordWise	= 2,		// ....* ...
	}
}
