using System;
using System.Runtime.InteropServices;

namespace Zendelor.DraneLioUserControl.DGraphics
{
    /// <summary>
    /// CopyMemory and memset as the Windows kernel and C runtime give them, written in managed
    /// code since those DLLs are absent under Mono.
    /// </summary>
    internal class Win32
    {
        public unsafe static void CopyMemory(void* dest, void* src, int length) { Buffer.MemoryCopy(src, dest, length, length); }

        public unsafe static IntPtr memset(IntPtr dest, int c, int count)
        {
            byte* p = (byte*)dest;
            for (int i = 0; i < count; i++) p[i] = (byte)c;
            return dest;
        }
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
