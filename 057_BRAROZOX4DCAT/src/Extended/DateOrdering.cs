/*
 * Combinable date-part orders; All is zero, so it sets no bit.
 */
using System;

using BRAROZO.X4D.CAT.Internal;
using BRAROZO.X4D.CAT;

namespace BRAROZO.X4D.CAT.Extended
{
	[Flags]
	public enum DateOrdering
	{
		All	= 0,
		YMD	= 1,
		DMY	= 2,
		MDY	= 4,
		YDM	= 8
	}
}
