namespace Zendelor.AddIn
{
    /// <summary>
    /// Enumeration for the different modes on Add-In startup
    /// </summary>
    public enum EAddInStartMode
    {
        /// <summary>
        /// Default start, normal operation.
        /// </summary>
        Default = 1,

        /// <summary>
        /// Special debugging starts
        /// </summary>
        SpecialDebugging = 2,

        // Spellings of the data-script runtime (014).
        ASM_NORMAL = Default,
        ASM_SPECIALDEBUGGING_REMOTE = SpecialDebugging
    }
}
