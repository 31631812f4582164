/*
 * Tests one bit of a byte: ByteToBit counts position from bit 0, while ByteToPixel counts from bit
 * 7, the leftmost pixel of a 1-bit row.
 */
namespace Zendelor.Imaging.Utils
{
    class HelperFunctions
    {
        internal static bool ByteToBit(byte value, byte position)
        {
            uint mask = (uint)1 << position;
            return ((value & mask) > 0);
        }
        internal static bool ByteToPixel(byte value, byte position)
        {
            // Position 2 gives mask 0x20.
            uint mask = (uint)128 >> position;
            return ((value & mask) > 0);
        }

    }
}
