/*
 * Ways to scale or place an image view, from none and full through fits to the four corners.
 */
namespace Zendelor.AddIn.Verify
{
	[global::System.Runtime.InteropServices.ComVisibleAttribute(false)]
	public enum EScaleMode
	{
		vfNONE,
		vfFULL,
		vfHORFIT,
		vfVERFIT,
		vfGROUP,
		vfFIELD,
		vfCUTOUT,
		vfTOPLEFT,
		vfTOPRIGHT,
		vfBOTTOMLEFT,
		vfBOTTOMRIGHT,
	}
}
