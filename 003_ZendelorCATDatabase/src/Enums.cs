using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;



namespace Zendelor.CAT.Database
{
	#region ECharMode
	[Flags]
	[ComVisible(true)]
	public enum ECharMode : int
	{
		/// <summary>
		/// <p>matching uses exact character matching, no special character classes are used</p>
		/// </summary>
		Exact = 0,

		/// <summary>
		/// <p>during comparison</p>
		/// A-Z = a-z
		/// </summary>
		IgnoreCase = 1,

		/// <summary>
		/// <p>A = a = Á = á and others</p>
		/// Use standard character classes to compare characters.
		/// </summary>
		UseStdClasses = 2,

		/// <summary>
		/// <p>replace 'ae' with 'ä' during comparison<br />
		/// replace 'oe' with 'ö' during comparison<br />
		/// replace 'ue' with 'ü' during comparison<br />
		/// replace 'ss' with 'ß' during comparison<br /></p>
		/// Expand umlauts during the comparison step.
		/// </summary>
		ExpandUmlauts = 4,

		/// <summary>
		/// <p>replace each 'á'with 'a' during comparison<br />
		/// replace each 'é'with 'e' during comparison<br />
		/// replace each 'í'with 'i' during comparison<br />
		/// replace each 'ó'with 'o' during comparison<br />
		/// replace each 'ú'with 'u' during comparison<br /></p>
		/// An input like 'en cafe' should be matched with 'en café'.
		/// </summary>
		IgnoreAccents = 8,

		/// <summary>The DCat2 spelling of UseStdClasses.</summary>
		Regular = UseStdClasses
	}
	#endregion
	#region ECompletionMode
	[Flags]
	[ComVisible(true)]
	public enum ECompletionMode : int
	{
		No = 0,
		Before = 1,
		Behind = 2,
		Exact = No,
		FromStart = Behind,
	}
	#endregion

	public enum EKeyBound
	{
		AtStringBound = 0,
		AtWordBound = 1,
		Inside = 2,
		Outside = 3,
		// the match config's spellings: no completion on that side / completion / word bound / inside a word
		eDontCare = AtStringBound,
		eWhole = Outside,
		eStart = AtWordBound,
		eStop = AtWordBound,
		eIgnore = Inside
	}

}
