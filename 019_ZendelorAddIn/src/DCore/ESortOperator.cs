namespace Zendelor.AddIn.DCore
{
    /// <summary>
    /// Enumeration for setting the order operator.
    /// </summary>
    public enum ESortOperator
    {
        /// <summary>
        /// Ascending order.
        /// </summary>
        Acending = 1,


        /// <summary>
        /// Descending order.
        /// </summary>
        Descending = 2,
    }
}
