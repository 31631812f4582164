/*
 * Key codes for keyboard events, hidden from COM like every enum here, with values that match the
 * Windows virtual-key codes.
 */
namespace Zendelor.AddIn.Verify
{
	[global::System.Runtime.InteropServices.ComVisibleAttribute(false)]
	public enum EKeyCode
	{
		/// <summary>
		/// The alias None also holds 0, which is this enum's default value.
		/// </summary>
		vfKeyNone = 0,
		vfKeyBACK = 8,
		vfKeyTAB = 9,
		vfKeyCLEAR = 12,
		vfKeyRETURN = 13,
		vfKeySPACE = 32,
		/// <summary>
		/// PRIOR and NEXT are the virtual-key names for Page Up and Page Down.
		/// </summary>
		vfKeyPRIOR = 33,
		vfKeyNEXT = 34,
		vfKeyEND = 35,
		vfKeyHOME = 36,
		vfKeyLEFT = 37,
		vfKeyUP = 38,
		vfKeyRIGHT = 39,
		vfKeyDOWN = 40,
		vfKeyINSERT = 45,
		vfKeyDELETE = 46,
		/// <summary>
		/// The keypad digits run 96 to 105, so digit n is 96 + n; for example, NUMPAD7 is 103.
		/// </summary>
		vfKeyNUMPAD0 = 96,
		vfKeyNUMPAD1 = 97,
		vfKeyNUMPAD2 = 98,
		vfKeyNUMPAD3 = 99,
		vfKeyNUMPAD4 = 100,
		vfKeyNUMPAD5 = 101,
		vfKeyNUMPAD6 = 102,
		vfKeyNUMPAD7 = 103,
		vfKeyNUMPAD8 = 104,
		vfKeyNUMPAD9 = 105,
		/// <summary>
		/// The function keys run 112 to 135, so Fn is 111 + n; for example, F12 is 111 + 12 = 123.
		/// </summary>
		vfKeyF1 = 112,
		vfKeyF2 = 113,
		vfKeyF3 = 114,
		vfKeyF4 = 115,
		vfKeyF5 = 116,
		vfKeyF6 = 117,
		vfKeyF7 = 118,
		vfKeyF8 = 119,
		vfKeyF9 = 120,
		vfKeyF10 = 121,
		vfKeyF11 = 122,
		vfKeyF12 = 123,
		vfKeyF13 = 124,
		vfKeyF14 = 125,
		vfKeyF15 = 126,
		vfKeyF16 = 127,
		vfKeyF17 = 128,
		vfKeyF18 = 129,
		vfKeyF19 = 130,
		vfKeyF20 = 131,
		vfKeyF21 = 132,
		vfKeyF22 = 133,
		vfKeyF23 = 134,
		vfKeyF24 = 135,
		/// <summary>
		/// The top-row digits are declared after the function keys but hold lower values, 48 to 57,
		/// which equal the ASCII codes of '0' to '9'; declaration order does not follow value
		/// order.
		/// </summary>
		vfKey0 = 48,
		vfKey1 = 49,
		vfKey2 = 50,
		vfKey3 = 51,
		vfKey4 = 52,
		vfKey5 = 53,
		vfKey6 = 54,
		vfKey7 = 55,
		vfKey8 = 56,
		vfKey9 = 57,
		/// <summary>
		/// The letters run 65 to 90, the uppercase ASCII codes, so (char)vfKeyQ is 'Q'.
		/// </summary>
		vfKeyA = 65,
		vfKeyB = 66,
		vfKeyC = 67,
		vfKeyD = 68,
		vfKeyE = 69,
		vfKeyF = 70,
		vfKeyG = 71,
		vfKeyH = 72,
		vfKeyI = 73,
		vfKeyJ = 74,
		vfKeyK = 75,
		vfKeyL = 76,
		vfKeyM = 77,
		vfKeyN = 78,
		vfKeyO = 79,
		vfKeyP = 80,
		vfKeyQ = 81,
		vfKeyR = 82,
		vfKeyS = 83,
		vfKeyT = 84,
		vfKeyU = 85,
		vfKeyV = 86,
		vfKeyW = 87,
		vfKeyX = 88,
		vfKeyY = 89,
		vfKeyZ = 90,
		// 035's spellings
		None = vfKeyNone,
	}
}
