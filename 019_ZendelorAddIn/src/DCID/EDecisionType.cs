/*
 * Six decision types numbered 0 to 5, with the same numbers and order as the six members of
 * EFeatureType.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCID
{
	[ComVisible(false)]
	public enum EDecisionType
	{
		ciDecisionNone = 0,
		ciDecisionCombination = 1,
		ciDecisionLayout = 2,
		ciDecisionCommonKey = 3,
		ciDecisionAnchorPoints = 4,
		ciDecisionCustom = 5,
	}
}
