/*
 * Declares the table finder contract that callers drive through search, row removal, row transfer
 * and column clearing calls, with Mode arguments typed through the TInt alias for Int32. Beside it
 * sit small data carriers: a pair of HypClass values, and a line index holding a number and a
 * substring. There is also a generic sort contract over List ranges with a write-only comparer,
 * and an enumeration of six match parameters numbered 0 to 5.
 */
using BRAROZO.X4D.CAT;
using System.Collections.Generic;
using TInt = System.Int32;
using LineIndex = DContextEngine.LineIndex;


namespace DContextEngine.Finders
{
    public interface ITableFinder
    {
        void ClearRows();
        bool IsEmpty
        {
            get;
        }

        bool HasTable
        {
            get;
        }

        /// <summary>
        /// The only read-write member of the finder; every other property here is get-only.
        /// </summary>
        bool ForceCompleteCheck
        {
            get; set;
        }

        string SearchConfiguration
        {
            get;
        }
        void DoSearch();

        void RemoveInvalidLinesFromTable(TInt Mode);
        void RemoveOverlappingLinesFromTable(TInt Mode, string FilledRegion);
        void AddRowsToTarget(TInt Mode);
        void ClearColumn(string ColName);

        string TableName
        {
            get;
        }


        BoolIndexer Required
        {
            get;
        }

        BoolIndexer FuzzyGeometrics
        {
            get;
        }
    }
    /// <summary>
    /// Plain value type, so assigning or passing a pair copies the struct holding both HypClass
    /// fields.
    /// </summary>
    internal struct HypPairStruct
    {
        public HypClass Hyp0;
        public HypClass Hyp1;
    }
}

namespace DContextEngine
{
    internal struct LineIndex
    {
        internal TInt Idx;
        internal string SubStr;
    }
    internal interface ISortListClass<TYPE>
    {

        /// <summary>
        /// Set-only, so a sorter can be handed a comparer but nothing can read it back through this
        /// interface.
        /// </summary>
        ICompFunc<TYPE> CompFunc
        {
            set;
        }
        /// <summary>
        /// Takes an index range, so callers can sort the part of arr between low and high instead
        /// of the whole list.
        /// </summary>
        void Sort(List<TYPE> arr, int low, int high);
        void Exchange(List<TYPE> arr, int i, int j);


    }
}

namespace DContextEngine.Finders
{
    internal enum CatMatchPars
    {
        /// <summary>
        /// Only the first member has an explicit value; the rest follow as 1 to 5, ending with
        /// Truncate = 5.
        /// </summary>
        LogDist = 0,
        NoCase,
        Completion,
        Globbing,
        Wordwise,
        Truncate
    }
}
