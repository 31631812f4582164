/*
 * Verification modes, valued 0 to 3, with vfDefault as the zero value.
 */
namespace Zendelor.AddIn.Verify
{
	[global::System.Runtime.InteropServices.ComVisibleAttribute(false)]
	public enum EVerifyMode
	{
		vfDefault,
		vfUnitEditingMode,
		vfCustomFullImage,
		vfCustomClipImage,
	}
}
