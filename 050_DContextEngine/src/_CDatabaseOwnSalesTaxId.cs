/*
 * Table and column names; unlike its siblings, it sets no DispId attributes.
 */
using System.Runtime.InteropServices;
namespace DContextEngine
{
    [Guid("DAC2FCC9-29D4-4068-B1EA-C1FC68002ABA")]
    public interface _CDatabaseOwnSalesTaxId
    {
        string Name { get; set; }
        string ColumnSalesTaxId { get; set; }
    }
}
