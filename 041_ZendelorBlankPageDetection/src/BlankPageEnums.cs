namespace Zendelor.BlankPageDetection
{
    /// <summary>
    /// Auszählungsmethode
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public enum DetectionMethod
    {
        CountAllPixel = 0, // ignoriert maske vollständig
        DetectWhitePage = CountAllPixel,
        /// <summary>
        /// Counts dark pixels only where the mask permits; needs a mask to have been loaded.
        /// </summary>
        IgnoreMaskedPixel = 1,
    };

    /// <summary>
    /// Anwendung der Maske bzgl. Geometrie
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public enum DetectionGeometry
    {
        /// <summary>
        /// ScaleToFit scales the mask to the page size.
        /// </summary>
        ScaleToFit = 0, // Maske skalieren
        /// <summary>
        /// ApplyOnlyOnSameGeometry uses the mask only when page and mask sizes match.
        /// </summary>
        ApplyOnlyOnSameGeometry = 1, // Maske nur bei gleicher Geometrie verwenden
    };

    /// <summary>
    /// Verwendete Fehlercodes.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public enum ErrorCode
    {
        /// <summary>
        /// fehlerfreie Erkennung vorhanden
        /// </summary>
        Ok = 0,

        /// <summary>
        /// Fehler beim Erzeugen des Bitmaps
        /// </summary>
        BitmapError = 1,

        /// <summary>
        /// Pixelformat des zu analysierenden Bildes wird nicht unterstützt
        /// </summary>
        PixelFormatNotSupported = 2,

        /// <summary>
        /// Fehlerhafte Parameter
        /// </summary>
        ParameterError = 3
    };
}
