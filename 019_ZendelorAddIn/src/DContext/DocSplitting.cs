using Zendelor.AddIn.DCore;

namespace Zendelor.AddIn.DContext
{
    /// <summary>
    /// Klasse für am Skript DocSplit beteiligten Funktionen.
    /// </summary>
    public static class DocSplitting
    {

        /// <summary>
        /// Ermittelt für eine Seite alle entsprechenden SearchResults von CSearchFields, die mit der Callback-Methode CombineSearchesToSplitDecision verbunden und für DocSplit gedacht sind.
        /// </summary>
        /// <param name="App">Das Controller-Objekt.</param>
        /// <param name="oPage">Zu prüfende Seite.</param>
        /// <returns>true, falls Seite separiert werden soll, ansonsten false.</returns>
        /// <remarks>
        /// <para><strong>Bemerkung:</strong> Falls Results am Skript übergeben werden sollen, muss die Callback-Funktion explizit angegeben werden (eine
        /// entsprechende Callback-Funktion kann auch gesetzt werden, wenn der Ergebnis-Parameter unbenutzt bleibt).</para>
        /// </remarks>
        public static bool CombineSearchesToSplitDecision(Zendelor.AddIn.DCore.Controller App, Zendelor.AddIn.DCore.Page oPage)
        {
            // Null controller or page is forwarded as null instead of throwing here.
            return BRAROZO.X4D.Context.DocSplitting.CombineSearchesToSplitDecision(
                App == null ? null : App.m_InternalCOMObject,
                oPage == null ? null : oPage.m_InternalCOMObject);
        }

        /// <summary>
        /// Ermittelt für eine Seite alle entsprechenden SearchResults von CSearchFields, die mit der Callback-Methode CombineSearchesToSplitDecision verbunden und für DocSplit gedacht sind.
        /// </summary>
        /// <param name="App">Das Controller-Objekt.</param>
        /// <param name="Context">Der aktuelle Kontext.</param>
        /// <param name="oPage">Zu prüfende Seite.</param>
        /// <returns>true, falls Seite separiert werden soll, ansonsten false.</returns>
        /// <remarks>
        /// <para><strong>Bemerkung:</strong> Falls Results am Skript übergeben werden sollen, muss die Callback-Funktion explizit angegeben werden (eine
        /// entsprechende Callback-Funktion kann auch gesetzt werden, wenn der Ergebnis-Parameter unbenutzt bleibt).</para>
        /// </remarks>
        public static bool CombineSearchesToSplitDecision(Zendelor.AddIn.DCore.Controller App, Context Context, Zendelor.AddIn.DCore.Page oPage)
        {
            // Same as the two-argument overload, with the given context also passed on, null if
            // absent.
            return BRAROZO.X4D.Context.DocSplitting.CombineSearchesToSplitDecision(
                App == null ? null : App.m_InternalCOMObject,
                Context == null ? null : Context.m_InternalCOMObject,
                oPage == null ? null : oPage.m_InternalCOMObject);
        }

    }

}
