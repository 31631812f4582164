/*
 * Names the table that holds the own sales tax ID and the column that stores it. These are exposed
 * to COM as writable defaults set by the internal constructor.
 */
using System;
using System.Runtime.InteropServices;

namespace DContextEngine
{
    /// <summary>
    /// Only _CDatabaseOwnSalesTaxId is exposed to COM.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("C2FC1B57-A012-488b-827A-C260C79F077C")]
    [ComDefaultInterface(typeof(DContextEngine._CDatabaseOwnSalesTaxId))]
    public class CDatabaseOwnSalesTaxId : DContextEngine._CDatabaseOwnSalesTaxId
    {
        public const string ClassId = "C2FC1B57-A012-488b-827A-C260C79F077C";
        public const string InterfaceId = "DAC2FCC9-29D4-4068-B1EA-C1FC68002ABA";
        public const string EventsId = "A734B0AE-3BF7-45b2-A0C5-5608686A2880";

        private string mName;
        private string mColumnSalesTaxId;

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

        /// <summary>
        /// The column default UID is the same name CDatabaseCreditor uses for its sales tax ID
        /// column, although the tables differ.
        /// </summary>
        internal CDatabaseOwnSalesTaxId()
        {
            mName = "Stamm_EigeneUstId";
            mColumnSalesTaxId = "UID";
        }
    }
}
