/*
 * Value that identifies one page of one document by a pair of ints. The pair -1/-1 serves as the
 * empty marker.
 */
using System;
using Microsoft.VisualC;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace Zendelor.XClassify.CLIX
{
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
                return this._docId;
            }
        }

        public int PageIndex
        {
            get
            {
                return this._pageIndex;
            }
        }

        public bool IsEmpty
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                int p;

                // The id counts as empty when either part is negative, so (3, -1) is empty.
                // default(FingerprintId), which is (0, 0), is not empty.
                if ((this._docId >= 0) && (this._pageIndex >= 0))
                {
                    p = 0;
                }
                else
                {
                    p = 1;
                }
                return (byte)p != 0;
            }
        }

        public static FingerprintId Empty
        {
            get
            {
                return new FingerprintId(-1, -1);
            }
        }

        public override string ToString()
        {
            // Document 12, page 0 gives "FP[12:0]".
            return "FP[" + this._docId.ToString() + ":" + this._pageIndex.ToString() + "]";
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool Equals(FingerprintId other)
        {
            int p;

            // Two ids are equal only when both the document id and the page index match.
            if ((this._docId == other._docId) && (this._pageIndex == other._pageIndex))
            {
                p = 1;
            }
            else
            {
                p = 0;
            }
            return (byte)p != 0;
        }

        private int _docId;

        private int _pageIndex;
    }
}
