using System;
using System.Resources;

using BRAROZO.X4D.CAT.Internal;

namespace BRAROZO.X4D.CAT.Internal
{   
	/// <summary>
	/// Options for regular expression compilation and execution.
	/// 
	/// Some options like <see cref="RexpCompileOpts.MultiLine"/> enable to process
    /// the linguistic input line by line.
	/// </summary>
	[Flags]
	public enum RexpCompileOpts
	{
		/// <summary>Ignore Upper/Lowercasing of input.</summary>
		IgnoreCase		= 0x000001,

		/// <summary>Use Multiline mode - change behaviour of ^ and $ anchors</summary>
		MultiLine		= 0x000002,

		/// <summary>Do not process input as multi-lines.</summary>
		SingleLine		= 0x000004,

		/// <summary>Ignore whitespace within the regular expression patterns.</summary>
		IgnorePatternWhitespace = 0x000008,

		/// <summary>Add whitespace to ignored linguistic input elements.</summary>
		IgnoreInputWhitespace = 0x000010,

		/// <summary>Expand German Umlauts</summary>
		ExpandUmlauts	= 0x000020,

		/// <summary>Switch matching between [^]\w beginning of WORD</summary>
		StartAtWord		= 0x000200,

		/// <summary>Switch matching between [$\W] following WORD</summary>
		StopAtWord		= 0x000800,

        /// <summary>Switch matching of end to segment bounds.</summary>
        StopAtSeg       = 0x000400,

	    /// <summary>Switch matching of beginning to segment bounds.</summary>
	    StartAtSeg      = 0x000100,

		/// <summary>Verbatim matching.</summary>
		Verbatim		= 0x001000,

		/// <summary>Switch matching of beginning to include word separators</summary>
		StartAtSep		= 0x002000,

		/// <summary>Switch matching of end to include word separators.</summary>
		StopAtSep		= 0x004000,

		/// <summary>Use .NET definition of Word Bounds.</summary>
		DotNetWordBounds = 0x020000,

		/// <summary>Switch matching beginning anchored to line feed of input.</summary>
		StartAtInput	= 0x100000,

		/// <summary>Switch matching of end to line feed of input.</summary>
		StopAtInput		= 0x200000,

		/// <summary>Interpret TAB as a white space.</summary>
		TabAsSpace		= 0x010000,

	    /// <summary>Enumerated items are so-called counters: holds an index function.</summary>
	    UseCounters		= 0x040000,

		/// <summary>For internal use only.</summary>
		Debug			= 0x40000000,

		// The names the CAT library (057) uses for the same options.
		NoCase			= IgnoreCase,
		Comments		= IgnorePatternWhitespace,
		IgnoreSpace		= IgnoreInputWhitespace,
		ExpandUml		= ExpandUmlauts,
		WithWord		= StartAtWord,
		WithWordEnd		= StopAtWord,
		WithLin			= StartAtSeg,
		WithLinEnd		= StopAtSeg,
		AtSep			= StartAtSep,
		AtSepEnd		= StopAtSep,
		WithTran		= StartAtInput,
		WithTranEnd		= StopAtInput,

		/// <summary>Compile for matching with errors ("jungle" of alternatives).</summary>
		JungleRexp		= 0x080000
	}
}
