/*
 * Names the currency lookup table and its key, value and NList columns for COM clients. The
 * internal constructor sets fixed defaults, and the properties let callers read or replace each
 * name without validation.
 */
using System;
using System.Runtime.InteropServices;

namespace DContextEngine
{
    /// <summary>
    /// COM sees only the _CDatabaseCurrencies interface.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("FD49360C-8D7C-4d9c-9D33-B95FC5BFB451")]
    [ComDefaultInterface(typeof(DContextEngine._CDatabaseCurrencies))]
    public class CDatabaseCurrencies : DContextEngine._CDatabaseCurrencies
    {
        /// <summary>
        /// ClassId matches the Guid attribute.
        /// </summary>
        public const string ClassId = "FD49360C-8D7C-4d9c-9D33-B95FC5BFB451";
        public const string InterfaceId = "3CB6291D-075F-4433-96FA-6CE78E6C0AD7";
        public const string EventsId = "52C6DD63-D459-4445-BAD1-F96E667A92FF";
        private string mName;
        private string mColumnKey;
        private string mColumnValue;
        private string mColumnNList;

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
        /// The key, value and NList column names are the same as those set in CDatabaseDefaults;
        /// only the table name differs.
        /// </summary>
        internal CDatabaseCurrencies()
        {
            mName = "cxkWaehrung";
            mColumnKey = "KEY";
            mColumnValue = "VALUE";
            mColumnNList = "NLIST";
        }

    }
}
