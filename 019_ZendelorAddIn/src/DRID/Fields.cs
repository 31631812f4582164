/*
 * Presents a COM field collection addressed by integer index. The indexer, Create and enumeration
 * hand out new Field wrappers, and Clear, Remove and Move are forwarded unchanged. The index base
 * and any range checks are left to the COM collection.
 */
using System;
using System.Collections;

namespace Zendelor.AddIn.DRID
{
    [System.Runtime.InteropServices.ComVisible(false)]
    [System.CLSCompliant(true)]
    public class Fields : IEnumerable
    {
        internal Zendelor.DRID.Interop.IFields m_InternalCOMObject;

        [System.CLSCompliant(false)]
        public Fields(Zendelor.DRID.Interop.IFields value)
        {
            this.m_InternalCOMObject = value;
        }

        public Zendelor.AddIn.DRID.Field this[int Index]
        {
            get
            {
                // The COM indexer is read once for the null test and again for the wrapper.
                if (this.m_InternalCOMObject[Index] == null)
                {
                    return null;
                }
                return new Zendelor.AddIn.DRID.Field(this.m_InternalCOMObject[Index]);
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
            return new Zendelor.AddIn.DRID.FieldsEnumerator(this.m_InternalCOMObject.GetEnumerator());
        }

        public void Clear()
        {
            this.m_InternalCOMObject.Clear();
        }

        /// <summary>
        /// Omitting IndexBefore passes -1 to COM unchanged, and the COM collection decides what -1
        /// selects; a null result gives null.
        /// </summary>
        public Zendelor.AddIn.DRID.Field Create(int IndexBefore = -1)
        {
            Zendelor.DRID.Interop.IField value = this.m_InternalCOMObject.Create(IndexBefore);
            if (value == null)
            {
                return null;
            }
            return new Zendelor.AddIn.DRID.Field(value);
        }

        public void Remove(int Index)
        {
            this.m_InternalCOMObject.Remove(Index);
        }

        /// <summary>
        /// Both indices are passed to COM as given, with no check here.
        /// </summary>
        public void Move(int Index, int NewIndex)
        {
            this.m_InternalCOMObject.Move(Index, NewIndex);
        }
    }
}
