using System;
using System.Runtime.InteropServices;

namespace Zendelor.DraneLioUserControl.DGraphics
{
    internal class Win32
    {
        [DllImport("KERNEL32.DLL")]
        public unsafe static extern void CopyMemory(void* dest, void* src, int length);

        [DllImport("msvcrt.dll")]
        public static extern IntPtr memset(IntPtr dest, int c, int count);
    }

    internal class HelperFunctions
    {
        /// <summary>
        /// Bit 0 is the least significant: value 0x01 at position 0 is true.
        /// </summary>
        internal static bool ByteToBit(byte value, byte position)
        {
            int bPos = 1 << position;
            return ((value & bPos) > 0);
        }

        /// <summary>
        /// Position 0 is the most significant bit, the order of 1-bit pixels in a byte: value 0x80
        /// at position 0 is true.
        /// </summary>
        internal static bool ByteToPixel(byte value, byte position)
        {
            int bPos = 128 >> position;
            return ((value & bPos) > 0);
        }
    }
}
