/*
 * Empty bitmap type with no members, fields or behavior.
 */
namespace BRAROZO.X4D.PdfLib
{
    internal class SplashBitmap
    {
    }
}
