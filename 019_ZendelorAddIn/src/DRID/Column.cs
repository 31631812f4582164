/*
 * Forwards one COM column's name, writable Tag and region type to the interop interface; only the
 * COM reference is stored, so each read is a fresh COM call.
 */
using System;

namespace Zendelor.AddIn.DRID
{
    [System.CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisible(false)]
    public class Column
    {
        internal Zendelor.DRID.Interop.IColumn m_InternalCOMObject;

        [System.CLSCompliant(false)]
        public Column(Zendelor.DRID.Interop.IColumn value)
        {
            this.m_InternalCOMObject = value;
        }

        public string Name
        {
            get
            {
                return this.m_InternalCOMObject.Name;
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

        public Zendelor.AddIn.DRID.ERegionType RegionType
        {
            get
            {
                // The COM value is cast to ERegionType without a range check, so a number the enum
                // does not name passes through as that number.
                return (ERegionType)this.m_InternalCOMObject.RegionType;
            }
        }
    }
}
