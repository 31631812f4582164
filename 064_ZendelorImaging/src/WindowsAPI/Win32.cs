using System;

namespace Zendelor.Imaging.WindowsAPI
{
    /// <summary>
    /// Raw memory helpers from the Windows kernel and C runtime; lengths are in bytes and no bounds
    /// are checked.
    /// </summary>
    class Win32
    {
        [System.Runtime.InteropServices.DllImport("KERNEL32.DLL")]
        unsafe public static extern void CopyMemory(void* dest, void* src, int length);
        [System.Runtime.InteropServices.DllImport("msvcrt.dll")]
        public static extern IntPtr memset(IntPtr dest, int c, int count);
    }
}
