/*
 * Defines non-COM-visible descriptors for key/value lookup tables: a base class with a table name
 * and key, value and NList column names, and four subclasses that differ only in the names they
 * set. Each subclass constructor runs after the base constructor and overwrites all four protected
 * fields, so the filter defaults never survive in a subclass instance.
 */
using System.Runtime.InteropServices;

namespace DContextEngine
{
    [ComVisible(false)]
    internal class CDatabaseDefaults
    {
        /// <summary>
        /// These are protected so subclass constructors can assign them directly.
        /// </summary>
        protected string mName;
        protected string mColumnKey;
        protected string mColumnValue;
        protected string mColumnNList;
   
        public string Name
        {
            get
            {
                return mName;
            }
            set
            {
                mName = value;
            }
        }

        public string ColumnKey
        {
            get
            {
                return mColumnKey;
            }
            set
            {
                mColumnKey = value;
            }
        }

        public string ColumnValue
        {
            get
            {
                return mColumnValue;
            }
            set
            {
                mColumnValue = value;
            }
        }

        public string ColumnNList
        {
            get
            {
                return mColumnNList;
            }
            set
            {
                mColumnNList = value;
            }
        }

        /// <summary>
        /// These defaults describe the filter table; CDatabaseMapping keeps this base type as its
        /// Filter descriptor.
        /// </summary>
        internal CDatabaseDefaults()
        {
            mName = "cxkFilter";
            mColumnKey = "KEY";
            mColumnValue = "VALUE";
            mColumnNList = "NLIST";
        }

    }
    [ComVisible(false)]
    internal class CDataBaseDocType : CDatabaseDefaults
    {
        /// <summary>
        /// Sets the same column names as the base and changes only the table name.
        /// </summary>
        internal CDataBaseDocType()
        {
            mName = "cxkDocType";
            mColumnKey = "KEY";
            mColumnValue = "VALUE";
            mColumnNList = "NLIST";
        }
    }
    [ComVisible(false)]
    internal class CDataBaseInvoiceNumber : CDatabaseDefaults
    {
        internal CDataBaseInvoiceNumber()
        {
            mName = "cxkInvoiceNumber";
            mColumnKey = "KEY";
            // The value column is left empty here, unlike in the filter and document type tables;
            // the order number table does the same.
            mColumnValue = "";
            mColumnNList = "NLIST";
        }
    }
    [ComVisible(false)]
    internal class CDataBaseOrderNumber : CDatabaseDefaults
    {
        internal CDataBaseOrderNumber()
        {
            mName = "cxkOrderNumber";
            mColumnKey = "KEY";
            mColumnValue = "";
            mColumnNList = "NLIST";
        }
    }
    [ComVisible(false)]
    internal class CDatabBaseQuantityUnits : CDatabaseDefaults
    {
        internal CDatabBaseQuantityUnits()
        {
            mName = "cxkQuantityUnits";
            mColumnKey = "KEY";
            mColumnValue = "VALUE";
            // Here the NList column is the one left empty, while the value column is kept.
            mColumnNList = "";
        }
    }
}
