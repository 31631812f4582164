/*
 * Provides a generic in-place quicksort over VarArray that compares through a pluggable comparer,
 * and a Regex subclass whose Match widens a successful match by deleting single characters after
 * it and matching again. QSort needs CompFunc set before Sort is called, or Sort leaves the array
 * as it is. Apart from that comparer, held by each QSort instance, the types share no state.
 */
using System;
using System.Collections.Generic;

namespace DContextEngine
{
    class QSort<TYPE> : ISortClass<TYPE>
    {
        /// <summary>Compares two items</summary>
        /// <remarks>!!Must be set - otherwise Sort ignores input!!</remarks>
        private ICompFunc<TYPE> mCompFunc;

        public QSort()
        {
            mCompFunc = null;
        }

        /// <summary>Specify the function to use for comparison</summary>
        /// <remarks>Must be set - otherwise Sort ignores input</remarks>
        public ICompFunc<TYPE> CompFunc
        {
            // Accepts null as well, which makes Sort a no-op again; the catch only rethrows the
            // same exception with its stack trace.
            set
            {
                try
                {
                    mCompFunc = value;
                }
                catch (Exception _exception)
                {
                    string mStackTrace = _exception.StackTrace;
                    throw;
                }
            }

        }

        /// <summary>Sorts an array</summary>
        public void Sort(VarArray<TYPE> arr, int lo, int high)
        {
            // just for safety
            try
            {
                // Bounds are inclusive, so high - lo < 1 means fewer than two elements: lo=3,
                // high=3 returns at once, as does any negative bound.
                if ((high < 0 || lo < 0) || high - lo < 1)
                {
                    return;
                }

                if (mCompFunc != null)
                {
                    quicksort(arr, lo, high);
                }
            }
            catch (Exception _exception)
            {
                string mStackTrace = _exception.StackTrace;
                throw;
            }
            
        }

        /// <summary>Quicksort</summary>
        private void quicksort(VarArray<TYPE> a, int lo, int hi)
        {
            try
            {
                int i = lo, j = hi;
                // The middle element by position is the pivot, e.g. a[2] for lo=0, hi=5; holding
                // it in x keeps the comparison value fixed while slots are swapped.
                TYPE x = a[(lo + hi) / 2];
                // partition
                while (i <= j)
                {
                    // Both scans stop on elements equal to the pivot, so neither can run past it
                    // and the indices stay within lo..hi.
                    while (mCompFunc.Compare(a[i], x) < 0)
                    {
                        i++;
                    }
                    while (mCompFunc.Compare(a[j], x) > 0)
                    {
                        j--;
                    }

                    // Once i and j cross, lo..j holds no element greater than the pivot and i..hi
                    // no element less than it.
                    if (i <= j)
                    {
                        Exchange(a, i, j);
                        i++;
                        j--;
                    }
                }   // bis hierhin alle Elemente unterhalb bzw oberhalb von x einsortiert

                // recursion
                if (lo < j)
                {
                    // Each side recurses only while it still spans at least two positions.
                    quicksort(a, lo, j);

                }
                if (i < hi)
                {
                    quicksort(a, i, hi);
                }
            }
            catch (Exception _exception)
            {
                string mStackTrace = _exception.StackTrace;
                throw;
            }

        }


        public void Exchange(VarArray<TYPE> a, int i, int j)
        {
            try
            {
                TYPE T = a[i];
                a[i] = a[j];
                a[j] = T;
            }
            catch (Exception _exception)
            {
                string mStackTrace = _exception.StackTrace;
                throw;
            }
            
        }
    }


    /// <summary>
    /// Match hides rather than overrides Regex.Match, so the widening applies only when called
    /// through a RegexFuzzy-typed reference.
    /// </summary>
    class RegexFuzzy: System.Text.RegularExpressions.Regex
    {
        public RegexFuzzy(string pattern) : base(pattern) { }        
        public RegexFuzzy(string pattern, System.Text.RegularExpressions.RegexOptions options) : base(pattern, options) { }               

        public System.Text.RegularExpressions.Match Match(string input)
        {            
            System.Text.RegularExpressions.Match myMatch = base.Match(input);

            if (!myMatch.Success) return myMatch;

            System.Text.RegularExpressions.Match lastMatch = myMatch;
            // Each pass removes the character right after the current match in the working copy
            // and matches again, ending on a failed match or when nothing follows the match. With
            // pattern \d+ and input a12b3: match 12, work is 12b3, removing b gives 123, which
            // matches whole and stops the loop.
            for(string work = input.Substring(myMatch.Index); myMatch.Success && work.Length > myMatch.Length; lastMatch = myMatch, work = work.Remove(myMatch.Length,1), myMatch = base.Match(work)) { };

            // After any pass, Index refers to the shortened working string rather than to input.
            return myMatch.Success ? myMatch : lastMatch;


        }
    }
}
