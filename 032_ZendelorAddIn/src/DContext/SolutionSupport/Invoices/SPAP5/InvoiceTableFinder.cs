/*
 * Exposes two static switches of the context-engine invoice table finder. Reading or setting them
 * here reads or sets the engine's own static properties, so the values are shared and not held by
 * any wrapper instance.
 */
using DVSTA_DRID = Zendelor.AddIn.DRID;
using Zendelor.Scripting.Context;

namespace Zendelor.AddIn.DContext.SolutionSupport.Invoices.SPAP5
{
    public class InvoiceTableFinder
    {
        #region Public Properties
        public static bool UseDefaultCheckRules 
        {
            get { return DContextEngine.SolutionSupport.Invoices.InvoiceTableFinder.UseDefaultCheckRules; }
            set { DContextEngine.SolutionSupport.Invoices.InvoiceTableFinder.UseDefaultCheckRules = value; }
        
        }
        public static bool UseDefaultColumns 
        {
            get { return DContextEngine.SolutionSupport.Invoices.InvoiceTableFinder.UseDefaultColumns; }
            set { DContextEngine.SolutionSupport.Invoices.InvoiceTableFinder.UseDefaultColumns = value; }
        }
        #endregion
    }
}
