/*
 * Names the quantities lookup table with its key and value columns; unlike CDatabaseCurrencies it
 * has no NList column. Defaults come from the internal constructor, and every name can be replaced
 * through the properties.
 */
using System;
using System.Runtime.InteropServices;

namespace DContextEngine
{
    /// <summary>
    /// COM members come from _CDatabaseQuantities; no class interface is generated.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("9897E93F-C00F-4b46-9AC5-393B7A2DB423")]
    [ComDefaultInterface(typeof(DContextEngine._CDatabaseQuantities))]
    public class CDatabaseQuantities : DContextEngine._CDatabaseQuantities
    {
        public const string ClassId = "9897E93F-C00F-4b46-9AC5-393B7A2DB423";
        public const string InterfaceId = "7B23F422-E718-42f0-8361-1D6C86A8B789";
        public const string EventsId = "3A5FE44A-FBD9-4737-AC65-6A6FFD90036C";

        private string mName;
        private string mColumnKey;
        private string mColumnValue;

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

        /// <summary>
        /// The key and value column names match those of the other lookup descriptors, so only the
        /// table name tells them apart.
        /// </summary>
        internal CDatabaseQuantities()
        {
            mName = "cxkMengeneinheiten";
            mColumnKey = "KEY";
            mColumnValue = "VALUE";
        } 
    }
}
