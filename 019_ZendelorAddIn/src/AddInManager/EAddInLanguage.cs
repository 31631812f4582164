namespace Zendelor.AddIn.AddInManager
{
    /// <summary>
    /// Enumeration for different Add-In Languages
    /// </summary>
    public enum EAddInLanguage
    {
        /// <summary>
        /// VBA-Add-Ins
        /// </summary>
        VB = 1,

        /// <summary>
        /// C#-Add-Ins
        /// </summary>
        CSharp = 2
    }
}
