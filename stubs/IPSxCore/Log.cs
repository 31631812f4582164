// Stands in for the product's missing core IPSxCore: its trace log (System.Diagnostics.Trace; the file named by IPSX_LOG, if set, gets the lines too).
using System;
using System.Diagnostics;
using System.IO;

namespace IPSxCore
{
    public static partial class Log
    {
        private static readonly object Sync = new object();

        private static void Write(string level, string message)
        {
            string line = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") + " " + level + " " + message;
            Trace.WriteLine(line);
            string file = Environment.GetEnvironmentVariable("IPSX_LOG");
            if (string.IsNullOrEmpty(file)) return;
            lock (Sync) File.AppendAllText(file, line + Environment.NewLine);
        }

        private static string Format(string format, object[] args)
        {
            return args == null || args.Length == 0 ? format : string.Format(format, args);
        }

        public static void TraceInformation(string format, params object[] args) { Write("INFO", Format(format, args)); }
        public static void TraceWarning(string format, params object[] args) { Write("WARN", Format(format, args)); }
        public static void TraceError(string format, params object[] args) { Write("ERROR", Format(format, args)); }
        public static void TraceException(Exception ex, string context = null)
        {
            Write("ERROR", (context == null ? "" : context + ": ") + ex);
        }
    }
}
