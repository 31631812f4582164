/*
 * Empty color mode type with no members or behavior.
 */
namespace BRAROZO.X4D.PdfLib
{
	internal class SplashColorMode
    {
	}
}
