/*
 * Names the month-name lookup table and its name and month-ID columns. The internal constructor
 * sets the defaults, and COM clients can read or overwrite them through the properties.
 */
using System;
using System.Runtime.InteropServices;

namespace DContextEngine
{
    /// <summary>
    /// COM access goes through _CDatabaseMonthNames only.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("3AE2895F-8E5E-4bb4-8425-A34B0764EFA2")]
    [ComDefaultInterface(typeof(DContextEngine._CDatabaseMonthNames))]
    public class CDatabaseMonthNames : DContextEngine._CDatabaseMonthNames
    {
        public const string ClassId = "3AE2895F-8E5E-4bb4-8425-A34B0764EFA2";
        public const string InterfaceId = "2940CF57-989B-4235-9698-904F3D2A0E45";
        public const string EventsId = "4B74BB64-0968-42f7-AA93-4C225C2E7DCC";
        private string mName;
        private string mColumnName;
        private string mColumnMonthID;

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

        /// <summary>
        /// Stores any string as given, null included.
        /// </summary>
        public string ColumnName
        {
            get
            {
                return mColumnName;
            }
            set
            {
                mColumnName = value;
            }
        }

        public string ColumnMonthID
        {
            get
            {
                return mColumnMonthID;
            }
            set
            {
                mColumnMonthID = value;
            }
        }

       /// <summary>
       /// Only defaults are set here; nothing checks that these names match real columns.
       /// </summary>
       internal CDatabaseMonthNames()
       {
           mName = "cxkMonatsnamen";
           mColumnName = "NAME";
           mColumnMonthID = "MONTHID";
       }

    }
}
