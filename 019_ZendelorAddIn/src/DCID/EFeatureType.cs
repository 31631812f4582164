/*
 * Feature types 0 to 5 that pair by number with EDecisionType. A cast lands on the same-named
 * member, as 3 goes from ciFeaturesCommonKey to ciDecisionCommonKey.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCID
{
	[ComVisible(false)]
	public enum EFeatureType
	{
		ciFeaturesNone = 0,
		ciFeaturesCombination = 1,
		ciFeaturesLayout = 2,
		ciFeaturesCommonKey = 3,
		ciFeaturesAnchorPoints = 4,
		ciFeaturesDecisionCustom = 5,
	}
}
