using System;
using System.Diagnostics;
using System.Runtime.InteropServices;


namespace Zendelor.AddIn.AddInManager
{
    /// <summary>
    /// Intern namespace
    /// </summary>
    internal static class _t
    {
        /// <summary>
        /// The title of the application for trace editor
        /// </summary>
        internal const string csTitle = "DVSTAEventHandling";

        /// <summary>
        /// Send a string to system's debug trace.
        /// </summary>
        /// <param name="lpOutputString"></param>
        [DllImport("kernel32.dll")]
        private static extern void OutputDebugString(String lpOutputString);

        /// <summary>
        /// Called to send a string to the system's debug trace.
        /// </summary>
        /// <param name="source">The name of the class that produces this message.</param>
        /// <param name="message">The message string to appear in the system's debug trace.</param>
        internal static void safeTrace(String source, String message)
        {
            // Calls OutputDebugString directly, so it also runs in release builds. The output
            // shows up in a debugger or a debug-output viewer, not in Trace listeners.
            OutputDebugString(csTitle + ":: " + source + ": " + message + Environment.NewLine);
        }

        /// <summary>
        /// Called to send a string to the system's debug trace.
        /// Only used when compiled in debug, not when compiled in release.
        /// </summary>
        /// <param name="source">The name of the class that produces this message.</param>
        /// <param name="message">The message string to appear in the system's debug trace.</param>
        [Conditional("DEBUG")]
        internal static void debugTrace(String source, String message)
        {
            // Calls to this method are dropped at compile time unless DEBUG is defined, and so are
            // their argument expressions.
            OutputDebugString(csTitle + ":: " + source + ": " + message + Environment.NewLine);
        }
    }
}
