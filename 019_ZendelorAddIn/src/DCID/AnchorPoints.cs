/*
 * Exposes the interop anchor-point collection as an IEnumerable with indexed read, Count and the
 * Create, Remove, Move and Clear operations, each forwarded directly to the interop collection.
 * Items come back as new AnchorPoint wrappers on every access, with null passed through as null.
 */
using System;
using Zendelor.DCID.Interop;
using Zendelor.AddIn.LibDGraph2;
using System.Collections;
using System.Collections.Generic;

namespace Zendelor.AddIn.DCID
{
    [CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public class AnchorPoints : IEnumerable
    {
        internal Zendelor.DCID.Interop.IAnchorPoints m_InternalCOMObject;
        [CLSCompliant(false)]
        public AnchorPoints(Zendelor.DCID.Interop.IAnchorPoints value)
        {
            m_InternalCOMObject = value;
        }


        public Zendelor.AddIn.DCID.AnchorPoint this[int Index]
        {
            get
            {
                if(m_InternalCOMObject[Index]==null)
                    return null;
                else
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
            // Enumeration is delegated to AnchorPointsEnumerator built over the interop
            // collection's own enumerator.
            return new AnchorPointsEnumerator(m_InternalCOMObject.GetEnumerator());
        }

        public void Clear()
        {
            m_InternalCOMObject.Clear();
        }

        /// <summary>
        /// When IndexBefore is omitted, -1 is forwarded unchanged; where the new item lands is
        /// decided by the interop collection, and a null result yields null instead of an empty
        /// wrapper.
        /// </summary>
        public Zendelor.AddIn.DCID.AnchorPoint Create(string Name, int IndexBefore = -1)
        {
            Zendelor.DCID.Interop.IAnchorPoint anchorPoint = m_InternalCOMObject.Create(Name, IndexBefore);
            if (anchorPoint == null)
                return null;
            else
                return new AnchorPoint(anchorPoint);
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
