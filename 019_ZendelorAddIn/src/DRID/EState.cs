using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DRID
{
	[ComVisible(false)]
	public enum EState
	{
		/// <summary>
		/// Result states in ascending order from none to approved.
		/// </summary>
		riNone = 0,
		riExtracted = 1,
		riValidated = 2,
		riChecked = 3,
		riApprovedByUser = 4,
		riApproved = 5,
	}
}
