using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DRID
{
	[ComVisible(false)]
	public enum ERegionType
	{
		/// <summary>
		/// Result region levels from document down to table.
		/// </summary>
		riDocument = 0,
		riPage = 1,
		riField = 2,
		riBlock = 3,
		riTable = 4,
	}
}
