/*
 * Sheet sides: front 0 and back 1. Every alias, including the undefined and unknown names, equals
 * front, 0.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DRID
{
	[ComVisible(false)]
	public enum ESheetSide
	{
		riFrontSide = 0,
		riBackSide = 1,
		// 035's spellings
		eUndefined = riFrontSide, eSheetSideFront = riFrontSide, Sheet_Front = riFrontSide, eSS_None = riFrontSide, SS_FRONTPAGE = riFrontSide, SIDE_UNKNOWN = riFrontSide,
	}
}
