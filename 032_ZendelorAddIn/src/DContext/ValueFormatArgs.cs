/*
 * Event arguments that wrap a context-engine ValueFormatArgs. InputString is read-only, and
 * FormatedString can be read and written. Both go straight to the wrapped object, so a handler
 * that sets FormatedString changes the engine's object itself.
 */
using System;

namespace Zendelor.AddIn.DContext
{
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public class ValueFormatArgs : EventArgs
    {
        #region Private Fields
        internal Zendelor.DContextEngine.ValueFormatArgs m_InternalCOMObject = null;
        #endregion

        #region Constructor
        [CLSCompliant(false)]
        public ValueFormatArgs(Zendelor.DContextEngine.ValueFormatArgs value)
        {
            // Stores the given object without checking it, so a null argument makes every later
            // property access throw.
            m_InternalCOMObject = value;
        }
        #endregion

        #region Public Properties
        public string InputString
        {
            get { return m_InternalCOMObject.InputString; }
        }

        public string FormatedString
        {
            get { return m_InternalCOMObject.FormatedString; }
            set { m_InternalCOMObject.FormatedString = value; }
        }
        #endregion

    }
}
