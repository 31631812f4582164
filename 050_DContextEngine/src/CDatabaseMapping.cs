/*
 * Gathers one descriptor object per lookup table (creditor, tax, own sales tax ID, month names,
 * currencies, quantities, filter, document type, invoice number, order number and quantity units),
 * so one object carries the whole database naming scheme. The constructor creates each descriptor
 * with its own default names, so none of the eleven fields is null right after construction. The
 * six COM-visible descriptors have public properties. The five built on CDatabaseDefaults are
 * non-COM-visible and are reachable only through internal properties.
 */
using System;
using System.Runtime.InteropServices;

namespace DContextEngine
{
    /// <summary>
    /// No class interface is generated; members reach COM through _CDatabaseMapping.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("8C8844FA-5D82-434e-824B-93673CA5F5F5")]
    [ComDefaultInterface(typeof(DContextEngine._CDatabaseMapping))]
    public class CDatabaseMapping : DContextEngine._CDatabaseMapping
    {
        public const string ClassId = "8C8844FA-5D82-434e-824B-93673CA5F5F5";
        public const string InterfaceId = "931BA2A9-8604-42ef-80A5-FA3DBFE14599";
        public const string EventsId = "500E5097-B1F9-46d7-9BC8-940B51D914B3";

        /// <summary>
        /// Each field starts with a fresh descriptor created in the constructor; the setters may
        /// replace it with another instance or with null.
        /// </summary>
        private CDatabaseCreditor mCreditorData;
        private CDatabaseTax mTaxData;
        private CDatabaseOwnSalesTaxId mOwnSalesTaxIdData;
        private CDatabaseMonthNames mMonthNames;
        private CDatabaseCurrencies mCurrencies;
        private CDatabaseQuantities mQuantities;
        private CDatabaseDefaults mFilter;
        private CDataBaseDocType mDocType;
        private CDataBaseInvoiceNumber mInvoiceNumber;
        private CDataBaseOrderNumber mOrderNumber;
        private CDatabBaseQuantityUnits mQuantityUnits;
       

        /// <summary>
        /// Returns the live descriptor, so changing its column names through this reference changes
        /// what this mapping reports.
        /// </summary>
        public CDatabaseCreditor CreditorData
        {
            get
            {
                return mCreditorData;
            }
            set
            {
                mCreditorData = value;
            }
        }

        public CDatabaseTax TaxData
        {
            get
            {
                return mTaxData;
            }
            set
            {
                mTaxData = value;
            }
        }

        public CDatabaseOwnSalesTaxId OwnSalesTaxIdData
        {
            get
            {
                return mOwnSalesTaxIdData;
            }
            set
            {
                mOwnSalesTaxIdData = value;
            }
        }

        public CDatabaseMonthNames MonthNames
        {
            get
            {
                return mMonthNames;
            }
            set
            {
                mMonthNames = value;
            }
        }

        public CDatabaseCurrencies Currencies
        {
            get
            {
                return mCurrencies;
            }
            set
            {
                mCurrencies = value;
            }
        }

        public CDatabaseQuantities Quantities
        {
            get
            {
                return mQuantities;
            }
            set
            {
                mQuantities = value;
            }
        }

        /// <summary>
        /// Each descriptor constructor shown only assigns string constants, so the creation order
        /// has no dependencies. If any of them threw, the catch would rethrow it unchanged and no
        /// mapping object would be produced.
        /// </summary>
        internal CDatabaseMapping()
        {
            try
            {
                mCreditorData = new CDatabaseCreditor();
                mTaxData = new CDatabaseTax();
                mOwnSalesTaxIdData = new CDatabaseOwnSalesTaxId();
                mMonthNames = new CDatabaseMonthNames();
                mCurrencies = new CDatabaseCurrencies();
                mQuantities = new CDatabaseQuantities();
                mFilter = new CDatabaseDefaults();
                mDocType = new CDataBaseDocType();
                mInvoiceNumber = new CDataBaseInvoiceNumber();
                mOrderNumber = new CDataBaseOrderNumber();
                mQuantityUnits = new CDatabBaseQuantityUnits();
               
            }
            catch (Exception ErrorInfo)
            {
                string x = ErrorInfo.StackTrace;
                throw;
            }
        }
        /// <summary>
        /// Internal because CDatabaseDefaults and its subclasses are internal; a public property of
        /// an internal type would fail to compile with inconsistent accessibility.
        /// </summary>
        internal CDatabaseDefaults Filter
        {
            get { return mFilter; }
            set { mFilter = value; }
        }

        internal CDataBaseDocType DocType
        {
            get { return mDocType; }
            set { mDocType = value; }
        }

        internal CDataBaseInvoiceNumber InvoiceNumber
        {
            get { return mInvoiceNumber; }
            set { mInvoiceNumber = value; }
        }

        internal CDataBaseOrderNumber OrderNumber
        {
            get { return mOrderNumber; }
            set { mOrderNumber = value; }
        }

        internal CDatabBaseQuantityUnits QuantityUnits
        {
            get { return mQuantityUnits; }
            set { mQuantityUnits = value; }
        }

    }
}
