namespace Zendelor.AddIn.AddInManager
{
    /// <summary>
    /// Enumeration for Add-In-Types
    /// </summary>
    public enum EAddInType
    {
        /// <summary>
        /// Data-Script Add-In
        /// </summary>
        DataScript = 1,

        /// <summary>
        /// Import Add-In
        /// </summary>
        Import = 2,

        /// <summary>
        /// Verify Add-In
        /// </summary>
        Verify = 4,

        /// <summary>
        /// Export Add-In
        /// </summary>
        Export = 5
    }
}
