/*
 * Sheet sides: front 0, back 1, both 2. DRID.ESheetSide has no both-sides value.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCore
{
	[ComVisible(false)]
	public enum ESheetSide
	{
		crSheetFront = 0,
		crSheetBack = 1,
		crBothSides = 2,
	}
}
