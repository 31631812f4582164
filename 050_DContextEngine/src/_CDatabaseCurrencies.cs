/*
 * COM interface naming a currencies table and its key, value and ColumnNList columns, with DispIds
 * 1 to 4.
 */
using System.Runtime.InteropServices;
namespace DContextEngine
{
    [Guid("3CB6291D-075F-4433-96FA-6CE78E6C0AD7")]
    public interface _CDatabaseCurrencies
    {
        [DispId(1)]
        string Name { get; set; }

        [DispId(2)]
        string ColumnKey { get; set; }

        [DispId(3)]
        string ColumnValue { get; set; }

        [DispId(4)]
        string ColumnNList { get; set; }
    }
}
