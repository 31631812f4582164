/*
 * COM interface naming a quantities table and its key and value columns, with DispIds 1 to 3.
 */
using System.Runtime.InteropServices;

namespace DContextEngine
{
    [Guid("7B23F422-E718-42f0-8361-1D6C86A8B789")]
    public interface _CDatabaseQuantities
    {
        [DispId(1)]
        string Name { get; set; }

        [DispId(2)]
        string ColumnKey { get; set; }

        [DispId(3)]
        string ColumnValue { get; set; }
    }
}
