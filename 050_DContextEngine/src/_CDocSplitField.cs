/*
 * COM interface for one document split entry: a target field, integer mode and type, and a
 * LastValue string that can be read and written.
 */
using System.Runtime.InteropServices;
namespace DContextEngine
{
    [Guid("A5BD3B28-E513-4668-A191-A38009A0FBE2")]
    public interface _CDocSplitField
    {
        [DispId(1)]
        string TargetField { get; set; }

        [DispId(2)]
        int DocSplitMode { get; set; }

        [DispId(3)]
        int DocSplitType { get; set; }

        [DispId(4)]
        string LastValue { get; set; }
    }
}
