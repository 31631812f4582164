namespace Zendelor.AddIn
{
    /// <summary>
    /// Enumeration for results of blank page detection
    /// </summary>
    public enum EBlankPageDetectionResult
    {
        /// <summary>
        /// Page does not look empty
        /// </summary>
        eNoBlankPage = 0,

        /// <summary>
        /// Page looks empty
        /// </summary>
        eBlankPage = 1,

        /// <summary>
        /// No blank page detection configuration available
        /// </summary>
        eNoConfiguration = 2
    }
}
