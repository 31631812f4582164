/*
 * Models recognised text and amount hypotheses: PageItem asks a recognition result for every line
 * on a page and builds LineItem lists of WordItem objects, each with a BoxClass rectangle and a
 * character index into its line's Text. LineItem and PageItem then cut lines and line ranges by
 * character index, x position or word gaps into new LineItem objects for further matching.
 * HypClass holds parallel index lists (Tax, Gross, Netto, Vat) that point into one shared
 * List<IntItem>, with HypLine and HypSummand giving per-position views of it. The remaining
 * classes are comparers and sortable index lists used to order those hypotheses, sets and items.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Collections;

namespace DContextEngine.Finders
{
	/// <summary>
	/// A list of strings ordered lexicographically, element by element, with the shorter list first
	/// when one is a prefix of the other.
	/// </summary>
	class StringList : List<String>, IComparable<StringList> {
		#region IComparable<StringList> Members

		/// <summary>
		/// Each pair of elements is compared with String.CompareTo, so the order is
		/// culture-sensitive. For example, ["a","b"] sorts before ["a","b","c"], and both sort
		/// before ["b"].
		/// </summary>
		public int CompareTo(StringList other) {
            int Cmp;
			for (int i = 0; i < Math.Min(this.Count, other.Count); i++)
				if ((Cmp=this[i].CompareTo(other[i])) != 0)
					return Cmp;
			if (this.Count < other.Count)
				return -1;
			if (other.Count < this.Count)
				return 1;
			return 0;
		}

		/// <summary>
		/// Copies the elements of OldList into the new list, so the two lists can change
		/// independently afterwards.
		/// </summary>
		public StringList(StringList OldList) {
			this.InsertRange(0, OldList);
		}

		public StringList() {
		}

		#endregion
	}

    /// <summary>
    /// A set of ints with a total order. Equal sets compare 0, subsets sort before supersets, other
    /// sets are ordered by size, and sets of the same size are ordered by creation order.
    /// </summary>
    class ComparableIntSet : HashSet<int>, IComparable
    {
        #region IComparable Members
        /// <summary>
        /// This counter is shared by every instance, so each constructed set gets the next number,
        /// starting at 1.
        /// </summary>
        static int _CurrentCreationId = 0;
        int _CreationId;

        /// <summary>
        /// An object of any other type always compares as greater than this set. For {1,2} against
        /// {1,2,3}, the subset test returns -1. For {1,9} against {2,3}, the counts are equal, so
        /// the set created earlier is the smaller one.
        /// </summary>
        public int CompareTo(object Other)
        {
            if (Other.GetType() != this.GetType())
                return 1;
            ComparableIntSet OtherSet = (ComparableIntSet)Other;
            if (this.SetEquals(OtherSet))
                return 0;
            if (this.IsSubsetOf(OtherSet))
                return -1;
            if (this.IsSupersetOf(OtherSet))
                return 1;
            if (this.Count > OtherSet.Count)
                return 1;
            if (this.Count < OtherSet.Count)
                return -1;
            if (this.CreationId > OtherSet.CreationId)
                return 1;
            if (this.CreationId < OtherSet.CreationId)
                return -1;
            return 1;
        }

        public int CreationId
        {
            get
            {
                return _CreationId;
            }
        }

        /// <summary>
        /// Takes the next value of the static counter so that sets of equal size and content class
        /// still have a fixed tie-break.
        /// </summary>
        public ComparableIntSet() : base()
        {
            _CurrentCreationId++;
            _CreationId = _CurrentCreationId;
        }
        #endregion
    }

    /// <summary>
    /// A read-only view of one position in an owning HypClass. Each property reads the owner's list
    /// at that position on every call, so it reflects later changes to the owner.
    /// </summary>
    class HypSummand {
        protected HypClass _Owner;
        protected int _Index;

        public HypSummand(HypClass Owner, int Index) {
            _Index = Index;
            _Owner = Owner;

        }

        internal double  Tax {
			get { return _Owner.Tax[_Index]; }
		}

        internal int  Gross {
			get { return _Owner.Gross[_Index]; }
		}

        internal int  Vat {
			get { return _Owner.Vat[_Index]; }
		}

        internal int  Netto {
			get { return _Owner.Netto[_Index]; }
		}
    }

    /// <summary>
    /// Like HypSummand, this reads one index position of the owner's parallel lists live. Gross,
    /// Netto and Vat return positions in the owner's Vals list, not amounts.
    /// </summary>
    class HypLine
    {
        protected HypClass _Owner;
        private int _Idx;

        public HypLine(HypClass Owner, int Idx)
        {
            _Owner = Owner;
            _Idx = Idx;
        }

        public double Tax
        {
            get
            {
                return _Owner.Tax[_Idx];
            }
        }

        public int Gross
        {
            get
            {
                return _Owner.Gross[_Idx];
            }
        }

        public int Netto
        {
            get
            {
                return _Owner.Netto[_Idx];
            }
        }
        public int Vat
        {
            get
            {
                return _Owner.Vat[_Idx];
            }
        }
        /// <summary>
        /// Uses the Vat, Gross and Netto positions to look up the actual IntItem values in the
        /// owner's Vals list, while Tax is printed directly.
        /// </summary>
        public string DebugString {
            get {
                string DebugText;
                DebugText = "VAT rate: " + Tax.ToString() + " VAT: " + _Owner.Vals[Vat].Value.ToString() + " Gross: " +
                    _Owner.Vals[Gross].Value.ToString() + " Netto: " + _Owner.Vals[Netto].Value.ToString();
                return DebugText;
            }
        }
    }


	/// <summary>
	/// One hypothesis: for each line position i, Tax[i] is a rate and Gross[i], Netto[i] and Vat[i]
	/// are indices into Vals. SumIdx is an index into Vals for the total. The lists are held by
	/// reference, not copied, so callers that change them change the hypothesis too.
	/// </summary>
	class HypClass
	{
		/// <summary>
		/// A static counter shared by all hypotheses. Each new HypClass takes the current value as
		/// its Id, so Ids are 0, 1, 2 in creation order and are never reused.
		/// </summary>
		static int HypCnt = 0;
		private int _SumIdx;
        private int HypId;

        
        private List<IntItem> _Vals;
        internal List<IntItem> Vals
        {
			get { return _Vals; }
		}

		private DoubleIndexList _Tax;
		private IntIndexList _Gross;
		private IntIndexList _Netto;
		private IntIndexList _Vat;

		public HypClass(int SumIdx, DoubleIndexList Tax, IntIndexList Gross, IntIndexList Netto, IntIndexList Vat, List<IntItem> Values) {
			_SumIdx = SumIdx;
			_Tax = Tax;
			_Gross = Gross;
			_Netto = Netto;
			_Vat = Vat;
            HypId = HypCnt;
            HypCnt++;
            _Vals = Values;
        }

        internal int Id {
            get {
                return HypId;
            }
        }

        internal int SumIdx {
            get {
                return _SumIdx;
            }
            set
            {
                _SumIdx = value;
            }
        }

		internal DoubleIndexList  Tax {
            get {
                return _Tax;
            }
        }

		internal IntIndexList Gross {
            get
            {
                return _Gross;
            }
        }

		internal IntIndexList Vat {
			get { return _Vat; }
		}

		internal IntIndexList Netto {
			get { return _Netto; }
		}

		 /// <summary>
		 /// The line count is taken from the Tax list alone. Callers are expected to keep Gross,
		 /// Netto and Vat the same length.
		 /// </summary>
		 internal int Count {
			get {
				return Tax.Count;
			}
		}

		/// <summary>
		/// Returns a new HypLine view on each access rather than a stored object, so two accesses
		/// with the same index give different but equivalent objects.
		/// </summary>
		internal HypLine  this[int LineIdx] {
            get
            {
                return new HypLine(this, LineIdx);
			}
		}

        /// <summary>
        /// The header shows the total read from Vals at SumIdx. The loop then runs over Netto.Count
        /// entries and adds one HypLine line each.
        /// </summary>
        internal virtual string DebugString {
            get
            {
                string DebugText;
                DebugText = "Hyp " + Id + ":: Total " + _Vals[SumIdx].Value + "\r\n";
                for (int i = 0; i < Netto.Count; i++)
                {
                    DebugText = DebugText + this[i].DebugString + "\r\n";
                }
                return DebugText;
            }
        }

	}


    /// <summary>
    /// Orders recognised items by page, then line, then box edges in the order top, bottom, left,
    /// right. Edge differences of up to 5 units count as equal. For example, tops at 100 and 104
    /// tie, so the bottoms decide.
    /// </summary>
    class ValuePosCompare : IComparer<IntItem>
    {
        public int Compare(IntItem Item1, IntItem Item2) {
            if (Item1.PageNum < Item2.PageNum)
                return -1;
            if (Item1.PageNum > Item2.PageNum)
                return 1;
            if (Item1.LineNum < Item2.LineNum)
                return -1;
            if (Item1.LineNum > Item2.LineNum)
                return 1;
            if (Item1.Box.Top - Item2.Box.Top < -5)
                return -1;
            if (Item1.Box.Top - Item2.Box.Top > 5)
                return 1;
            if (Item1.Box.Bottom - Item2.Box.Bottom < -5)
                return -1;
            if (Item1.Box.Bottom - Item2.Box.Bottom > 5)
                return 1;
            if (Item1.Box.Left - Item2.Box.Left < -5)
                return -1;
            if (Item1.Box.Left - Item2.Box.Left > 5)
                return 1;
            if (Item1.Box.Right - Item2.Box.Right < -5)
                return -1;
            if (Item1.Box.Right - Item2.Box.Right > 5)
                return 1;
            else return 0;
        }
    }

    //people tried to make normal functions since this compare already includes an Id, which is not connected to the position of the list
    //Write your own sort in a normal function!
    class HypCompare : IComparer<HypClass> {
		/// <summary>
		/// The field is static, so constructing a HypCompare with a dictionary replaces the table
		/// for every instance, including ones built with the parameterless constructor.
		/// </summary>
		private static Dictionary<HypPairStruct, int> _Cmp;

        //people tried to make normal functions since this compare already includes an Id, which is not connected to the position of the list
        //Write your own sort in a normal function!
        public HypCompare()
        {
        }

        public HypCompare(Dictionary<HypPairStruct,int> Cmp) {
			_Cmp = Cmp;
		}


		/// <summary>
		/// Hypotheses with the same Id compare equal without a lookup. Otherwise the ordered pair
		/// (Hyp0, Hyp1) must be a key in the shared table, or the Dictionary indexer throws
		/// KeyNotFoundException.
		/// </summary>
		public int Compare(HypClass Hyp0, HypClass Hyp1) {

                if (Hyp0.Id == Hyp1.Id)
                {
                    return 0;
                }
				HypPairStruct Pair;
				Pair.Hyp0 = Hyp0;
				Pair.Hyp1 = Hyp1;
				int Comp = _Cmp[Pair];
				//-1 smaller 
				//1 bigger
				if (Comp < 0)
					Comp = -1;			//-2 or -1 (-2 is the perfect 'smaller' value while -1 is a weaker 'smaller'-value
				if (Comp > 0)
					Comp = 1;			//a 2 or a 1 is fine

                // The sign is reversed so that the hypothesis the table rates bigger sorts first.
                // For example, a stored 2 becomes 1 and the method returns -1, which puts Hyp0
                // ahead of Hyp1.
                return -Comp;
		}
	}


    /// <summary>
    /// A list of doubles that compares equal to an int only when it holds exactly one element with
    /// that value, and equal to another DoubleIndexList element by element.
    /// </summary>
    class DoubleIndexList : List<double>
    {
        public DoubleIndexList() : base() {}

        /// <summary>
        /// [19.0] == 19 is true. Both [19.0, 7.0] == 19 and an empty list == 19 are false.
        /// </summary>
        public static bool operator == (int SingleValue, DoubleIndexList ListValue) {
            if (ListValue.Count == 1)
                if (ListValue[0] == SingleValue)
                    return true;
                else
                    return false;
            return false;
        }

        public static bool operator == (DoubleIndexList ListValue, int SingleValue)
        {
            return SingleValue == ListValue;
        }

        public static bool operator != (int SingleValue, DoubleIndexList ListValue) {
            if (ListValue.Count != 1)
                return true;
            if (ListValue[0] != SingleValue)
                return true;
            return false;
        }

        public static bool operator != (DoubleIndexList ListValue, int SingleValue)
        {
            return SingleValue != ListValue;
        }

        /// <summary>
        /// Lists of the same length with the same elements in the same order are equal. An object
        /// of another type is never equal, and a null argument would throw at GetType.
        /// </summary>
        public override bool Equals(object o)
        {
            if (o.GetType() != this.GetType())
                return false;
            DoubleIndexList ListValue = (DoubleIndexList)o;
            if (Count != ListValue.Count)
                return false;
            for (int i = 0; i < Count; i++)
                if (this[i] != ListValue[i])
                    return false;
            return true;
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }
    }

    /// <summary>
    /// A list of ints ordered lexicographically, with a shorter prefix sorting first. For example,
    /// [1,2] &lt; [1,2,0] &lt; [1,3].
    /// </summary>
    class IntList : List<int>, IComparable<IntList>
    {
        #region IComparable

        public int CompareTo(IntList other)
        {
            for (int i = 0; i < Math.Min(this.Count, other.Count); i++)
            {
                if (this[i] < other[i])
                    return -1;
                if (other[i] < this[i])
                    return 1;
            }

            //Die kürzere Liste ist die kleinere
            if (this.Count < other.Count)
                return -1;
            if (other.Count < this.Count)
                return 1;

            //Listen sind gleich
            return 0;
        }

        /// <summary>
        /// The copy is sorted ascending, so it can differ in order from the source. [3,1,2] clones
        /// to [1,2,3].
        /// </summary>
        public IntList Clone() {
            IntList Clone = new IntList();
            foreach (int I in this)
                Clone.Add(I);
            Clone.Sort();
            return Clone;
        }

        #endregion
    }

	/// <summary>
	/// A list of ints with a per-instance Id, lexicographic &gt; and &lt; operators, and the same
	/// single-value equality with an int that DoubleIndexList uses.
	/// </summary>
	class IntIndexList : List<int> {
        /// <summary>
        /// LastId is static and counts every IntIndexList ever constructed, including clones, so
        /// each instance gets a distinct Id starting at 1.
        /// </summary>
        static int LastId;
        static bool IsInitialized = false;
        int LocalId;
        public int Id
        {
            get
            {
                return LocalId;
            }
        }

		public static bool operator == (int SingleValue, IntIndexList ListValue) {
			if (ListValue.Count == 1)
				if (ListValue[0] == SingleValue)
					return true;
				else
					return false;
			return false;
		}

		public static bool operator == (IntIndexList ListValue, int SingleValue) {
			return SingleValue == ListValue;
		}

		public static bool operator != (int SingleValue, IntIndexList ListValue) {
			if (ListValue.Count != 1)
				return true;
			if (ListValue[0] != SingleValue)
				return true;
			return false;
		}

		public static bool operator != (IntIndexList ListValue, int SingleValue) {
			return SingleValue != ListValue;
		}

		/// <summary>
		/// Lexicographic: the first differing element decides. When one list is a prefix of the
		/// other, the longer one is greater. [2,1] &gt; [1,9] is true, and [1,2,0] &gt; [1,2] is
		/// true.
		/// </summary>
		public static bool operator > (IntIndexList Item1, IntIndexList Item2) {
			int Num = Math.Min(Item1.Count, Item2.Count);
			for (int i = 0; i < Num; i++)
				if (Item1[i]!=Item2[i]) {
					if (Item1[i] > Item2[i])
						return true;
					else
						return false;
				}
			if (Item1.Count > Item2.Count)
				return true;
			else
				return false;
		}

		/// <summary>
		/// Defined as "neither equal nor greater", so the operator stays consistent with &gt; and
		/// Equals. For example, [1,2] &lt; [1,2,0] is true.
		/// </summary>
		public static bool operator <(IntIndexList Item1, IntIndexList Item2) {
			return !Item1.Equals(Item2) && !(Item1 > Item2);
		}


        public override bool Equals(object o)
        {
            if (o.GetType() != this.GetType())
                return false;
            IntIndexList ListValue = (IntIndexList)o;
            if (Count != ListValue.Count)
                return false;
            for (int i = 0; i < Count; i++)
                if (this[i] != ListValue[i])
                    return false;
            return true;
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        /// <summary>
        /// Copies the ints into a new list, which gets a new Id from the constructor.
        /// </summary>
        public IntIndexList Clone()
        {
            IntIndexList Clone = new IntIndexList();
            foreach (int I in this)
                Clone.Add(I);
            return Clone;
        }


        /// <summary>
        /// The first construction resets the shared counter before use. After that, each
        /// construction increments it, and its value becomes this list's Id.
        /// </summary>
        public IntIndexList() : base() {
            if (!IsInitialized)
            {
                IsInitialized = true;
                LastId = 0;
            }
            LastId++;
            LocalId = LastId;        
        }


	}

	
	/// <summary>
	/// A list of index lists with its own stable merge sort, built on the IntIndexList &lt; and
	/// &gt; operators.
	/// </summary>
	class SingleIndexList : List<IntIndexList> {

		/// <summary>
		/// A shallow copy: the new list holds the same IntIndexList objects, so changing an element
		/// through either list shows in both.
		/// </summary>
		public SingleIndexList Clone() {
            SingleIndexList Clone = new SingleIndexList();
			foreach (IntIndexList I in this)
				Clone.Add(I);
			return Clone;
		}

		private void Exchange(int IndexA, int IndexB) {
			IntIndexList Help = this[IndexA];
			this[IndexA] = this[IndexB];
			this[IndexB] = Help;
		}

		/// <summary>
		/// Merges the sorted runs Low..Mid and Mid+1..High through a buffer. Before each left
		/// element, it takes the right elements strictly smaller than it, so equal elements keep
		/// their left-run-first order. Any remaining right elements are then appended, and the
		/// buffer is copied back from Low.
		/// </summary>
		private void Merge(int Low, int Mid, int High) {
			int i = Low;
			int j = Mid + 1;
            List<IntIndexList> Help = new List<IntIndexList>();
			while (i <= Mid) {
				while (j <= High) {
					if (this[j] < this[i])
						Help.Add(this[j]);
					else
						break;
					j++;
				}
				Help.Add(this[i]);
				i++;
			}
			while (j <= High) {
				Help.Add(this[j]);
				j++;
			}
			i = Low;
			foreach (IntIndexList X in Help) {
				this[i] = X;
				i++;
			}
		}

		/// <summary>
		/// Recursive top-down merge sort over Low..High inclusive. A one-element range is already
		/// sorted, and a two-element range is fixed with a single swap.
		/// </summary>
		private void Sort(int Low, int High) {
			if (Low == High) return;
			if (Low + 1 == High) {
				if (this[Low] > this[High])
					Exchange(Low, High);
				return;
			}
			// For example, Low 0 and High 4 give Mid 2, which sorts 0..2 and 3..4 before merging
			// them.
			int Mid = (Low + High) / 2;
			Sort(Low, Mid);
			Sort(Mid + 1, High);
			Merge(Low, Mid, High);
			return;
		}

		/// <summary>
		/// Lists of 0 or 1 elements are left unchanged, which avoids calling the range sort with
		/// High below Low.
		/// </summary>
		public void Sort() {
			if (this.Count > 1)
				Sort(0, this.Count - 1);
		}
	}


	/// <summary>
	/// Holds two separate lists of index lists, NetIdx and VATIdx, created empty so callers can add
	/// to them at once.
	/// </summary>
	class CPairByGrossIdx {
		public SingleIndexList NetIdx;
		public SingleIndexList VATIdx;

		public CPairByGrossIdx() {
			NetIdx = new SingleIndexList();
			VATIdx = new SingleIndexList();
		}
	}

	/// <summary>
	/// Maps an int key to a CPairByGrossIdx, with no behaviour added to Dictionary.
	/// </summary>
	class CVatrateTripleCands : Dictionary<int, CPairByGrossIdx> {
	}

	class CIndexValuePair {
		private int _Index;
		private long _Value;

		public CIndexValuePair(int index, long value) {
			_Index = index;
			_Value = value;
		}

		public int Index {
			get { return _Index; }
		}

		public long Value {
			get { return _Value; }
		}

	}

	/// <summary>
	/// Orders pairs by Value only, ascending. Pairs with equal values compare 0 whatever their
	/// Index.
	/// </summary>
	class CIndexValuePairComparer : IComparer<CIndexValuePair> {
		public int Compare(CIndexValuePair Pair1, CIndexValuePair Pair2) {
			if (Pair1.Value < Pair2.Value)
				return -1;
			if (Pair1.Value > Pair2.Value)
				return 1;
			else return 0;
		}
	}

	class CIndexValuePairList : List<CIndexValuePair> {

		/// <summary>
		/// Creates the pair, adds it to the list and returns that same object, so the caller can
		/// keep a reference to the stored entry.
		/// </summary>
		public CIndexValuePair Add(int Index, long Value) {
			CIndexValuePair X = new CIndexValuePair(Index, Value);
			Add(X);
			return X;
		}
	}

	/// <summary>
	/// A rectangle implementing IRect with an explicit empty flag. The flag is set on construction
	/// and by Clear, and is cleared by any single-edge property setter.
	/// </summary>
	class BoxClass : Zendelor.DRID.Interop.IRect
	{

		public BoxClass()
		{
			pIsEmpty = true;
		}

		/// <summary>
		/// Writes the fields directly and leaves the empty flag unchanged, so a new box filled only
		/// this way still reports IsEmpty as true.
		/// </summary>
		public void SetCoordinates(int SetLeft, int SetTop, int SetRight, int SetBottum)
		{
			pLeft = SetLeft;
			pTop = SetTop;
			pRight = SetRight;
			pBottom = SetBottum;
		}

		public void GetCoordinates(ref int GetLeft, ref int GetTop, ref int GetRight, ref int GetBottum)
		{
			GetLeft = pLeft;
			GetTop = pTop;
			GetRight = pRight;
			GetBottum = pBottom;
		}

		/// <summary>
		/// Uses the absolute difference, so a box with its edges swapped still gives a positive
		/// size.
		/// </summary>
		public int Width()
		{
			return Math.Abs(pRight - pLeft);
		}

		public int Height()
		{
			return Math.Abs(pBottom - pTop);
		}

		/// <summary>
		/// Copies the four edges and the empty flag from any IRect. Copy uses this to duplicate a
		/// box together with its flag.
		/// </summary>
		public void Assign(Zendelor.DRID.Interop.IRect Sample)
		{
			pLeft = Sample.Left;
			pRight = Sample.Right;
			pTop = Sample.Top;
			pBottom = Sample.Bottom;
			pIsEmpty = Sample.IsEmpty;
		}

        /// <summary>
        /// A null recognition box marks this box empty and leaves the old coordinates in place.
        /// Otherwise all four edges are read from it.
        /// </summary>
        public void Assign(Zendelor.DRecoResult.Interop.Box Sample) {
            pIsEmpty = (Sample == null);
            if (pIsEmpty)
                return;
            pLeft   = Sample.GetLeft();
            pRight  = Sample.GetRight();
            pTop    = Sample.GetTop();
            pBottom = Sample.GetBottom();
        }

		/// <summary>
		/// Writes the edges through the target's property setters. The target's own empty handling
		/// decides its flag, not this box's flag.
		/// </summary>
		public void AssignTo(Zendelor.DRID.Interop.IRect Target)
		{
			Target.Left = pLeft;
			Target.Top = pTop;
			Target.Right = pRight;
			Target.Bottom = pBottom;
		}

        //Funktion gehört zu DRID
		public Zendelor.DRID.Interop.IRect Copy()
		{
			// The copy is a new BoxClass built through Assign, so it shares no state with this box
			// and keeps its IsEmpty value.
			BoxClass B = new BoxClass();
			B.Assign(this);
			return B;
		}
        
        public void Clear()
        {
            pLeft = 0;
            pTop = 0;
            pRight = 0;
            pBottom = 0;
            pIsEmpty = true;
        }

        #region members 

        //from GetSelectedResultRect
        private int pLeft;
        //from GetSelectedResultRect
        private int pTop;
        //from GetSelectedResultRect
        private int pRight;
        //from GetSelectedResultRect
        private int pBottom;
        /// <summary>
        /// True until an edge property is set, or again after Clear.
        /// </summary>
        private bool pIsEmpty;
        #endregion

        #region properties 

        public int Left {
			get { return pLeft; }
			set {
				pLeft = value;
				pIsEmpty = false;
			}
		}

		public int Top {
			get { return pTop; }
			set {
				pTop = value;
				pIsEmpty = false;
			}
		}

		public int Right {
			get { return pRight; }
			set {
				pRight = value;
				pIsEmpty = false;
			}
		}


		public int Bottom {
			get { return pBottom; }
			set {
				pBottom = value;
				pIsEmpty = false;
			}
		}

		public bool IsEmpty {
			get { return pIsEmpty; }
		}





        #endregion


    }

	/// <summary>
	/// A list of all words on a page. Words are clustered by lines.
	/// </summary>
	class PageItem : List<LineItem> {

        /// <summary>
        /// Add LineItems for all lines into the PageItem
        /// by calling BuildLine
        /// </summary>
        internal PageItem(Zendelor.DRecoResult.Interop.Pages Dft, int RecoIdx, String RecoAlias, int PageNum) {
			// The recognition source and the recognition index are stored because BuildLine reads
			// them for every line.
			this.Dft = Dft;
            this.RecoIdx = RecoIdx;
            
          // Asks for all lines from y 0 to the page height, so every line on the page is included.
          // Each line number is then built into a LineItem, and BuildLine's result is added as it
          // is, null included.
          object[] LineNumbers = Dft.GetLinesInRange(PageNum, RecoIdx, 0, Dft.GetPageHeight(PageNum));
            for (int i = 0; i < LineNumbers.Count(); i++)
                Add(BuildLine(PageNum, (int)LineNumbers[i]));
            return;
        }

        internal PageItem() {
		}

        /// <summary>
        /// Extracts a block of text around an anchor line BaseRefLine. It starts from lines
        /// StartLineIdx..EndLineIdx and clips each one horizontally near the anchor word span. It
        /// then drops lines that lie above words in Abovelist, have no word characters, lie too far
        /// left, or start a run of much smaller characters above the anchor. RefLine returns the
        /// anchor's position in the result, or -1.
        /// </summary>
        internal PageItem RangeCopy(int StartLineIdx, int EndLineIdx, int BaseRefLine, int StartWordIdx, int EndWordIdx, out int RefLine, List<WordItem> Abovelist) {

            PageItem Text = new PageItem();

            // The line range is clamped to the page.
            if (StartLineIdx < 0)
                StartLineIdx = 0;
            if (EndLineIdx >= Count)
                EndLineIdx = Count - 1;

            RefLine= 0;

            LineItem Base = this[BaseRefLine].Clone();
            int LeftWordIdx = 0;
            int RightWordIdx;

            // LeftWordIdx becomes the last word whose character Index is at or before
            // StartWordIdx, or word 0.
            for (int i = 0; i < Base.Count; i++)
            {
                if (Base[i].Index > StartWordIdx)
                    break;
                LeftWordIdx = i;
            }

            // This scan begins at position StartWordIdx in the word list and keeps the last word
            // whose Index is below EndWordIdx. If no word qualifies, it stays at LeftWordIdx.
            RightWordIdx = LeftWordIdx;
            for (int i = StartWordIdx; i < Base.Count; i++)
            {
                if (Base[i].Index >= EndWordIdx)
                    break;
                RightWordIdx = i;
            }
            int Left = Base[LeftWordIdx].Box.Left;
            int Top = Math.Min(Base[LeftWordIdx].Box.Top, Base[RightWordIdx].Box.Top);
            int Bottom = Math.Min(Base[LeftWordIdx].Box.Bottom, Base[RightWordIdx].Box.Bottom);
            int Height = Bottom - Top;
            // The allowed horizontal gap is four times the anchor height. For example, Top 100 and
            // Bottom 120 give Height 20 and Width 80.
            int Width = Height * 4;


            for (int k = StartLineIdx; k <= EndLineIdx; k++) {
                LineItem NewLine = this[k].Clone();
				if (NewLine.Count == 0)
					continue;
                // Only lines whose first word starts no more than Width to the right of the
                // anchor's left edge are used.
                if (NewLine[0].Box.Left - Width <= Left) {
                    // Drops leading words that both start more than Width left of the anchor and
                    // end before it.
                    while ((NewLine.Count > 0) && (NewLine[0].Box.Left < Left - Width) && (NewLine[0].Box.Right < Left))
                        NewLine.RemoveAt(0);
                    // Working from the right, any gap wider than Width between neighbouring words
                    // cuts off that word and everything after it. This leaves only the run of
                    // words connected to the start.
                    for (int j = NewLine.Count - 1; j > 0; j--) {
                        if (NewLine[j].Box.Left-NewLine[j-1].Box.Right >Width) {
                          for (int New = NewLine.Count - 1; New >= j; New--)
                            NewLine.RemoveAt(New);
                        }
                    }
                    if (NewLine.Count > 0)
                        NewLine.Text = NewLine[0].Text;
                    else
                        NewLine.Text = "";
                    // Rebuilds Text from the kept words. Each word's Index is set to the text
                    // length before its separating space is added.
                    for (int m = 1; m < NewLine.Count; m++)
				{
					NewLine[m].Index = NewLine.Text.Length;
					NewLine.Text = NewLine.Text + " " + NewLine[m].Text;
				}
                if (NewLine.Count >0) {
					NewLine[0].Index = 0;
                    // Adds a zero-width empty word at the right edge of the last word so that the
                    // line ends with an end-of-line marker, as BuildLine produces.
                    if (NewLine[NewLine.Count - 1].Length != 0)
					{
					int I = NewLine.Count-1;
					WordItem X = new WordItem(NewLine.LineNum, NewLine.PageNum);
					X.Text = "";
					BoxClass B = NewLine[I].Box;
					X.Box.SetCoordinates(B.Right, B.Top,B.Right,B.Bottom);
					NewLine.Add(X);
					}
					Text.Add(NewLine);

                }

                      // Records where the anchor line landed in the result, provided that line was
                      // kept and not empty.
                      if (k == BaseRefLine)
                           RefLine = Text.Count() - 1;
                    }
            }
			// With no words above to check, the clipped block is returned without the later
			// filtering steps.
			if (Abovelist.Count == 0)
				return Text;

            // Searches from the bottom line upward for the lowest line that has a word from
            // Abovelist covering more than half of that word's width. That line and all lines
            // above it are then removed.
            int RefIdx = -1;
            for (int i = Text.Count - 1; i >= 0; i--) {
                LineItem Line = Text[i];
                for (int j = Abovelist.Count - 1; j >= 0; j--)
				{
					WordItem Xw = Abovelist[j];
                    // Words on an earlier page or an earlier line than the text line are skipped,
                    // so only words at or below the line's position are tested.
                    if (Xw.PageNum < Line.PageNum)
                        continue;
                    if (Xw.LineNum < Line.LineNum)
                        continue;
					int XLeft = Xw.Box.Left;
                    int XRight = Xw.Box.Right;
                    int YLeft = Line[0].Box.Left;
                    int YRight = Line[Line.Count-1].Box.Right;
                    // Dist is the part of the word lying outside the line's span on the left plus
                    // on the right. For a word at 100..200 and a line at 150..400, Dist is 50 and
                    // the coverage is 50/100 = 0.5, which does not pass. A zero-width word gives
                    // NaN or negative infinity, which never passes.
                    int Dist = 0;
                    if ((XLeft < YLeft) && (YLeft - XLeft > Dist))
                        Dist= YLeft - XLeft;
                    if (XRight > YRight)
                        Dist += XRight - YRight;
                    int Lenght =  XRight - XLeft;
                    double LenghtCovered = Lenght - Dist;
                    LenghtCovered /= Lenght;
                    if (LenghtCovered > 0.5) {
                        RefIdx = i;
                        break;
                    }
                }
                if (RefIdx >= 0)
                    break;
            }
			if (RefIdx>=0)
                for (int i = RefIdx; i >= 0; i--)
                    Text.RemoveAt(i);

            // Going backwards lets RemoveAt work without shifting lines still to be checked. A
            // line is removed if it has no word character, or if its last box ends more than 5
            // units left of the anchor's left edge.
            for (int i = Text.Count-1; i >= 0;i--) {
                if (!System.Text.RegularExpressions.Regex.Match(Text[i].Text, @"\w").Success)
                    Text.RemoveAt(i);
                else if (Text[i][Text[i].Count-1].Box.Right + 5 < Left)
                    Text.RemoveAt(i);
            }

            // RefLine is searched again after removals, as the first kept line with the anchor's
            // line number.
            int Ty = Base.LineNum;
            RefLine = -1;
            for (int i = 0; i < Text.Count; i++) {
                LineItem X = Text[i];
                if (X.LineNum != Ty)
                    continue;
                RefLine = i;
                break;
            }

            // RefLine stays -1 if no kept line carries the anchor's line number, and the text is
            // then returned without size trimming.
            if (RefLine < 0)
                return Text;
            // Compares average character sizes (box area per character) of the anchor line and the
            // line above it.
            int hSize = Text[RefLine].AverageCharSize;
            int hLastSize = hSize;
            if (RefLine > 0)
                hLastSize = Text[RefLine - 1].AverageCharSize;
            int StartReduce = 0;
            double hMinSize = Math.Min(hSize, hLastSize);
            double hZahl = 1.0*hLastSize/hSize;
            // Trimming happens only when the two sizes differ by less than a factor of 1.5. For
            // example, sizes 200 and 180 give a ratio of 0.9 and hMinSize 180.
            if ((hZahl > 0.6666) && (hZahl < 1.5))
			{
				// Walking upward, the first line whose size is at most half of hMinSize is the cut
				// point. With hMinSize 180, a line of size 80 gives 0.44, so it and every line
				// above it are marked for removal.
				for (int i = RefLine-1; i>=0;i--)
				{
					if ((Text[i].AverageCharSize / hMinSize > 0.5))
					continue;
					StartReduce = i+1;
					break;
				}
			}

            // Removes the lines from the top, and shifts RefLine down once for each removed line
            // so it still points at the anchor.
            for (int i = 0; i < StartReduce; i++) {
                Text.RemoveAt(0);
                RefLine = RefLine - 1;
            }
            return Text;
        }

        /// <remarks>
        /// Called from PageItem
        /// </remarks>
        private LineItem BuildLine(int PageNum, int LineNumber) {
            // A null word list from the source gives a null line.
            object[] Words = Dft.GetLine(PageNum, RecoIdx, LineNumber);
			if (Words == null)
				return null;
			LineItem Line = new LineItem(LineNumber, PageNum);
			WordItem Word;
			Word = new WordItem(LineNumber, PageNum);
			Word.Index = 0;
			Word.Box = Page.RIDBox(Dft.GetWordBox(PageNum, RecoIdx, (int)Words[0]));
			Word.Text = Dft.GetWordText(PageNum, RecoIdx, (int)Words[0], 1);
			Line.Add(Word);
			Line.Text = Word.Text;

			for (int i = 1; i < Words.Count(); i++)
			{
				Word = new WordItem(LineNumber, PageNum);
				// The first word has Index 0, and each later word's Index is the position just
				// after the separating space. With "12" then "EUR", the indices are 0 and 3 and
				// Text becomes "12 EUR".
				Word.Index = Line.Text.Length+1;
                Word.Box = Page.RIDBox(Dft.GetWordBox(PageNum, RecoIdx, (int)Words[i]));
                Word.Text = Dft.GetWordText(PageNum, RecoIdx, (int)Words[i], 1);
				Line.Add(Word);
				Line.Text = Line.Text + " " + Word.Text;
			}
			// Adds an empty word at Index equal to Text.Length, with a zero-width box at the last
			// word's right edge. This marks the end of the line.
			WordItem EoLWord = Word;
			Word = new WordItem(LineNumber, PageNum);
			Word.Index = Line.Text.Length;
			if (EoLWord != null)
			{
				Word.Box.Left = EoLWord.Box.Right;
				Word.Box.Top = EoLWord.Box.Top;
				Word.Box.Bottom = EoLWord.Box.Bottom;
				Word.Box.Right = Word.Box.Left;
			}
			Line.Add(Word);
			return Line;
		}

		#region Privates

		/// <summary>
		/// The recognition source that both the constructor and BuildLine query.
		/// </summary>
		private Zendelor.DRecoResult.Interop.Pages Dft;
        private int RecoIdx;
		#endregion
	}

	/// <summary>
	/// One recognised line: its words in order, each with a character Index into Text, plus the
	/// line and page numbers shared by the words.
	/// </summary>
	class LineItem : List<WordItem> {

		#region Privates

		private int _LineNum;
		#endregion

		#region Internal Members

		internal int PageNum;
		//from RecoResult
		internal string Text;
		#endregion

		#region Properties
		/// <summary>
		/// Setting the line number also rewrites LineNum on every word currently in the line.
		/// </summary>
		internal int LineNum {
			get { return _LineNum; }
			set
			{
				_LineNum = value;
				foreach (WordItem X in this)
					X.LineNum = value;
			}
		}

		/// <summary>
		/// The mean of each word's CharSize, weighted by its character count, using integer
		/// division. Words "AB" with size 100 and "CDEF" with size 130 give (200+520)/6 = 120.
		/// Empty words are ignored, and a line with no text returns 0.
		/// </summary>
		internal int AverageCharSize {
			get
			{
				int AvgCharSize = 0;
				int Cnt = 0;
				foreach (WordItem X in this)
				{
					int Len = X.Text.Length;
					
					if (Len == 0)
						continue;
					Cnt += Len;
					AvgCharSize += X.CharSize * Len;
				}
				if (Cnt == 0)
					return 0;
				return AvgCharSize / Cnt;
			}
		}

		#endregion

		#region Methods

		internal LineItem(int LineNumber, int PageNumber)
			: base() {
			Text = "";
			_LineNum = LineNumber;
			PageNum = PageNumber;
		}

		internal void Clear() {
			Text = "";
			base.Clear();
			// After Clear the line number is -1, unlike a freshly constructed line.
			_LineNum = -1;
		}


		/// <summary>
		/// Returns the words that end at character position BehindLastCharacterIndex. The word
		/// containing that position is cut at it, and earlier words are added in front.
		/// </summary>
		internal LineItem GetLeft(int BehindLastCharacterIndex) {
			int i;

			LineItem Left = new LineItem(_LineNum, PageNum);

			if (BehindLastCharacterIndex <= 0)
				return Left;

			// Finds the last word whose Index is at or before the position. If none is, the loop
			// falls back to word 0.
			for (i = Count - 1; i > 0; i--)
				if (this[i].Index <= BehindLastCharacterIndex)
					break;

			WordItem W = this[i].Clone();
			Zendelor.DRID.Interop.IRect Box = W.Box;//IRect
			int Idx = W.Text.Length;
			int CharWidth;
			// Character width is estimated from the box width divided by the text length, with 20
			// used for an empty word.
			if (Idx > 0)
				CharWidth = (Box.Right - Box.Left) / Idx;
			else
				CharWidth = 20;
			int AllDone = 0;

			// If the word runs past the position, its text and box are cut there. Word Index 10,
			// "12345", box 100..150 and position 13 give CharWidth 10, text "123" and Right 130.
			// AllDone then skips the original word in the loop below.
			if (W.Index + Idx > BehindLastCharacterIndex)
			{
				W.Text = W.Text.Substring(0, BehindLastCharacterIndex - W.Index);
				W.Box.Right = W.Box.Left + CharWidth * W.Text.Length;
				AllDone = 1;
			}
			else
			{
				W.Text = "";
				W.Box.Left = W.Box.Right;
			}
			W.Index = this[i].Index;

			Left.Add(W);

			Left.Text = W.Text;

			int j;

			// Words are inserted at the front as the original objects, not clones, so the result
			// shares them with this line. The loop stops only when a candidate's right edge lies
			// more than five character widths to the right of the left edge of the word last
			// taken.
			for (j = i - AllDone; j >= 0; j--)
			{
				Zendelor.DRID.Interop.IRect NewBox = this[j].Box;
				if (NewBox.Right - Box.Left > 5 * CharWidth)
					break;
				WordItem WNew = this[j];
				Left.Text = WNew.Text + " " + Left.Text;
				Left.Insert(0, WNew);
				Box = NewBox;
			}

			return Left;
		}

		/// <summary>
		/// Returns the part of the line from character position LastCharacterIndex onward. The word
		/// containing the position is cut, and the following words are added while they stay close.
		/// </summary>
		internal LineItem GetRight(int LastCharacterIndex) {
            LineItem Right = new LineItem(_LineNum, PageNum);
            int j;
			// Stops at the first word starting after the position and steps back one, which gives
			// the word that contains it.
			for (j = 0; j < Count; j++)
				if (this[j].Index > LastCharacterIndex)
					break;
			j--;

			WordItem W = this[j].Clone();
			Zendelor.DRID.Interop.IRect Box = W.Box;//IRect
			int Idx = W.Text.Length;
			int CharWidth;
			if (Idx > 0)
				CharWidth = (Box.Right - Box.Left) / Idx;
			else
				CharWidth = 20;


			// Cuts the front of the word at the position and moves its left edge accordingly.
			// Index 10, "12345", box 100..150 and position 12 give "345" with Left 120.
			if (W.Index + Idx > LastCharacterIndex)
			{
				W.Text = W.Text.Substring(LastCharacterIndex - W.Index);
				W.Box.Left += CharWidth * (LastCharacterIndex - W.Index);
			}
			else
			{
				W.Text = "";
				W.Box.Left = W.Box.Right;
			}
			W.Index = this[j].Index;

			Right.Add(W);

			Right.Text = W.Text;

			int i;

			// Later words are cloned and added while the gap from the last taken box is at most
			// five character widths. With CharWidth 10, gaps up to 50 are kept.
			for (i = j + 1; i < Count; i++)
			{
				Zendelor.DRID.Interop.IRect NewBox = this[i].Box;
				if (NewBox.Left - Box.Right > 5 * CharWidth)
					break;
				WordItem WNew = this[i].Clone();
				Right.Text = Right.Text + " " + WNew.Text;
				Right.Add(WNew);
				Box = NewBox;
			}
			// The indices are rewritten as running sums of word lengths, with the separating
			// spaces not counted. "345" and "EUR" get 0 and 3.
			int Pos = 0;
			for (i = 0; i < Right.Count; i++) {
				Right[i].Index = Pos;
				Pos += Right[i].Length;
			}
		
			return Right;
		}

		/// <summary>
		/// Returns the part of the line to the right of x position BeforeFirstX, starting with the
		/// first word whose right edge is past it, or null if there is no such word.
		/// </summary>
		internal LineItem GetRightFromPosition(int BeforeFirstX) {
            LineItem Right = new LineItem(_LineNum, PageNum);
            int j;
			for (j = 0; j < Count; j++)
				if (this[j].Box.Right > BeforeFirstX)
					break;
			if (j == Count)
				return null;

			WordItem W = this[j].Clone();
			Zendelor.DRID.Interop.IRect Box = W.Box;//IRect
			int Idx = W.Text.Length;
			int CharWidth;
			if (Idx > 0)
				CharWidth = (Box.Right - Box.Left) / Idx;
			else
				CharWidth = 20;


			// Width is positive here because the word's Left lies before the x position and its
			// Right lies after it. A box at 100..160 with "123456" and x 130 gives NumChars 3,
			// text "456" and Left 130.
			if (W.Box.Left < BeforeFirstX)
			{
				// The character count is the share of the box width left of the position, scaled
				// by the number of characters in the word.
				int NumChars = (BeforeFirstX - W.Box.Left) * Idx / W.Box.Width();
				W.Text = W.Text.Substring(NumChars);
				W.Box.Left += CharWidth * NumChars;
			}
			W.Index = 0;

			Right.Add(W);

			Right.Text = W.Text;

			int i;

			// Following words use the BuildLine convention: the Index is the position just after
			// the separating space.
			for (i = j + 1; i < Count; i++)
			{
				Zendelor.DRID.Interop.IRect NewBox = this[i].Box;
				if (NewBox.Left - Box.Right > 5 * CharWidth)
					break;
				WordItem WNew = this[i].Clone();
				WNew.Index = Right.Text.Length + 1;
				Right.Text = Right.Text + " " + WNew.Text;
				Right.Add(WNew);
				Box = NewBox;
			}
			return Right;
		}

		/// <summary>
		/// Clones the words from FirstRightIdx to the end and recomputes Text and the indices with
		/// SetIndexValues.
		/// </summary>
		internal LineItem GetRightPart(int FirstRightIdx) {
			LineItem Right = new LineItem(_LineNum, PageNum);

			WordItem W = this[FirstRightIdx].Clone();
			W.Index = 0;
			Right.Add(W);
			Right.Text = W.Text;

            for (int i = FirstRightIdx+1; i < Count; i++) {
				W = this[i].Clone();
				Right.Add(W);
			}

			Right.SetIndexValues();
			return Right;
		}

		/// <summary>
		/// Takes words 0..LastLeftIdx as the original objects, not clones. SetIndexValues therefore
		/// also rewrites the Index of those words as seen from this line.
		/// </summary>
		internal LineItem GetLeftPart(int LastLeftIdx) {
			LineItem Left = new LineItem(_LineNum, PageNum);

			Left.Add(this[0]);
			Left.Text = this[0].Text;

            for (int i = 1; i <= LastLeftIdx; i++)
                Left.Add(this[i]);

			Left.SetIndexValues();
			return Left;
		}

		/// <summary>
		/// A deep copy: every word is cloned, so the copy's words and boxes can be changed without
		/// affecting this line.
		/// </summary>
		internal LineItem Clone() {
			LineItem New = new LineItem(_LineNum, PageNum);
			New.Text = this.Text;
            for (int i = 0; i < Count; i++)
                New.Add(this[i].Clone());
			return New;
		}

		/// <summary>
		/// Each word's Index is the text length before it. A non-empty word appends its text plus a
		/// space, and an empty word adds nothing. "12", "EUR" and "" give indices 0, 3 and 7 and
		/// Text "12 EUR ".
		/// </summary>
		internal void SetIndexValues() {
			Text = "";
			int Pos = 0;
            for (int i = 0; i < Count; i++) {
                this[i].Index = Pos;
                Text += this[i].Text;
				if (this[i].Text.Length > 0)
					Text += " ";
				Pos = Text.Length;
			}
		}

		#endregion
	}

    //we output the error due to the export of the class to COM as it causes and Exception to the compiler when it runs
    //Conversion needed to turn class to COM somehow
	[System.Runtime.InteropServices.ComVisible(false)]
	public class WordItem {

		#region Internal Members

		/// <summary>
		/// The word's rectangle. Index is its character position within the owning line's Text.
		/// </summary>
		internal BoxClass Box;
		internal int Index;
		internal int LineNum;
		internal int PageNum;

		protected internal string _Text;
		protected internal string _ReadText; //Werden auf Protected gesetzt um InteropClass zu realisieren
		#endregion

		#region Methods

		internal WordItem(int LineNumber, int PageNumber) {
			try {
				Box = new BoxClass();
				_Text = "";
				_ReadText = "";
				LineNum = LineNumber;
				PageNum = PageNumber;
			}
			catch (Exception ex) {
				string Message = ex.Message;
				throw;
			}
		}

		/// <summary>
		/// Copies Text, Index and an independent box. ReadText is not copied, so it is empty in the
		/// clone.
		/// </summary>
		internal WordItem Clone() {
			WordItem Clone = new WordItem(LineNum, PageNum);
			Clone.Text = this.Text;
			Clone.Index = this.Index;
			Clone.Box = (BoxClass)this.Box.Copy();
			return Clone;
		}

		#endregion

		#region Properties

		internal virtual string Text {
			get { return _Text; }
			set { _Text = value; }
		}

		internal virtual string ReadText {
			get { return _ReadText; }
			set { _ReadText = value; }
		}

		internal int Length {
			get { return _Text.Length; }
		}
		/// <summary>
		/// Box area per character: a 60 by 20 box holding 6 characters gives 200. Empty text
		/// returns 0.
		/// </summary>
		internal int CharSize {
			get
			{
				int Len = Text.Length;
				if (Len == 0)
					return 0;
				return Box.Width() * Box.Height() / Len;
			}
		}

		#endregion
	}

	/// <summary>
	/// A word whose text is an integer. Text and Value are kept in step, because each setter
	/// updates the other.
	/// </summary>
	class IntItem : WordItem {

		#region Protected internal members

		/// <summary>
		/// Derived from Text
		/// </summary>
		protected internal long _Value;
		#endregion

		#region Methods

		internal IntItem(int LineNumber, int PageNumber)
			: base(LineNumber, PageNumber) {
			Value = 0;
		}

		/// <summary>
		/// This method hides WordItem.Clone, so which copy runs depends on the static type of the
		/// reference. It sets Text and then Value, and both go through their setters.
		/// </summary>
		internal IntItem Clone() {
			IntItem Clone = new IntItem(LineNum, PageNum);
			Clone.Text = this.Text;
			Clone.Index = this.Index;
			Clone.Value = this._Value;
			Clone.Box = (BoxClass)this.Box.Copy();
			return Clone;
		}
		#endregion

		#region Properties

		/// <summary>
		/// Parses the text with Convert.ToInt64, so text that is not an integer throws, as the
		/// setter offers no other handling.
		/// </summary>
		internal override string Text {
			get { return _Text; }
			set
			{
				_Text = value;
				_Value = System.Convert.ToInt64(value);
			}
		}

		/// <summary>
		/// Writes the decimal string back through the Text setter, which parses it again. The
		/// constructor therefore leaves Text as "0".
		/// </summary>
		internal virtual long Value {
			get { return _Value; }
			set
			{
				_Value = value;
				Text = value.ToString();
			}
		}
		#endregion
	}


}
