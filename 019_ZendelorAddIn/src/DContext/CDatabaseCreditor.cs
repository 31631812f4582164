/*
 * Exposes the settings of a DContextEngine.CDatabaseCreditor engine object as plain string
 * properties. These are a Name plus column settings for ID, company code, country code, bank
 * number, account number, IBAN, sales tax ID and tax ID. Every getter and setter forwards to
 * m_InternalCOMObject on each access, with no validation or caching. Empty or null strings reach
 * the engine unchanged.
 */
using System;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DContext
{
	[System.CLSCompliant(true), System.Runtime.InteropServices.ComVisible(false)]

    public class CDatabaseCreditor
    {
        //***********************************************
        // Constructor
        //***********************************************
        internal DContextEngine.CDatabaseCreditor m_InternalCOMObject;

        /// <summary>
        /// Keeps the engine object as passed, without a null check; with null, the first property
        /// access throws NullReferenceException. As in the other DContext wrappers, no
        /// WrapperList.AddToList call is made here.
        /// </summary>
        [System.CLSCompliant(false)]
        public CDatabaseCreditor(DContextEngine.CDatabaseCreditor value)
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
        /// The Column* properties are independent strings. Nothing in this class checks that they
        /// are non-empty, distinct or present in the table named by Name.
        /// </summary>
        public string ColumnId
        {
            get
            {
                return this.m_InternalCOMObject.ColumnId;
            }
            set
            {
                this.m_InternalCOMObject.ColumnId = value;
            }
        }

        public string ColumnCompanyCode
        {
            get
            {
                return this.m_InternalCOMObject.ColumnCompanyCode;
            }
            set
            {
                this.m_InternalCOMObject.ColumnCompanyCode = value;
            }
        }

        public string ColumnCountryCode
        {
            get
            {
                return this.m_InternalCOMObject.ColumnCountryCode;
            }
            set
            {
                this.m_InternalCOMObject.ColumnCountryCode = value;
            }
        }

        public string ColumnBankNumber
        {
            get
            {
                return this.m_InternalCOMObject.ColumnBankNumber;
            }
            set
            {
                this.m_InternalCOMObject.ColumnBankNumber = value;
            }
        }

        public string ColumnAccountNumber
        {
            get
            {
                return this.m_InternalCOMObject.ColumnAccountNumber;
            }
            set
            {
                this.m_InternalCOMObject.ColumnAccountNumber = value;
            }
        }

        public string ColumnIBAN
        {
            get
            {
                return this.m_InternalCOMObject.ColumnIBAN;
            }
            set
            {
                this.m_InternalCOMObject.ColumnIBAN = value;
            }
        }

        public string ColumnSalesTaxId
        {
            get
            {
                return this.m_InternalCOMObject.ColumnSalesTaxId;
            }
            set
            {
                this.m_InternalCOMObject.ColumnSalesTaxId = value;
            }
        }

        public string ColumnTaxId
        {
            get
            {
                return this.m_InternalCOMObject.ColumnTaxId;
            }
            set
            {
                this.m_InternalCOMObject.ColumnTaxId = value;
            }
        }
    }
}
