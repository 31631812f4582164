namespace Zendelor.AddIn.DContext
{
    /// <summary>
    /// Klasse für die Logging-Funktionen.
    /// </summary>
    public static class Logger
    {

        /// <summary>
        /// Verbindet die Anwendung mit dem DContext und wird im Skript Hooks verwendet.
        /// </summary>
        /// <param name="AppObject">Das aktuelle DCore-Objekt</param>
        public static void Connect(Zendelor.AddIn.DCore.Controller AppObject)
        {
            // No null check: a null AppObject throws NullReferenceException here, unlike most
            // wrappers in this library.
            DContextEngine.Logger.Connect(AppObject.m_InternalCOMObject);
        }

        /// <summary>
        /// Schreibt eine Meldung eines von DContext verwendeten Info Levels in das Logfile.
        /// </summary>
        /// <param name="Message">Meldungstext.</param>
        public static void Log(string Message)
        {
            DContextEngine.Logger.Log(Message);
        }

        /// <summary>
        /// Setzt den Logger zurück auf einen bestimmten Dokumentpfad.
        /// </summary>
        /// <param name="DocSuper">Das Superdoc</param>
        public static void Reset(Zendelor.AddIn.DCore.SuperDoc DocSuper)
        {
            // No null check: a null DocSuper throws NullReferenceException.
            DContextEngine.Logger.Reset(DocSuper.m_InternalCOMObject);
        }

    }

}
