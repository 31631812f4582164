/*
 * Icon or kind choices for a message box, valued 0 to 4.
 */
namespace Zendelor.AddIn.Verify
{
	[global::System.Runtime.InteropServices.ComVisibleAttribute(false)]
	public enum EMessageBoxOptions
	{
		None,
		Information,
		Warning,
		Error,
		Question,
	}
}
