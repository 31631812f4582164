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
        Export = 5,
        // spellings of the IDE plug-in (004): the data-script add-in is the client's page add-in
        Client = DataScript,
        e_Page = DataScript,
        ImportAddIn = Import,
        VerifyAddIn = Verify,
        ExportAddIn = Export
    }
}
