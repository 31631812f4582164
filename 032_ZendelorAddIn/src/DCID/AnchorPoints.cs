/*
 * Exposes an interop anchor point collection as an enumerable. Indexing and Create wrap COM
 * elements in new AnchorPoint objects, and GetEnumerator hands the COM enumerator to
 * AnchorPointsEnumerator. Clear, Remove and Move act directly on the COM collection, so positions
 * and Count seen before those calls can change afterwards.
 */
using System;
using System.Collections.Generic;
using Interop = Zendelor.DCID.Interop;
using System.Collections;

namespace Zendelor.AddIn.DCID
{
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public class AnchorPoints : IEnumerable
    {
        internal Interop.IAnchorPoints m_InternalCOMObject;

        [CLSCompliant(false)]
        public AnchorPoints(Interop.IAnchorPoints value)
        {
            m_InternalCOMObject = value;
        }

        public AnchorPoint this[int Index]
        {
            get
            {
                if (m_InternalCOMObject[Index] == null) return null;
                return new AnchorPoint(m_InternalCOMObject[Index]);
            }
        }

        public int Count
        {
            get
            {
                return m_InternalCOMObject.Count;
            }
        }

        public IEnumerator GetEnumerator()
        {
            return new AnchorPointsEnumerator(m_InternalCOMObject.GetEnumerator());
        }

        public void Clear()
        {
            m_InternalCOMObject.Clear();
        }

        /// <summary>
        /// IndexBefore defaults to -1 and is forwarded unchanged; a null result from the COM Create
        /// is returned as null rather than wrapped.
        /// </summary>
        public AnchorPoint Create(string Name, int IndexBefore=-1)
        {
            Interop.IAnchorPoint returnValue;
            returnValue = m_InternalCOMObject.Create(Name, IndexBefore);
            if (returnValue == null) return null;
            return new AnchorPoint(returnValue);
        }

        public void Remove(int Index)
        {
            m_InternalCOMObject.Remove(Index);
        }

        public void Move(int Index, int NewIndex)
        {
            m_InternalCOMObject.Move(Index, NewIndex);
        }
    }
}
