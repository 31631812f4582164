/*
 * COM interface naming a tax table, its country code column and four numbered tax columns, Tax1 to
 * Tax4, at DispIds 3 to 6.
 */
using System.Runtime.InteropServices;
namespace DContextEngine
{
    [Guid("3648057A-0297-4f59-8453-59D58E7D11F7")]
    public interface _CDatabaseTax
    {
        [DispId(1)]
        string Name { get; set; }

        [DispId(2)]
        string ColumnCountryCode { get; set; }
        
        [DispId(3)]
        string ColumnTax1 { get; set; }
        
        [DispId(4)]
        string ColumnTax2 { get; set; }
        
        [DispId(5)]
        string ColumnTax3 { get; set; }
        
        [DispId(6)]
        string ColumnTax4 { get; set; }
    }
}
