namespace Zendelor.AddIn.AddInManager
{
    /// <summary>
    /// Enumeration for different Component-Add-In-Types 
    /// </summary>
    public enum EComponentHandlerType
    {
        /// <summary>
        /// Import Add-In
        /// </summary>
        Import = 1,

        /// <summary>
        /// Verify Add-In
        /// </summary>
        Verify = 3,

        /// <summary>
        /// Export Add-In
        /// </summary>
        Export = 4
    }
}
