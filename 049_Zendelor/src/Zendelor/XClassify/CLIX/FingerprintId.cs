using System;
using Microsoft.VisualC;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace Zendelor.XClassify.CLIX
{
    /// <summary>
    /// Identifies one page of one document; a negative value in either part means empty.
    /// </summary>
    public struct FingerprintId : IEquatable<FingerprintId>
    {
        public FingerprintId(int docId, int pageIndex)
        {
            this._pageIndex = pageIndex;
            this._docId = docId;
        }

        public int DocId
        {
            get
            {
                int result = -1;
                result = this._docId;
                return result;
            }
        }

        public int PageIndex
        {
            get
            {
                int result = -1;
                result = this._pageIndex;
                return result;
            }
        }

        public bool IsEmpty
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                bool result = false;
                int p;

                // Both parts must be non-negative to count as set; FP[3:-1] is empty.
                if ((this._docId >= 0) && (this._pageIndex >= 0))
                {
                    p = 0;
                }
                else
                {
                    p = 1;
                }
                result = (byte)p != 0;
                return result;
            }
        }

        /// <summary>
        /// A new (-1, -1) value is built each time, so Empty.Equals(Empty) is true.
        /// </summary>
        public static FingerprintId Empty
        {
            get
            {
                // A default FingerprintId is (0, 0), which is not empty; only Empty gives (-1,
                // -1).
                FingerprintId result = new FingerprintId();
                FingerprintId newFpId = new FingerprintId(-1, -1);
                result = newFpId;
                return result;
            }
        }

        public override string ToString()
        {
            string result = null;
            int p;
            int q;

            q = this._pageIndex;
            p = this._docId;
            // For example docId 12, page 0 gives "FP[12:0]".
            result = "FP[" + p.ToString() + ":" + q.ToString() + "]";
            
            return result;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool Equals(FingerprintId other)
        {
            bool result = false;
            int p;

            // Compares both fields, so two different empty ids such as (-1, 5) and (-2, 0) are not
            // equal.
            if ((this._docId == other._docId) && (this._pageIndex == other._pageIndex))
            {
                p = 1;
            }
            else
            {
                p = 0;
            }
            result = (byte)p != 0;
            
            return result;
        }

        private int _docId;

        private int _pageIndex;
    }
}
