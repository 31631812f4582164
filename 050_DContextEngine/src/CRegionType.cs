/*
 * Internal enum naming region value kinds, such as database lookups, amounts and dates.
 */
namespace DContextEngine
{
    internal enum CRegionType
    {
        Formatted = 0,
        DBLookup = 1,
        SF2 = 2,
        SFLookupByRE = 3,
        Amount = 4,
        Date = 5,
        Quantity = 6,
        Percentrate = 7,
        SF2Number = 8,
        SF2Date = 9
    }
}
