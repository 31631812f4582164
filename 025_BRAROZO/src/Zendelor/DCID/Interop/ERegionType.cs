/*
 * Mirrors a COM enumeration of region kinds with implicit values from 0 for ciPage to 12 for
 * ciCheckBoxGroup, and member order fixes those numbers.
 */
using System.Runtime.InteropServices;

namespace Zendelor.DCID.Interop
{
	/// <summary>
	/// Represents the ERegionType enumeration in MIDL.
	/// </summary>
    [TypeIdentifier("581387c4-ec52-11d4-bd86-00105ad9e0ac", "Zendelor.DCID.Interop.ERegionType")]
    public enum ERegionType
    {
        ciPage,
        ciWord,
        ciLine,
        ciBlock,
        ciTableRow,
        ciTable,
        ciSuperTable,
        ciAmount,
        ciDate,
        ciMark,
        ciCustomRegion,
        ciDecimal,
        ciCheckBoxGroup,
    }
}
