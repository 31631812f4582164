using Zendelor.AddIn.DRID;
using Zendelor.AddIn.DCore;

namespace Zendelor.AddIn.DContext
{
    /// <summary>
    /// Klasse für das Suchen einer Adresse.
    /// </summary>
    public class Address
    {
        // Das Attribut HasInternalCOMObject kann nicht verwendet werden, da es
        // Probleme beim Importieren und Exportieren von Feldern gibt.
        internal DContextEngine.Finders.Address m_InternalCOMObject;

        /// <summary>
        /// Erstellt eine neue Instanz, die Adressen sucht.
        /// </summary>
        internal Address()
        {
            // Internal, so instances come from the framework; each owns its own COM finder.
            m_InternalCOMObject = new DContextEngine.Finders.Address();
        }

        /// <summary>
        /// Durchsucht den gegebenen Seitenbereich, und gibt das neu erstellte Result zurück.
        /// </summary>
        /// <param name="InputResult">Ein Result: das Ergebnis der OCR durch den Server.</param>
        /// <param name="FromPage">Seite von.</param>
        /// <param name="ToPage">Seite bis.</param>
        /// <param name="SuperDoc">Das Dokument.</param>
        public Zendelor.AddIn.DRID.RID DoSearch(Zendelor.AddIn.DRID.RID InputResult, int FromPage, int ToPage,
            Zendelor.AddIn.DCore.SuperDoc SuperDoc)
        {
            // Always wraps the COM return value, even if that value is null, so callers get a RID
            // wrapper rather than null.
            return new Zendelor.AddIn.DRID.RID(
                m_InternalCOMObject.DoSearch(InputResult == null ? null : InputResult.m_InternalDerivedCOMObject, FromPage, ToPage,
                SuperDoc == null ? null : SuperDoc.m_InternalCOMObject));
        }
    }

}
