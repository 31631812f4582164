/*
 * COM interface grouping six settings objects: creditor, tax, own sales tax ID, month names,
 * currencies and quantities. Each is get/set, so a whole sub-object can be replaced.
 */
using System.Runtime.InteropServices;
namespace DContextEngine
{
    [Guid("931BA2A9-8604-42ef-80A5-FA3DBFE14599")]
    public interface _CDatabaseMapping
    {
        [DispId(1)]
        CDatabaseCreditor CreditorData { get; set; }

        [DispId(2)]
        CDatabaseTax TaxData { get; set; }

        [DispId(3)]
        CDatabaseOwnSalesTaxId OwnSalesTaxIdData { get; set; }

        [DispId(4)]
        CDatabaseMonthNames MonthNames { get; set; }

        [DispId(5)]
        CDatabaseCurrencies Currencies { get; set; }

        [DispId(6)]
        CDatabaseQuantities Quantities { get; set; }
    }
}
