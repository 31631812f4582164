namespace Zendelor.AddIn.DContext.SolutionSupport.Invoices.SPAP5
{
    /// <summary>
    /// Class for finding Tables using special invoice rules for SPAP 5.0.
    /// </summary>
    public class InvoiceTableFinder
    {
        /// <summary>
        /// Specifies or gets whether the standard rules 'BasicOperationChecker' and 'TotalsChecker' are used or not.
        /// </summary>
        /// <remarks>
        /// Standard setting is 'true'.
        /// </remarks>
        public static bool UseDefaultCheckRules
        {
            // Static: the setting applies process-wide to every invoice table finder, not to one
            // instance.
            get { return DContextEngine.SolutionSupport.Invoices.InvoiceTableFinder.UseDefaultCheckRules; }
            set { DContextEngine.SolutionSupport.Invoices.InvoiceTableFinder.UseDefaultCheckRules = value; }
        }

        /// <summary>
        /// Specifies or gets whether the standard columns (expected: all) are used or not.
        /// </summary>
        /// <remarks>
        /// Standard setting is 'true'. The columns were setted with a neutral config datafile. 
        /// </remarks>
        public static bool UseDefaultColumns
        {
            // Static and process-wide, like UseDefaultCheckRules.
            get { return DContextEngine.SolutionSupport.Invoices.InvoiceTableFinder.UseDefaultColumns; }
            set { DContextEngine.SolutionSupport.Invoices.InvoiceTableFinder.UseDefaultColumns = value; }
        }
    }

}
