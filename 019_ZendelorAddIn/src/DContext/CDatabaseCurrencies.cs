/*
 * Wraps a DContextEngine.CDatabaseCurrencies engine object. It exposes the engine's Name,
 * ColumnKey, ColumnValue and ColumnNList strings as read-write properties that forward to
 * m_InternalCOMObject on each access, with nothing cached or checked here.
 */
using System;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DContext
{
    [System.Runtime.InteropServices.ComVisible(false), System.CLSCompliant(true)]
    public class CDatabaseCurrencies
    {
        //***********************************************
        // Constructor
        //***********************************************
        internal DContextEngine.CDatabaseCurrencies m_InternalCOMObject;

        /// <summary>
        /// Stores the engine object without checking it; a null value fails only when a property is
        /// first used.
        /// </summary>
        [System.CLSCompliant(false)]
        public CDatabaseCurrencies(DContextEngine.CDatabaseCurrencies value)
        {
            m_InternalCOMObject = value;
        }

        //***********************************************
        // Property
        //***********************************************
        public string Name
        {
            get
            {
                return this.m_InternalCOMObject.Name;
            }
            set
            {
                this.m_InternalCOMObject.Name = value;
            }
        }

        /// <summary>
        /// ColumnKey and ColumnValue are set independently; this wrapper does not stop both from
        /// naming the same column.
        /// </summary>
        public string ColumnKey
        {
            get
            {
                return this.m_InternalCOMObject.ColumnKey;
            }
            set
            {
                this.m_InternalCOMObject.ColumnKey = value;
            }
        }

        public string ColumnValue
        {
            get
            {
                return this.m_InternalCOMObject.ColumnValue;
            }
            set
            {
                this.m_InternalCOMObject.ColumnValue = value;
            }
        }

        public string ColumnNList
        {
            get
            {
                return this.m_InternalCOMObject.ColumnNList;
            }
            set
            {
                this.m_InternalCOMObject.ColumnNList = value;
            }
        }
    }

}
