using System;

namespace Zendelor.Imaging.WindowsAPI
{
    /// <summary>
    /// Raw memory helpers in the manner of the Windows kernel and C runtime (written in managed code,
    /// as those DLLs are absent under Mono); lengths are in bytes and no bounds are checked.
    /// </summary>
    class Win32
    {
        unsafe public static void CopyMemory(void* dest, void* src, int length) { Buffer.MemoryCopy(src, dest, length, length); }
        unsafe public static IntPtr memset(IntPtr dest, int c, int count)
        {
            byte* p = (byte*)dest;
            for (int i = 0; i < count; i++) p[i] = (byte)c;
            return dest;
        }
    }
}
