namespace Zendelor.AddIn.AddInManager
{
    /// <summary>
    /// Enumeration for the return value of constraint methods
    /// </summary>
    public enum EConstraintReturnValue
    {
        /// <summary>
        /// Do nothing
        /// </summary>
        DoNothing = 0,

        /// <summary>
        /// Validation failed
        /// </summary>
        ValidationFailed = 1,

        /// <summary>
        /// Validation OK
        /// </summary>
        ValidationOK = 2,
    }
}
