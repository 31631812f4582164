/*
 * Wraps a COM regular-expression object. Each call takes the pattern and the test text together,
 * so the wrapper keeps no pattern state between calls. Match and Find turn the COM integer into a
 * bool through Converter, while FirstError and Levenshtein return the raw integer.
 */
using System;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCAT
{
    [ComVisible(false)]
    [CLSCompliant(true)]
    public class RegExp
    {
        // Internal data
        #region Internal Fields
        internal Zendelor.DCat.Interop.Rexp m_InternalCOMObject;
        #endregion

        #region Constructors
        [CLSCompliant(false)]
        public RegExp(Zendelor.DCat.Interop.Rexp value)
        {
            m_InternalCOMObject = value;
        }
        [CLSCompliant(false)]
        public RegExp(Zendelor.DCat.Interop.RexpClass value)
        {
            m_InternalCOMObject = value;
        }
        #endregion

        #region Methods
        public bool Match(string regexp, string teststr)
        {
            return Converter.ConvertCATIntToBoolean(m_InternalCOMObject.Match(regexp, teststr));
        }
        public int FirstError(string regexp, string teststr)
        {
            return m_InternalCOMObject.FirstError(regexp, teststr);
        }
        public bool Find(string regexp, string teststr)
        {
            return Converter.ConvertCATIntToBoolean(m_InternalCOMObject.Find(regexp, teststr));
        }
        public int Levenshtein(string regexp, string teststr, ELevenshteinFlag flags)
        {
            // The flag set is cast to int for the COM call, so NoCase | LeftSearch arrives as
            // 0x0006.
            return m_InternalCOMObject.Levenshtein(regexp, teststr, (int)flags);
        }
        #endregion
    }
}
