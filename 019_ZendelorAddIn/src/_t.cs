/*
 * Sends diagnostic messages, each tagged with a fixed title and a source name, to the Windows
 * debug output through kernel32 OutputDebugString.
 */
using System;
using System.Diagnostics;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn
{
    internal static class _t
    {
        internal const string csTitle = "DVSTAProxyLib";

        [DllImport("kernel32.dll")]
        private static extern void OutputDebugString(string lpOutputString);

        internal static void safeTrace(string source, string message)
        {
            // The message is built as the title, a double colon, the source, a colon and the
            // message text, and it ends with a newline.
            OutputDebugString(csTitle + ":: " + source + ": " + message + System.Environment.NewLine);
        }

        /// <summary>
        /// Calls to this method are removed at compile time unless the calling build defines DEBUG,
        /// whereas safeTrace always writes.
        /// </summary>
        [Conditional("DEBUG")]
        internal static void debugTrace(string source, string message)
        {
            OutputDebugString(csTitle + ":: " + source + ": " + message + System.Environment.NewLine);
        }
    }
}
