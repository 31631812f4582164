/*
 * COM interface naming a month names table and its name and month ID columns.
 */
using System.Runtime.InteropServices;
namespace DContextEngine
{
    [Guid("2940CF57-989B-4235-9698-904F3D2A0E45")]
    public interface _CDatabaseMonthNames
    {
        [DispId(1)]
        string Name { get; set; }

        [DispId(2)]
        string ColumnName { get; set; }

        [DispId(3)]
        string ColumnMonthID { get; set; }
    }
}
