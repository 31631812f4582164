/*
 * Pairs a Front and a Back RID on a COM sheet, along with an index, a writable Id and an int
 * State. Reading Front or Back makes a new RID wrapper each time. Writing one unwraps the given
 * RID to its interop RID reference, so the sheet stores the COM object, not the wrapper.
 */
using System;

namespace Zendelor.AddIn.DRID
{
    [System.Runtime.InteropServices.ComVisible(false)]
    [System.CLSCompliant(true)]
    public class Sheet
    {
        internal Zendelor.DRID.Interop.ISheet m_InternalCOMObject;

        [System.CLSCompliant(false)]
        public Sheet(Zendelor.DRID.Interop.ISheet value)
        {
            this.m_InternalCOMObject = value;
        }

        public int Index
        {
            get
            {
                return this.m_InternalCOMObject.Index;
            }
        }

        public string Id
        {
            get
            {
                return this.m_InternalCOMObject.Id;
            }
            set
            {
                this.m_InternalCOMObject.Id = value;
            }
        }

        public Zendelor.AddIn.DRID.RID Front
        {
            get
            {
                if (this.m_InternalCOMObject.Front == null)
                {
                    return null;
                }
                return new Zendelor.AddIn.DRID.RID(this.m_InternalCOMObject.Front);
            }
            set
            {
                // A null RID has no inner object to unwrap, so null is written to COM directly and
                // the return skips the unwrap below.
                if (value == null)
                {
                    this.m_InternalCOMObject.Front = null;
                    return;
                }
                this.m_InternalCOMObject.Front = value.m_InternalDerivedCOMObject;
            }
        }

        public Zendelor.AddIn.DRID.RID Back
        {
            get
            {
                if (this.m_InternalCOMObject.Back == null)
                {
                    return null;
                }
                return new Zendelor.AddIn.DRID.RID(this.m_InternalCOMObject.Back);
            }
            set
            {
                if (value == null)
                {
                    this.m_InternalCOMObject.Back = null;
                    return;
                }
                this.m_InternalCOMObject.Back = value.m_InternalDerivedCOMObject;
            }
        }

        /// <summary>
        /// State is a plain int here, not the EState used on Region.
        /// </summary>
        public int State
        {
            get
            {
                return this.m_InternalCOMObject.State;
            }
            set
            {
                this.m_InternalCOMObject.State = value;
            }
        }
    }
}
