/*
 * Wraps a COM database object so add-in code can query tables without touching interop types. Each
 * member forwards to the held object. Variant results pass through Converter into string or int
 * arrays, and integer status results go through Converter's CAT-int conversion into booleans. Bind
 * links the database to an Interpreter by handing over that wrapper's own COM object, so the
 * Interpreter must already be built around one.
 */
using System;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCAT
{
    [ComVisible(false)]
    [CLSCompliant(true)]
    public class Database
    {
        #region Internal Fields
        /// <summary>
        /// Set by either constructor and never reassigned here. Every member dereferences it, so a
        /// wrapper built from null throws NullReferenceException on its first call.
        /// </summary>
        internal Zendelor.DCat.Interop.Database m_InternalCOMObject;
        #endregion

        #region Constructors
        [CLSCompliant(false)]
        public Database(Zendelor.DCat.Interop.Database value)
        {
            m_InternalCOMObject = value;
        }

        /// <summary>
        /// This overload compiles only because the class type is assignable to the field's
        /// interface type; both constructors end in the same state.
        /// </summary>
        [CLSCompliant(false)]
        public Database(Zendelor.DCat.Interop.DatabaseClass value)
        {
            m_InternalCOMObject = value;
        }
        #endregion

        #region Public Properties
        public int ErrorCode
        {
            get
            {
                return m_InternalCOMObject.ErrorCode;
            }
        }

        public string Result
        {
            get
            {
                return m_InternalCOMObject.Result;
            }
        }

        public string TimeStamp
        {
            get
            {
                return m_InternalCOMObject.TimeStamp;
            }
        }
        #endregion
        #region Methods
        public void Clear()
        {
            m_InternalCOMObject.Clear();
        }
        public int Init(string sourcefile)
        {
            return m_InternalCOMObject.Init(sourcefile);
        }
        public string[] Completions(string table, string column, string value, int maxnumber)
        {
            // The COM call returns a variant, and Converter turns it into a string array;
            // maxnumber is passed through unchanged.
            return Converter.ConvertVariantToStringArray(m_InternalCOMObject.Completions(table, column, value, maxnumber));
        }
        public bool CheckEntry(string table, string column, string value)
        {
            return Converter.ConvertCATIntToBoolean(m_InternalCOMObject.CheckEntry(table, column, value));
        }
        public bool CheckEntries(string table, string[] columns, string[] values)
        {
            return Converter.ConvertCATIntToBoolean(m_InternalCOMObject.CheckEntries(table, columns, values));
        }
        public int[] MatchEntry(string table, string column, string value)
        {
            return Converter.ConvertVariantToIntArray(m_InternalCOMObject.MatchEntry(table, column, value));
        }
        public int[] MatchEntries(string table, string[] columns, string[] values)
        {
            return Converter.ConvertVariantToIntArray(m_InternalCOMObject.MatchEntries(table, columns, values));
        }
        public string Select(string table, string column, int rawid)
        {
            return m_InternalCOMObject.Select(table, column, rawid);
        }
        public int Apply(string fct, string[] parameters)
        {
            // The string parameters are converted to an object array before the COM call, and its
            // integer result is returned raw.
            return m_InternalCOMObject.Apply(fct, Converter.ConvertStringArrayToObjectArray(parameters));
        }
        public void Bind(Interpreter Interp)
        {
            // A null Interpreter is passed on as null instead of being dereferenced; otherwise the
            // Interpreter's internal COM object is handed over directly.
            m_InternalCOMObject.Bind(Interp == null ? null : Interp.m_InternalCOMObject);
        }
        public int[] FullMatch(string table, string[] columns, string[] values, EDBSearchMode[] flags, int maxnumber)
        {
            // The flags array goes to the COM call unchanged, one EDBSearchMode value per element,
            // and the variant result becomes an int array.
            return Converter.ConvertVariantToIntArray(m_InternalCOMObject.FullMatch(table, columns, values, flags, maxnumber));
        }
        public void ReleaseInstance()
        {
            // Only forwards the call. The wrapper still holds its reference afterwards, so later
            // calls on this object still go to the same COM object.
            m_InternalCOMObject.ReleaseInstance();
        }
        public bool CheckSlowFullMatch(string table, string[] columns, string[] values, EDBSearchMode[] flags, int maxnumber)
        {
            return Converter.ConvertCATIntToBoolean(m_InternalCOMObject.CheckSlowFullMatch(table, columns, values, flags, maxnumber));
        }

        #endregion
    }
}
