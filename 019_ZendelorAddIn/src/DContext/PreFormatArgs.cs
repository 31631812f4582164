using System;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DContext
{
    /// <summary>
    /// Die Argumente für das Ereignis PreFormat.
    /// </summary>
    [CLSCompliant(true)]
    [ComVisible(false)]
    public class PreFormatArgs : EventArgs
    {
        // Das Attribut HasInternalCOMObject kann nicht verwendet werden, da es
        // Probleme beim Importieren und Exportieren von Feldern gibt.
        internal DContextEngine.PreFormatArgs m_InternalCOMObject;

        /// <summary>
        /// Gibt die Eingabe für den aufgerufenen Handler zurück.
        /// </summary>
        public string InputString
        {
            // Read-only: a handler changes the output only through FormatedString.
            get { return m_InternalCOMObject.InputString; }
        }

        /// <summary>
        /// Liest bzw. legt die Eingabe für den Handler des nachfolgenden Skripts fest.
        /// </summary>
        public string FormatedString
        {
            get { return m_InternalCOMObject.FormatedString; }
            // Passed straight to the COM args, so this value is what the following script handler
            // receives.
            set { m_InternalCOMObject.FormatedString = value; }
        }

        /// <summary>
        /// Erstellt eine neue Instanz.
        /// </summary>
        [CLSCompliant(false)]
        public PreFormatArgs(DContextEngine.PreFormatArgs value)
        {
            // Stores the COM args by reference; a null value only fails later, on first property
            // access.
            m_InternalCOMObject = value;
        }

    }

}
