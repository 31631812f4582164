/*
 * Names the reasons a job choice is made, valued 0 through 5 in declaration order.
 */
namespace Zendelor.AddIn.Verify
{
	[global::System.Runtime.InteropServices.ComVisibleAttribute(false)]
	public enum EJobChooseReason
	{
		menuGetNextJob,
		menuShowJobList,
		afterCommitJob,
		afterCancelJob,
		afterStart,
		refreshJobList,
	}
}
