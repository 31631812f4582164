/*
 * Flags for mouse buttons and modifier keys held during input, each a separate bit so they
 * combine, e.g. vfShift | vfControl = 12.
 */
namespace Zendelor.AddIn.Verify
{
	[global::System.FlagsAttribute()]
	[global::System.Runtime.InteropServices.ComVisibleAttribute(false)]
	public enum EKeyShift
	{
		vfKeyShiftNone = 0,
		/// <summary>
		/// The aliases below reuse the vfShift, vfControl and vfAlt bits and add no new bits.
		/// </summary>
		vfLButton = 1,
		vfRButton = 2,
		vfShift = 4,
		vfControl = 8,
		vfAlt = 16,
		// 035's spellings
		None = vfKeyShiftNone, Control = vfControl, KeyShift_CONTROL = vfControl, KeyShift_SHIFT = vfShift, KEY_SHIFT_UP = vfShift, KEY_SHIFT_DOUBLEBOX = vfAlt,
	}
}
