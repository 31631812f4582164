/*
 * Wraps a DContextEngine.CAddressMatching engine object so add-in code can read and set its
 * address-matching settings. These are string settings for the read field, the output table, the
 * match table, company, street, city, zip code and ID, plus two mode enums. Each property reads or
 * writes m_InternalCOMObject at the moment of access. Nothing is cached in this wrapper, so a
 * change made elsewhere on the same engine object appears on the next read.
 */
using System;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DContext
{
    [System.Runtime.InteropServices.ComVisible(false), System.CLSCompliant(true)]
    public class CAddressMatching
    {
        //***********************************************
        // Property
        //***********************************************
        public string ReadFieldName
        {
            get
            {
                return this.m_InternalCOMObject.ReadFieldName;
            }
            set
            {
                this.m_InternalCOMObject.ReadFieldName = value;
            }
        }

        public string AddressMatchOutputTable
        {
            get
            {
                return this.m_InternalCOMObject.AddressMatchOutputTable;
            }
            set
            {
                this.m_InternalCOMObject.AddressMatchOutputTable = value;
            }
        }

        public string AddressMatchTable
        {
            get
            {
                return this.m_InternalCOMObject.AddressMatchTable;
            }
            set
            {
                this.m_InternalCOMObject.AddressMatchTable = value;
            }
        }

        public string AddressMatchCompany
        {
            get
            {
                return this.m_InternalCOMObject.AddressMatchCompany;
            }
            set
            {
                this.m_InternalCOMObject.AddressMatchCompany = value;
            }
        }

        public string AddressMatchStreet
        {
            get
            {
                return this.m_InternalCOMObject.AddressMatchStreet;
            }
            set
            {
                this.m_InternalCOMObject.AddressMatchStreet = value;
            }
        }

        public string AddressMatchCity
        {
            get
            {
                return this.m_InternalCOMObject.AddressMatchCity;
            }
            set
            {
                this.m_InternalCOMObject.AddressMatchCity = value;
            }
        }

        public string AddressMatchZipCode
        {
            get
            {
                return this.m_InternalCOMObject.AddressMatchZipCode;
            }
            set
            {
                this.m_InternalCOMObject.AddressMatchZipCode = value;
            }
        }

        public string AddressMatchID
        {
            get
            {
                return this.m_InternalCOMObject.AddressMatchID;
            }
            set
            {
                this.m_InternalCOMObject.AddressMatchID = value;
            }
        }

        public Context.EAddressMatchMode AddressMatchMode
        {
            get
            {
                // Enum.ToObject turns the engine's integer into Context.EAddressMatchMode without
                // checking that the number is a defined member. An engine value with no matching
                // name therefore comes back as an enum holding that raw number rather than
                // throwing.
                return (Context.EAddressMatchMode)Enum.ToObject(typeof(Context.EAddressMatchMode), this.m_InternalCOMObject.AddressMatchMode);
            }
            set
            {
                // Stores the enum's underlying integer; any value cast to the enum, defined or
                // not, is passed on unchecked.
                this.m_InternalCOMObject.AddressMatchMode = (int)value;
            }
        }

        public Context.EAddressMatchSearchMode AddressMatchSearchMode
        {
            get
            {
                // Same integer-to-enum conversion as AddressMatchMode, here for the search mode,
                // with the same tolerance of undefined numbers.
                return (Context.EAddressMatchSearchMode)Enum.ToObject(typeof(Context.EAddressMatchSearchMode), this.m_InternalCOMObject.AddressMatchSearchMode);
            }
            set
            {
                this.m_InternalCOMObject.AddressMatchSearchMode = (int)value;
            }
        }

         //***********************************************
        // Constructor
        //***********************************************
        internal DContextEngine.CAddressMatching m_InternalCOMObject;

        /// <summary>
        /// Only stores the engine object and does no null check, so a null argument surfaces as a
        /// NullReferenceException on the first property access. Unlike the Verify wrappers, this
        /// constructor makes no WrapperList.AddToList call.
        /// </summary>
        [System.CLSCompliant(false)]
        public CAddressMatching(DContextEngine.CAddressMatching value)
        {
            m_InternalCOMObject = value;
        }
    }
}
