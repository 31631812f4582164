/*
 * Results of peeking at text, from the default (0) through overwrite and add to cancel (3).
 */
namespace Zendelor.AddIn.Verify
{
	[global::System.Runtime.InteropServices.ComVisibleAttribute(false)]
	public enum EPeekTextReturnValue
	{
		ptRvDefault = 0,
		ptRvOverwrite = 1,
		ptRvAdd = 2,
		ptRvCancel = 3,
	}
}
