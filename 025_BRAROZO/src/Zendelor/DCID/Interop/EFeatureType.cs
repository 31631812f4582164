/*
 * Mirrors a COM enumeration with implicit values from 0 for ciFeaturesNone to 5 for
 * ciFeaturesDecisionCustom, so reordering members would change the numbers exchanged with COM.
 */
using System.Runtime.InteropServices;

namespace Zendelor.DCID.Interop
{
	/// <summary>
	/// Represents the EFeatureType enumeration in MIDL.
	/// </summary>
    [TypeIdentifier("581387c4-ec52-11d4-bd86-00105ad9e0ac", "Zendelor.DCID.Interop.EFeatureType")]
    public enum EFeatureType
    {
        ciFeaturesNone,
        ciFeaturesCombination,
        ciFeaturesLayout,
        ciFeaturesCommonKey,
        ciFeaturesAnchorPoints,
        ciFeaturesDecisionCustom,
    }
}
