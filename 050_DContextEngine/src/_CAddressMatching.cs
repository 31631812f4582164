/*
 * COM interface for address matching settings. It holds a read field name, output and source
 * tables, and column names for company, street, city, zip code and ID. It also holds two modes
 * typed through aliases.
 */
using System.Runtime.InteropServices;
using TAPIType = System.Int32;
using TAddressMatchMode = System.Int32;

namespace DContextEngine
{
    [Guid("5CE85CAA-0F0D-4d6a-8E38-0F1A36FE48B3")]
    public interface _CAddressMatching
    {
        [DispId(1)]
        string ReadFieldName { get; set; }

        [DispId(2)]
        string AddressMatchOutputTable { get; set; }

        [DispId(3)]
        string AddressMatchTable { get; set; }

        [DispId(4)]
        string AddressMatchCompany { get; set; }

        [DispId(5)]
        string AddressMatchStreet { get; set; }

        [DispId(6)]
        string AddressMatchCity { get; set; }

        [DispId(7)]
        string AddressMatchZipCode { get; set; }

        [DispId(8)]
        string AddressMatchID { get; set; }

        /// <summary>
        /// TAddressMatchMode and TAPIType are both aliases for Int32, so COM clients see these two
        /// modes as plain integers.
        /// </summary>
        [DispId(9)]
        TAddressMatchMode AddressMatchMode { get; set; }

        [DispId(10)]
        TAPIType AddressMatchSearchMode { get; set; }
    }
}
