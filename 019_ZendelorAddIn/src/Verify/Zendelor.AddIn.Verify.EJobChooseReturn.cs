/*
 * Two explicit job-choice results, 3 and 4; no member is 0, the default value.
 */
namespace Zendelor.AddIn.Verify
{
	[global::System.Runtime.InteropServices.ComVisibleAttribute(false)]
	public enum EJobChooseReturn
	{
		vfShowJobList = 3,
		vfLoadNextJob = 4,
	}
}
