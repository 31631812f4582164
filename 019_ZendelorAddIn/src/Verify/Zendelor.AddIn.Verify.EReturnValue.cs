/*
 * How an action proceeds; vfCancel is 0, so an unset value reads as cancel.
 */
namespace Zendelor.AddIn.Verify
{
	[global::System.Runtime.InteropServices.ComVisibleAttribute(false)]
	public enum EReturnValue
	{
		vfCancel,
		vfSilent,
		vfNormal,
		// 035's spellings
		RET_OK = vfNormal, rYes = vfNormal, rCancel = vfCancel,
	}
}
