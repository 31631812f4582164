/*
 * Provides two self-growing indexed stores, one of doubles and one of strings, that tolerate
 * out-of-range reads and negative writes. A read outside the stored range returns a fixed fallback
 * instead of throwing: a sentinel double or an empty string. A write past the end enlarges the
 * backing array until the index fits, and a write at a negative index is dropped. The string store
 * also reports its highest index.
 */
using System;
using System.Diagnostics;
using System.Drawing.Imaging;

namespace DContextEngine
{
    #region Class CValueDbl, CValueExt

    internal class CValueDbl
    {
        private double[] mValueDbl;

        internal CValueDbl()
        {
            this.mValueDbl = new double[0];
        }

        #region "Eigenschaft Routinen"

        // --------------- Eigenschaft Routinen ------------------

        #region Eigenschaft "Index"

        public double this[Int32 Index]
        {
            get
            {
                try
                {
                    // Both bounds are checked, so an empty store (upper bound -1) always returns
                    // the fallback.
                    return (Index >= 0 & Index <= mValueDbl.GetUpperBound(0)) ? mValueDbl[Index] : -7.2e-72;
                }
                catch (System.Exception e)
                {
                    string xyz = e.StackTrace;
                    throw;
                }
            }
            set
            {
                try
                {
                    if (Index < 0)
                        return;

                    // Grows the array to exactly Index + 1 slots. For example, writing index 3
                    // into an empty store gives four slots, with slots 0 to 2 left at 0.
                    if (Index > mValueDbl.GetUpperBound(0))
                        Array.Resize(ref mValueDbl, Index + 1);
                    mValueDbl[Index] = value;
                }
                catch (System.Exception e)
                {
                    string xyz = e.StackTrace;
                    throw;
                }
            }
        }

        #endregion

        #endregion
    }

    internal class CValueExt
    {
        private global::DContextEngine.@field _Parent;
        private string[] mValueExt;

        internal CValueExt(global::DContextEngine.@field Parent)
        {
            this._Parent = Parent;
            this.mValueExt = new string[0];
        }

        #region "Eigenschaft Routinen"

        // --------------- Eigenschaft Routinen ------------------

        #region Eigenschaft "Index"

        public string this[Int32 Index]
        {
            get
            {
                try
                {
                    return (Index >= 0 & Index <= mValueExt.GetUpperBound(0)) ? mValueExt[Index] : "";
                }
                catch (System.Exception e)
                {
                    string xyz = e.StackTrace;
                    throw;
                }
            }
            set
            {
                try
                {
                    // A negative Index skips the resize and then fails the bounds check below, so
                    // that write is ignored. Slots created only by growth hold null, and the
                    // getter returns that null rather than "".
                    int n = mValueExt.GetUpperBound(0);
                    if (Index > n)
                    {
                        System.Array.Resize(ref mValueExt, Index + 1);
                    }
                    if (Index >= 0 & Index <= mValueExt.GetUpperBound(0))
                    {

                        mValueExt[Index] = value;
                    }
                }
                catch (System.Exception e)
                {
                    string xyz = e.StackTrace;
                    throw;
                }
            }
        }
        #endregion

        #region Eigenschaft "u"
        public int u
        {
            get
            {
                // Returns -1 while nothing has been stored, so callers can loop from 0 to u
                // inclusive.
                return mValueExt.GetUpperBound(0);
            }
        }
        #endregion
        #endregion
    }

    #endregion

}
