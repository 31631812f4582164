/*
 * Adds invoice-specific steps to ITableFinder: removing footer lines from the table, formatting
 * prices and calculating position price units.
 */
using DContextEngine.Finders;

namespace DContextEngine.SolutionSupport.Invoices
{
   public interface IInvoiceTableFinder : ITableFinder
   {
       bool RemoveFooterLinesFromTable();
       void RemoveFooterLinesFromTable_Simple();
       void FormatSinglePrices();
       void RawFormatPrices();
       void CalculatePosPriceUnit();
   }
}
