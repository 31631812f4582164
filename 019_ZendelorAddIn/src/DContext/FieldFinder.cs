using Zendelor.AddIn.DRID;
using Zendelor.AddIn.DCore;

namespace Zendelor.AddIn.DContext
{
    /// <summary>
    /// Klasse für das Suchen von Feldern in Tabellenzellen.
    /// </summary>
    public class FieldFinder
    {
        // Das Attribut HasInternalCOMObject kann nicht verwendet werden, da es
        // Probleme beim Importieren und Exportieren von Feldern gibt.
        internal DContextEngine.Finders.FieldFinder m_InternalCOMObject;

        /// <summary>
        /// Erstellt eine neue Instanz.
        /// </summary>
        /// <param name="SuperDoc"></param>
        internal FieldFinder(Zendelor.AddIn.DCore.SuperDoc SuperDoc)
        {
            // No null check: a null SuperDoc throws NullReferenceException at construction.
            m_InternalCOMObject = new DContextEngine.Finders.FieldFinder(SuperDoc.m_InternalCOMObject);
        }

        /// <summary>
        /// Sucht das Feld in der Tabelle.
        /// </summary>
        /// <param name="SuperDoc"></param>
        /// <param name="Result"></param>
        /// <param name="sf"></param>
        /// <returns></returns>
        public bool SearchFieldInTable(Zendelor.AddIn.DCore.SuperDoc SuperDoc, Zendelor.AddIn.DRID.RID Result, Zendelor.AddIn.DContext.CSearchField sf)
        {
            // The document passed here may differ from the one given to the constructor; both are
            // forwarded as they are.
            return m_InternalCOMObject.SearchFieldInTable(SuperDoc == null ? null : SuperDoc.m_InternalCOMObject, Result == null ? null : Result.m_InternalDerivedCOMObject, sf == null ? null : sf.m_InternalCOMObject);
        }
    }

}
