namespace Zendelor.AddIn
{
    /// <summary>
    /// Obsolete, will be removed
    /// </summary>
    public enum EFieldEntryType
    {
        /// <summary>
        /// Obsolete, will be removed
        /// </summary>
        etUnknown = 0,

        /// <summary>
        /// Obsolete, will be removed
        /// </summary>
        etField = 1,

        /// <summary>
        /// Obsolete, will be removed
        /// </summary>
        etFieldArray = 2,
        // 035's spellings
        egfeSingleField = etField, egfeMultipleFields = etFieldArray,
    }
}
