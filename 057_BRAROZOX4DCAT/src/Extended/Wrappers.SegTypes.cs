using BRAROZO.X4D.CAT.Internal;
using System.Collections.Generic;

namespace BRAROZO.X4D.CAT.Extended
{
	/// <summary>
	/// Stores a match configuration as a set of multi-part snippeting specifiers.<para>
	/// For a first galance on what snippeting regexps exist,
	/// refer to the <link>URG 7.6.2. Snippeting Regular expressions</link></para>
	/// </summary>
	public class Boundaries
	{
		/// <summary>
		/// The Both, Left and Right lists are stored under the codes 3, 1 and 2 in the engine
		/// format of Dump and Load.
		/// </summary>
		internal List<string> _oRexpBoundsBoth;
		internal List<string> _oRexpBoundsLeft;
		internal List<string> _oRexpBoundsRight;
		internal List<string> _oBoundsBoth;
		internal List<string> _oBoundsLeft;
		internal List<string> _oBoundsRight;

		/// <summary>
		/// Gets or sets the rexp list which determine the
		/// segment boundaries within a line from left to right.<para>
		/// E.g. if the segement which is currently matched starts in the
		/// middle of a line, all instances of 'BoundaryRegex' encountered
		/// towards the right side of the line, enclose the selected region, too!
		/// Conversely the 'BoundaryText' is compared to the leftmost (previous)
		/// character, the segment is enclosed, if they are unequal.</para>
		/// <para>For a first galance on what snippeting regexps exist,
		/// refer to the <link>URG 7.6.2. Snippeting Regular expressions</link></para>
		/// </summary>
		public List<string> BoundaryRegex
		{
			// Each getter and setter calls Grant first, so the other five lists are never null
			// after a property access; the setter still accepts a null value for its own list.
			get{return Grant()._oRexpBoundsBoth;}
			set{Grant()._oRexpBoundsBoth = value;}
		}

		/// <summary>
		/// Gets or sets the rexp list which disable snippeting on the <b>left</b>
		/// hand side of a line segment.<para>
		/// This becomes significant only, if the line will be snipped within
		/// this region up or downwards. This features providea protection
		/// when snipping passes a barrier.</para>
		/// <para>For a first galance on what snippeting regexps exist,
		/// refer to the <link>URG 7.6.2. Snippeting Regular expressions</link></para>
		/// </summary>
		public List<string> BoundaryRegexLeft
		{
			get{return Grant()._oRexpBoundsLeft;}
			set{Grant()._oRexpBoundsLeft = value;}
		}

		/// <summary>
		/// Gets or sets the rexp list which disable snippeting on the <b>right</b>
		/// hand side of a line segment.<para>
		/// This becomes significant only, if the line will be snipped within
		/// this region up or downwards. This features providea protection
		/// when snipping passes a barrier.</para>
		/// <para>For a first galance on what snippeting regexps exist,
		/// refer to the <link>URG 7.6.2. Snippeting Regular expressions</link></para>
		/// </summary>
		public List<string> BoundaryRegexRight
		{
			get{return Grant()._oRexpBoundsRight;}
			set{Grant()._oRexpBoundsRight = value;}
		}

		/// <summary>
		/// Gets or sets the rexp list which enclose a line segment.<para>
		/// Whenever a string from this list is encountered during
		/// snipping a segment, the segment is terminated.</para>
		/// <para>For a first galance on what snippeting regexps exist,
		/// refer to the <link>URG 7.6.2. Snippeting Regular expressions</link></para>
		/// </summary>
		public List<string> BoundaryText
		{
			get{return Grant()._oBoundsBoth;}
			set{Grant()._oBoundsBoth = value;}
		}

		/// <summary>
		/// Gets or sets the rexp list which enclose a line segment
		/// at the <b>right</b> handside.<para>
		/// Whenever a string from this list is encountered during
		/// snipping a segment, the segment is terminated.</para>
		/// <para>For a first galance on what snippeting regexps exist,
		/// refer to the <link>URG 7.6.2. Snippeting Regular expressions</link></para>
		/// </summary>
		public List<string> BoundaryTextLeft
		{
			get{return Grant()._oBoundsLeft;}
			set{Grant()._oBoundsLeft = value;}
		}

		/// <summary>
		/// Gets or sets the rexp list which enclose a line segment
		/// at the <b>left</b> handside.<para>
		/// Whenever a string from this list is encountered during
		/// snipping a segment, the segment is terminated.</para>
		/// <para>For a first galance on what snippeting regexps exist,
		/// refer to the <link>URG 7.6.2. Snippeting Regular expressions</link></para>
		/// </summary>
		public List<string> BoundaryTextRight
		{
			get{return Grant()._oBoundsRight;}
			set{Grant()._oBoundsRight = value;}
		}

		/// <summary>
		/// Engine format: a tag name plus a side code; WriteToXML uses separate tag names and the
		/// two formats are not interchangeable.
		/// </summary>
		internal void Dump(Data oData)
		{
			AuxFct.Dump(oData, "BoundRexp", "3", _oRexpBoundsBoth);
			AuxFct.Dump(oData, "BoundRexp", "1", _oRexpBoundsLeft);
			AuxFct.Dump(oData, "BoundRexp", "2", _oRexpBoundsRight);
			AuxFct.Dump(oData, "Bound", "3", _oBoundsBoth);
			AuxFct.Dump(oData, "Bound", "1", _oBoundsLeft);
			AuxFct.Dump(oData, "Bound", "2", _oBoundsRight);
		}

		internal static Boundaries Load(Data oData)
		{
			Boundaries _o = new Boundaries();

			_o._oRexpBoundsBoth = AuxFct.Load(oData, "BoundRexp", "3");
			_o._oRexpBoundsLeft = AuxFct.Load(oData, "BoundRexp", "1");
			_o._oRexpBoundsRight = AuxFct.Load(oData, "BoundRexp", "2");
			_o._oBoundsBoth = AuxFct.Load(oData, "Bound", "3");
			_o._oBoundsLeft = AuxFct.Load(oData, "Bound", "1");
			_o._oBoundsRight = AuxFct.Load(oData, "Bound", "2");

			// An object whose six lists are all empty comes back as null, so callers must treat
			// null as "no boundaries".
			if (!_o.IsEmpty()) return _o;
			return null;
		}

		/// <summary>
		/// XML format for saving; LoadFromXML reads these same tag names back.
		/// </summary>
		internal void WriteToXML(Data oData)
		{
			AuxFct.Dump(oData, "RexpBoundBoth", _oRexpBoundsBoth);
			AuxFct.Dump(oData, "RexpBoundLeft", _oRexpBoundsLeft);
			AuxFct.Dump(oData, "RexpBoundRight", _oRexpBoundsRight);
			AuxFct.Dump(oData, "BoundBoth", _oBoundsBoth);
			AuxFct.Dump(oData, "BoundLeft", _oBoundsLeft);
			AuxFct.Dump(oData, "BoundRight", _oBoundsRight);
		}

		internal static Boundaries LoadFromXML(Data oData)
		{
			Boundaries _o = new Boundaries();

			_o._oRexpBoundsBoth = AuxFct.LoadFromXML(oData, "RexpBoundBoth");
			_o._oRexpBoundsLeft = AuxFct.LoadFromXML(oData, "RexpBoundLeft");
			_o._oRexpBoundsRight = AuxFct.LoadFromXML(oData, "RexpBoundRight");
			_o._oBoundsBoth = AuxFct.LoadFromXML(oData, "BoundBoth");
			_o._oBoundsLeft = AuxFct.LoadFromXML(oData, "BoundLeft");
			_o._oBoundsRight = AuxFct.LoadFromXML(oData, "BoundRight");

			// As in Load, an all-empty result is returned as null rather than as an empty object.
			if (!_o.IsEmpty()) return _o;
			return null;
		}

		internal bool IsEmpty()
		{
			if (!AuxFct.IsEmpty(_oRexpBoundsBoth)) return false;
			if (!AuxFct.IsEmpty(_oRexpBoundsLeft)) return false;
			if (!AuxFct.IsEmpty(_oRexpBoundsRight)) return false;
			if (!AuxFct.IsEmpty(_oBoundsBoth)) return false;
			if (!AuxFct.IsEmpty(_oBoundsLeft)) return false;
			if (!AuxFct.IsEmpty(_oBoundsRight)) return false;
			return true;
		}

		/// <summary>
		/// Fills only the lists that are null and returns this, so it can be chained in property
		/// accessors.
		/// </summary>
		internal Boundaries Grant()
		{
			if (_oRexpBoundsBoth == null) _oRexpBoundsBoth = new List<string>();
			if (_oRexpBoundsLeft == null) _oRexpBoundsLeft = new List<string>();
			if (_oRexpBoundsRight == null) _oRexpBoundsRight = new List<string>();
			if (_oBoundsBoth == null) _oBoundsBoth = new List<string>();
			if (_oBoundsLeft == null) _oBoundsLeft = new List<string>();
			if (_oBoundsRight == null) _oBoundsRight = new List<string>();
			return this;
		}

		/// <summary>
		/// Creates a new empty Boundaries object.
		/// </summary>
		public Boundaries()
		{
			Grant();
		}

		/// <summary>
		/// Copies the list references, not their contents, so the copy and the source share the
		/// same lists; the Grant call before this is overwritten by the assignments.
		/// </summary>
		internal static Boundaries Copy(Boundaries o)
		{
			if (o == null) return null;
			Boundaries n = new Boundaries();
			n.Grant();
			n._oRexpBoundsBoth = o._oRexpBoundsBoth;
			n._oRexpBoundsLeft = o._oRexpBoundsLeft;
			n._oRexpBoundsRight = o._oRexpBoundsRight;
			n._oBoundsBoth = o._oBoundsBoth;
			n._oBoundsLeft = o._oBoundsLeft;
			n._oBoundsRight = o._oBoundsRight;
			return n;
		}
	}

	/// <summary>
	/// Stores a match configuration as a set of multi-part Separator regexps.<para>
	/// For a first galance on what separator regexps exist,
	/// refer to the <link>URG 7.5.7. Separators</link></para>
	/// </summary>
	public class Separators
	{
		internal List<string> _oSepRexpList;
		internal List<string> _oSepValList;

		/// <summary>
		/// Gets or sets the rexp list of separators.<para>
		/// For a first galance on what separator regexps exist,
		/// refer to the <link>URG 7.5.7. Separators</link></para>
		/// </summary>
		public List<string> SeparatorRegex
		{
			get{return Grant()._oSepRexpList;}
			set{Grant()._oSepRexpList = value;}
		}

		/// <summary>
		/// Gets or sets the text list of separators.<para>
		/// For a first galance on what separator regexps exist,
		/// refer to the <link>URG 7.5.7. Separators</link></para>
		/// </summary>
		public List<string> SeparatorText
		{
			get{return Grant()._oSepValList;}
			set{Grant()._oSepValList = value;}
		}

		/// <summary>
		/// Engine tag SepRexp differs from the XML tag RexpSeparator; Separator is the same in both
		/// formats.
		/// </summary>
		internal void Dump(Data oData)
		{
			AuxFct.Dump(oData, "SepRexp", _oSepRexpList);
			AuxFct.Dump(oData, "Separator", _oSepValList);
		}

		internal void WriteToXML(Data oData)
		{
			AuxFct.Dump(oData, "RexpSeparator", _oSepRexpList);
			AuxFct.Dump(oData, "Separator", _oSepValList);
		}

		internal static Separators LoadFromXML(Data oData)
		{
			Separators _o = new Separators();

			_o._oSepRexpList = AuxFct.LoadFromXML(oData, "RexpSeparator");
			_o._oSepValList = AuxFct.LoadFromXML(oData, "Separator");

			// No separators at all loads as null, not as an empty object.
			if (!_o.IsEmpty()) return _o;
			return null;
		}

		internal bool IsEmpty()
		{
			if (!AuxFct.IsEmpty(_oSepRexpList)) return false;
			if (!AuxFct.IsEmpty(_oSepValList)) return false;
			return true;
		}

		internal Separators Grant()
		{
			if (_oSepRexpList == null) _oSepRexpList = new List<string>();
			if (_oSepValList == null) _oSepValList = new List<string>();
			return this;
		}

		/// <summary>
		/// Creates a new empty Separators object.
		/// </summary>
		public Separators()
		{
			Grant();
		}

		/// <summary>
		/// Shares the two lists with the source instead of copying their items.
		/// </summary>
		internal static Separators Copy(Separators o)
		{
			if (o == null) return null;
			Separators n = new Separators();
			n.Grant();
			n._oSepRexpList = o._oSepRexpList;
			n._oSepValList = o._oSepValList;
			return n;
		}
	}
}
