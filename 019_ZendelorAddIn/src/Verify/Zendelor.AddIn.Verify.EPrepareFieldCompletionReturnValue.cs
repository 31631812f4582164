/*
 * Result of preparing field completion: 0 keeps the default, 1 cancels.
 */
namespace Zendelor.AddIn.Verify
{
	[global::System.Runtime.InteropServices.ComVisibleAttribute(false)]
	public enum EPrepareFieldCompletionReturnValue
	{
		vfFcRvDefault = 0,
		vfFcRvCancel = 1,
	}
}
