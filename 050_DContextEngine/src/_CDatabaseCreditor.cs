/*
 * COM interface that names a creditor table and the columns holding its ID, country code, bank
 * number, account number, IBAN, sales tax ID, tax ID and company code. Its DispIds run from 1 to 9
 * in declaration order.
 */
using System.Runtime.InteropServices;

namespace DContextEngine
{
    [Guid("1F51D09E-050F-46cf-802A-EDC79139F5A3")]
    public interface _CDatabaseCreditor
    {
        [DispId(1)]
        string Name { get; set; }

        [DispId(2)]
        string ColumnId { get; set; }

        [DispId(3)]
        string ColumnCountryCode { get; set; }
        
        [DispId(4)]
        string ColumnBankNumber { get; set; }
        
        [DispId(5)]
        string ColumnAccountNumber { get; set; }
        
        [DispId(6)]
        string ColumnIBAN { get; set; }

        [DispId(7)]
        string ColumnSalesTaxId { get; set; }

        [DispId(8)]
        string ColumnTaxId { get; set; }

        [DispId(9)]
        string ColumnCompanyCode { get; set; }
    }
}
