/*
 * Describes where creditor master data lives: one table name plus column names for ID, country
 * code, company code, bank number, account number, IBAN, sales tax ID and tax ID. The internal
 * constructor fills every field with fixed names, so instances come from code in this assembly,
 * such as the CDatabaseMapping constructor. COM clients can then read and overwrite each name
 * through the properties. The class only stores these strings and does no lookups itself.
 */
using System;
using System.Runtime.InteropServices;

namespace DContextEngine
{
    /// <summary>
    /// Exposed to COM only through the _CDatabaseCreditor interface; no class interface is
    /// generated.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("3444D62F-6934-4faf-8178-64E02588D8C5")]
    [ComDefaultInterface(typeof(DContextEngine._CDatabaseCreditor))]
    public class CDatabaseCreditor : DContextEngine._CDatabaseCreditor
    {
        /// <summary>
        /// ClassId repeats the Guid attribute value.
        /// </summary>
        public const string ClassId = "3444D62F-6934-4faf-8178-64E02588D8C5";
        public const string InterfaceId = "1F51D09E-050F-46cf-802A-EDC79139F5A3";
        public const string EventsId = "BA6B1F54-78ED-467f-B711-9C781BEFA95D";

        private string mName;
        private string mColumnId;
        private string mColumnCountryCode;
        private string mColumnCompanyCode;
        private string mColumnBankNumber;
        private string mColumnAccountNumber;
        private string mColumnIBAN;
        private string mColumnSalesTaxId;		//KreditorenId || USI Nummernkreis
        private string mColumnTaxId;

        /// <summary>
        /// The setters accept any string, including null or empty, without checks.
        /// </summary>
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

        public string ColumnId
        {
            get
            {
                return mColumnId;
            }
            set
            {
                mColumnId = value;
            }
        }

        public string ColumnCountryCode
        {
            get
            {
                return mColumnCountryCode;
            }
            set
            {
                mColumnCountryCode = value;
            }
        }

        public string ColumnCompanyCode
        {
            get
            {
                return mColumnCompanyCode;
            }
            set
            {
                mColumnCompanyCode = value;
            }
        }

        public string ColumnBankNumber
        {
            get
            {
                return mColumnBankNumber;
            }
            set 
            { 
                mColumnBankNumber = value; 
            }
        }

        public string ColumnAccountNumber
        {
            get
            {
                return mColumnAccountNumber;
            }
            set 
            { 
                mColumnAccountNumber = value; 
            }
        }

        public string ColumnIBAN
        {
            get
            {
                return mColumnIBAN;
            }
            set 
            { 
                mColumnIBAN = value; 
            }
        }

        public string ColumnSalesTaxId
        {
            get
            {
                return mColumnSalesTaxId;
            }
            set
            {
                mColumnSalesTaxId = value;
            }
        }

        public string ColumnTaxId
        {
            get
            {
                return mColumnTaxId;
            }
            set
            {
                mColumnTaxId = value;
            }
        }
        
        /// <summary>
        /// Internal, so COM clients receive this object from a CDatabaseMapping, through its
        /// CreditorData property, rather than creating it directly.
        /// </summary>
        internal CDatabaseCreditor()
        {
            // The catch rethrows with a bare throw, so any exception reaches the caller with its
            // original stack trace.
            try
            {
                // These are default table and column names. A caller that needs another schema
                // overwrites them through the setters after construction.
                mName = "Stamm_Lfa1";
                mColumnId = "LIFNR";
                mColumnCountryCode = "LIEFL";
                mColumnBankNumber = "BANKL";
                mColumnAccountNumber = "BANKN";
                mColumnIBAN = "IBAN";
                mColumnSalesTaxId = "UID";
                mColumnTaxId = "STCD1";
                mColumnCompanyCode = "COMPANYCODE";
            }
            catch (Exception ErrorInfo)
            {
                string x = ErrorInfo.StackTrace;
                throw;
            }
        }
    }
}
