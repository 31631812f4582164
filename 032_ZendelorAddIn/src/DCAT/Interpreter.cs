/*
 * Wraps a COM script interpreter. Eval runs a script and returns the COM integer unchanged, and
 * Result forwards the COM Result string. The list helpers work on lists held as strings: SplitList
 * converts the variant result into a string array, and MergeList converts a string array into
 * objects before the call. Database.Bind reads this wrapper's internal COM field directly.
 */
using System;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCAT
{
    [ComVisible(false)]
    [CLSCompliant(true)]
    public class Interpreter
    {
        // Internal data
        #region Internal Fields
        internal Zendelor.DCat.Interop.Interp m_InternalCOMObject;
        #endregion

        #region Constructors
        [CLSCompliant(false)]
        public Interpreter(Zendelor.DCat.Interop.Interp value)
        {
            m_InternalCOMObject = value;
        }
        [CLSCompliant(false)]
        public Interpreter(Zendelor.DCat.Interop.InterpClass value)
        {
            m_InternalCOMObject = value;
        }
        #endregion

        #region Public Properties
        public string Result
        {
            get
            {
                return m_InternalCOMObject.Result;
            }
        }
        #endregion

        #region Methods
        public int Eval(string script)
        {
            return m_InternalCOMObject.Eval(script);
        }
        public void Clear()
        {
            m_InternalCOMObject.Clear();
        }
        public string[] SplitList(string strlist)
        {
            // Converter turns the variant that the COM call returns into a string array.
            return Converter.ConvertVariantToStringArray(m_InternalCOMObject.SplitList(strlist));
        }
        public string MergeList(string[] array)
        {
            // This is the reverse of SplitList. The string array becomes an object array before
            // the call, and the merged list comes back as one string.
            return m_InternalCOMObject.MergeList(Converter.ConvertStringArrayToObjectArray(array));
        }
        public int Apply(string fct, string[] parameters)
        {
            return m_InternalCOMObject.Apply(fct, Converter.ConvertStringArrayToObjectArray(parameters));
        }
        public string Append(string oldlist, string element)
        {
            return m_InternalCOMObject.Append(oldlist, element);
        }
        public string Index(string strlist, int n)
        {
            return m_InternalCOMObject.Index(strlist, n);
        }
        public int Length(string strlist)
        {
            return m_InternalCOMObject.Length(strlist);
        }
        /// <summary>
        /// Takes an int, not a bool, and passes it through unchanged.
        /// </summary>
        public void SetDebugMode(int activate)
        {
            m_InternalCOMObject.SetDebugMode(activate);
        }
        public void SetLogPath(string pathname)
        {
            m_InternalCOMObject.SetLogPath(pathname);
        }
        public void SetInstanceID(int id)
        {
            m_InternalCOMObject.SetInstanceID(id);
        }
        #endregion
    }
}
