using System;
using System.Runtime.InteropServices;

namespace Zendelor.BlankPageDetection
{
    /// <summary>
    /// Zendelor.BlankPageDetection => Auszählung der leeren Seiten in einem Dokument
    /// </summary>
    [Guid("3A852027-5E10-4fb1-8D94-5E0852180B82")]
    [System.Runtime.InteropServices.ComVisible(true)]
    public interface IBlankPageDetection
    {
        /// <summary>
        /// Setzen der Konfiguration für die Erkennung, per effizentere Methode.
        /// </summary>
        /// <param name="arrayConfig">Konfiguration als Array</param>
        void SetConfiguration(object arrayConfig);

        /// <summary>
        /// Setzt den Dateinamen des Tiff-Image für die Erkennung.
        /// </summary>
        /// <param name="fileName">Dateiname</param>
        void SetImageFile(string fileName);

        /// <summary>
        /// Setzen des Image für die Erkennung, per effizentere Methode.
        /// Nur diese Methode rufen, wenn die SetImageFile-Methode ersetzt wurde!
        /// </summary>
        /// <param name="arrayImage">Image als Array</param>
        void SetImage(object arrayImage);

        /// <summary>
        /// Im laufenden Dokument sind keine leeren Seiten definiert.
        /// </summary>
        bool NoBlankPagesDefined();

        /// <summary>
        /// Ist aktuelles Image ein Leerseite?
        /// </summary>
        /// <returns>Boolean</returns>
        bool IsBlankPage();
    }
}
