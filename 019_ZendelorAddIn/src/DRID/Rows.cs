/*
 * Presents a COM row collection addressed by integer index. The indexer, Create and enumeration
 * return new Row wrappers, and Clear, Remove and Move are forwarded as given. Index checks are
 * left to the COM collection.
 */
using System;
using System.Collections;

namespace Zendelor.AddIn.DRID
{
    [System.Runtime.InteropServices.ComVisible(false)]
    [System.CLSCompliant(true)]
    public class Rows : IEnumerable
    {
        internal Zendelor.DRID.Interop.IRows m_InternalCOMObject;

        [System.CLSCompliant(false)]
        public Rows(Zendelor.DRID.Interop.IRows value)
        {
            this.m_InternalCOMObject = value;
        }

        public Zendelor.AddIn.DRID.Row this[int Index]
        {
            get
            {
                // The COM indexer is read twice, once for the null test and once for the wrapper.
                if (this.m_InternalCOMObject[Index] == null)
                {
                    return null;
                }
                return new Row(this.m_InternalCOMObject[Index]);
            }
        }

        public int Count
        {
            get
            {
                return this.m_InternalCOMObject.Count;
            }
        }

        public IEnumerator GetEnumerator()
        {
            return new RowsEnumerator(this.m_InternalCOMObject.GetEnumerator());
        }

        public void Clear()
        {
            this.m_InternalCOMObject.Clear();
        }

        /// <summary>
        /// Omitting IndexBefore sends -1 to COM unchanged; a null result gives null.
        /// </summary>
        public Zendelor.AddIn.DRID.Row Create(int IndexBefore = -1)
        {
            Zendelor.DRID.Interop.IRow value = this.m_InternalCOMObject.Create(IndexBefore);
            if (value == null)
            {
                return null;
            }
            return new Row(value);
        }

        public void Remove(int Index)
        {
            this.m_InternalCOMObject.Remove(Index);
        }

        /// <summary>
        /// Both indices go to COM as given, with no check here.
        /// </summary>
        public void Move(int Index, int NewIndex)
        {
            this.m_InternalCOMObject.Move(Index, NewIndex);
        }
    }
}
