using System;
using System.Runtime.InteropServices;

namespace BRAROZO.X4D.PdfLib
{
    // C run-time entry used by Statics.Compare (Mono maps msvcrt to libc).
    internal static class NativeMethods
    {
        [DllImport("msvcrt.dll", CallingConvention = CallingConvention.Cdecl)]
        internal static extern int memcmp(IntPtr b1, IntPtr b2, long count);
    }
}
