/*
 * Holds the settings for an address-matching step as a COM-visible property bag: the output and
 * lookup table names, the company, street, city, zip code and ID field names, a read field name
 * and two integer modes. Every property reads or writes its backing field with no validation, so
 * whatever a caller stores comes back unchanged. The constructor starts all strings as empty and
 * AddressMatchMode as 1, while AddressMatchSearchMode keeps the int default of 0.
 */
using System;
using System.Runtime.InteropServices;


namespace DContextEngine
{
    /// <summary>
    /// ClassInterfaceType.None suppresses the generated class interface, so COM clients reach these
    /// members only through _CAddressMatching, the default interface named below.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("7BF90BCB-894B-4a25-9E51-5978083BACE9")]
    [ComDefaultInterface(typeof(DContextEngine._CAddressMatching))]
    public class CAddressMatching : DContextEngine._CAddressMatching
    {
        /// <summary>
        /// ClassId is the same string as the Guid attribute on the class; InterfaceId and EventsId
        /// are kept as constants beside it.
        /// </summary>
        public const string ClassId = "7BF90BCB-894B-4a25-9E51-5978083BACE9";
        public const string InterfaceId = "5CE85CAA-0F0D-4d6a-8E38-0F1A36FE48B3";
        public const string EventsId = "87C97374-776B-4fbf-9EF0-0881FC9E66D3";

        private string mReadFieldName;
        private string mAddressMatchOutputTable;
        private string mAddressMatchTable;
        private string mAddressMatchCompany;
        private string mAddressMatchStreet;
        private string mAddressMatchCity;
        private string mAddressMatchZipCode;
        private string mAddressMatchID;
        private int mAddressMatchMode;
        private int mAddressMatchSearchMode;

        public CAddressMatching()
        {
            // Strings start as empty rather than null, so readers can call string methods on them
            // before any setter runs, until a setter stores null.
            mReadFieldName = "";
            mAddressMatchOutputTable = "";
            mAddressMatchTable = "";
            mAddressMatchCompany = "";
            mAddressMatchStreet = "";
            mAddressMatchCity = "";
            mAddressMatchZipCode = "";
            mAddressMatchID = "";
            // Only the mode is set here; the search mode stays 0 from field initialization, so a
            // caller that sets neither sees the pair (1, 0).
            mAddressMatchMode = 1;
        }

        public string ReadFieldName
        {
            get
            {
                return mReadFieldName;
            }
            set
            {
                mReadFieldName = value;
            }
        }

        public string AddressMatchOutputTable
        {
            get
            {
                return mAddressMatchOutputTable;
            }
            set
            {
                mAddressMatchOutputTable = value;
            }
        }

        public string AddressMatchTable
        {
            get
            {
                return mAddressMatchTable;
            }
            set
            {
                mAddressMatchTable = value;
            }
        }

        public string AddressMatchCompany
        {
            get
            {
                return mAddressMatchCompany;
            }
            set
            {
                mAddressMatchCompany = value;
            }
        }

        public string AddressMatchStreet
        {
            get
            {
                return mAddressMatchStreet;
            }
            set
            {
                mAddressMatchStreet = value;
            }
        }

        public string AddressMatchCity
        {
            get
            {
                return mAddressMatchCity;
            }
            set
            {
                mAddressMatchCity = value;
            }
        }

        public string AddressMatchZipCode
        {
            get
            {
                return mAddressMatchZipCode;
            }
            set
            {
                mAddressMatchZipCode = value;
            }
        }

        public string AddressMatchID
        {
            get
            {
                return mAddressMatchID;
            }
            set
            {
                mAddressMatchID = value;
            }
        }

        /// <summary>
        /// There is no range check: any int, including 0 or a negative value, is stored and
        /// returned as given.
        /// </summary>
        public int AddressMatchMode
        {
            get
            {
                return mAddressMatchMode;
            }
            set
            {
                mAddressMatchMode = value;
            }
        }

        public int AddressMatchSearchMode
        {
            get
            {
                return mAddressMatchSearchMode;
            }
            set
            {
                mAddressMatchSearchMode = value;
            }
        }

    }
}
