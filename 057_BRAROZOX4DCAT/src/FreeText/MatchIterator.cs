using BRAROZO.X4D.CAT;

namespace BRAROZO.X4D.CAT.FreeText
{
	/// <summary>
	/// Boundary für die nächste Suche
	/// </summary>
	/// <remarks>Benennung aufgrund von analogen Suchen in BRAROZO.dll:<br/>
	/// - CAT.Character->ANYWHERE (Standard-Additiv-Search)<br/>
	/// - WITH_WORD->WITHIN_CONTIG_TEXT (Standard-Additiv-Search)<br/>
	/// - WITH_SEGMENT->CLIPPED_OR_ERROR_WORD (NUVI-Suche)</remarks>
	public enum Boundary
	{
		/// <summary>Das Keyword darf an jeder Textstelle beginnen und aufhören</summary>
		Anywhere		= 0,
		/// <summary>Das Keyword darf nur innerhalb von Worten gefunden werden.</summary>
		WithWord		= 1,
		/// <summary>Das Keyword darf nur innerhalb von Word-Bildern (im Gegensatz zu GUI-Worten) gefunden werden.</summary>
		WithSegment		= 2,
		/// <summary>.... Vermutlich: Das Keyword muss innerhalb von bekanntem Freitext sein</summary>
		WithInput		= 3,
		/// <summary>Das Keyword muss mit einem Trennzeichen beginnen. </summary>
		AtSeparator		= 4,
		/// <summary>Completion-Suche, also nur am Ende. </summary>
		///
		Completion		= 10,
		/// <summary>The search-field configurator's (033) spelling of word bounds.</summary>
		Yes				= WithWord,
		// spellings of the context engine (050)
		None = Anywhere, bDisabled = Anywhere, Word = WithWord, Recognized = WithSegment
	}


	/// <summary>
	/// Capturing-Modus für Aufbau der Segment-Liste auf dem Match
	/// </summary>
	public enum CapturingMode
	{
		/// <summary>
		/// Bits 0 and 1 pick touching, half contained or contained; 4 and 8 pick segments or words,
		/// for example 4 plus 1 gives AllHalfContainedSegments.
		/// </summary>
		AllTouchingChars		= 0,
		AllHalfContainedChars	= 1,
		AllContainedChars		= 2,
		AllTouchingSegments		= 4,
		AllHalfContainedSegments= 5,
		AllContainedSegments	= 6,
		AllTouchingWords		= 8,
		AllHalfContainedWords	= 9,
		AllContainedWords		= 10,
		// spellings of the context engine (050)
		LineStart = AllTouchingChars, SubEntries = AllTouchingSegments
	}


	/// <summary>
	/// Liefert die Bilddaten einer Seite.
	/// </summary>
	public delegate byte[] GetPageBlobDelegate(int iPage);


}
