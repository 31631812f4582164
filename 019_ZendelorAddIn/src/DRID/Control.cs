/*
 * Passes a COM control object's properties straight through: a read-only RIDVersion and read-write
 * Tag, TraceLevel, CIDMajor and CIDMinor. Only the COM reference is stored here, so every getter
 * and setter is a direct COM call, and a written value is read back from the COM side, not from a
 * local copy.
 */
using System;

namespace Zendelor.AddIn.DRID
{
    [System.CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisible(false)]
    public class Control
    {
        internal Zendelor.DRID.Interop.IControl m_InternalCOMObject;

        [System.CLSCompliant(false)]
        public Control(Zendelor.DRID.Interop.IControl value)
        {
            this.m_InternalCOMObject = value;
        }

        public string RIDVersion
        {
            get
            {
                return this.m_InternalCOMObject.RIDVersion;
            }
        }

        public string Tag
        {
            get
            {
                return this.m_InternalCOMObject.Tag;
            }
            set
            {
                this.m_InternalCOMObject.Tag = value;
            }
        }

        public int TraceLevel
        {
            get
            {
                return this.m_InternalCOMObject.TraceLevel;
            }
            set
            {
                this.m_InternalCOMObject.TraceLevel = value;
            }
        }

        public int CIDMajor
        {
            get
            {
                return this.m_InternalCOMObject.CIDMajor;
            }
            // The setter forwards any int; no range is checked here, so any limits are those of
            // the COM object.
            set
            {
                this.m_InternalCOMObject.CIDMajor = value;
            }
        }

        public int CIDMinor
        {
            get
            {
                return this.m_InternalCOMObject.CIDMinor;
            }
            set
            {
                this.m_InternalCOMObject.CIDMinor = value;
            }
        }
    }
}
