/*
 * Writes trace lines to the Windows debugger output through kernel32's OutputDebugString,
 * formatted as "DVSTAHostItems:: source: message" plus a newline.
 */
using System;
using System.Diagnostics;
using System.Runtime.InteropServices;
namespace Zendelor.AddIn
{
    internal static class _t
    {
        internal const String csTitle = "DVSTAHostItems";

        [DllImport("kernel32.dll", EntryPoint = "OutputDebugString")]
        private static extern void OutputDebugString(String lpOutputString);
        
        internal static void safeTrace(string source, string message)
        {
            OutputDebugString(String.Concat(csTitle, ":: ", 
                                source, ": ", message, 
                                        System.Environment.NewLine));
        }

        /// <summary>
        /// Calls to debugTrace, with their argument evaluation, are dropped unless DEBUG is defined
        /// where they are called; safeTrace always writes.
        /// </summary>
        [Conditional("DEBUG")]
        internal static void debugTrace(string source, string message)       
        {
            OutputDebugString(String.Concat(csTitle, ":: ", 
                                source, ": ", message, 
                                        System.Environment.NewLine));
        }
        
    }
}
