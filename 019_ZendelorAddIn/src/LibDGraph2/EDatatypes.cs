/*
 * Data types 0 to 9 for LibDGraph2. dgtEmpty is 0 and therefore the default.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.LibDGraph2
{
	[ComVisible(false)]
	public enum EDatatypes
	{
		dgtEmpty = 0,
		dgtInt = 1,
		dgtFloat = 2,
		dgtDouble = 3,
		dgtChar = 4,
		dgtString = 5,
		dgtBool = 6,
		dgtNodeReference = 7,
		dgtBlob = 8,
		dgtDateTime = 9,
	}
}
