/*
 * Writes timestamped, severity-tagged lines to a per-run text log file and mirrors each line to
 * the .NET trace output. The single instance is created lazily. It picks its folder from a
 * registry value or the common application data folder, prunes old logs, then finds a free
 * numbered file name before anything is written. Every Log call goes through _Log, which formats
 * the message, traces it with the calling method's name, and appends it under a lock, opening the
 * writer on first use. Timing objects report elapsed milliseconds through the same _Log path when
 * stopped or disposed.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Runtime.CompilerServices;
using Microsoft.Win32;


namespace BRAROZO.X4D.WebVerify.Core.Controller
{
    // LOGGER =================================================

    /// <summary>
    /// Logger logs WV debug messages.
    /// </summary>
    public class Logger : IDisposable
    {
        /// <summary>
        /// The numeric values matter: _Log compares them against CurrentLoggingSeverity and uses
        /// each value as the number of plus signs in the severity column.
        /// </summary>
        public enum Severity { DEBUG = 1, INFO = 2, PROBLEM = 3 }

        /// <summary>
        /// Opened lazily by _Log on the first write and flushed after each line; reset to null on
        /// an open failure or in Dispose, so a later write reopens the same file for appending.
        /// </summary>
        private StreamWriter writer = null;
        private string logfile;
        #region singleton

        private static Logger _inst = null;

        /// <summary>
        /// Fixed at the lowest level, so the filter in _Log lets every message through.
        /// </summary>
        public Severity CurrentLoggingSeverity { get { return Severity.DEBUG; } }
        public string LogFilePath { get { return logfile; } }
        private string _logRootDir;
        public string LogRootDirectory { get { return _logRootDir; } }


        /// <summary>
        /// Initializes a new instance of the Logger class.
        /// </summary>
        private Logger()
        {
            // Fallback folder under the common application data directory, used when no registry
            // lookup yields an existing directory.
            string outpath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "BRAROZOJalnevo", "WebVerify") + Path.DirectorySeparatorChar;

            // Get log-path from Registry

            try
            {
                // Any failure here, such as a missing key or value, is swallowed and leaves
                // _logRootDir null, which triggers the second lookup below.
                _logRootDir = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Zendelor\\Jalnevo\\DCore").GetValue("DefaultLogDir").ToString();
                var dir1 = _logRootDir;
                if (Directory.Exists(dir1))
                    outpath = Path.Combine(dir1, "WebVerify") + Path.DirectorySeparatorChar;
            }
            catch (Exception)
            {
            }

            // The alternate registry view is tried only when the first read produced nothing; a
            // value that was read but names a missing folder skips this lookup and keeps the
            // fallback path.
            if (_logRootDir == null)
            {
                try
                {
                    _logRootDir = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Wow6432Node\\Zendelor\\Jalnevo\\DCore").GetValue("DefaultLogDir").ToString();
                    var dir2 = _logRootDir;

                    if (Directory.Exists(dir2))
                        outpath = Path.Combine(dir2, "WebVerify") + Path.DirectorySeparatorChar;
                }
                catch (Exception)
                {
                }
            }

            // Creates the folder if needed; the cleanup and the file search below both rely on it
            // existing.
            Directory.CreateDirectory(outpath);

            // Remove all logs (from Webify) except the last 200
            try
            {
                // Names carry a sortable timestamp, so an ordinal sort followed by a reverse puts
                // the newest first, and everything from index 200 on is deleted. This runs before
                // this run's file exists, so up to 201 logs remain afterwards.
                var files_by_time = new List<String>(Directory.GetFiles(outpath, "log.*", SearchOption.TopDirectoryOnly));
                files_by_time.Sort();
                files_by_time.Reverse();
                for (int ii = 200; ii < files_by_time.Count; ii++)
                    File.Delete(files_by_time[ii]);
            }
            catch (Exception ) { }

            // Builds the name prefix; the loop below appends a three-digit counter, so fileNumber
            // 7 gives "...-007.txt".
            outpath += @"log." + DateTime.Now.ToString("yyyy-MM-ddTHH.mm.ss-");
            int fileNumber = 0;

            bool retry;
            // If opening or writing fails, the writer is dropped; the loop searches again for
            // the next free file name only if the file was created, else it stops.
            do
            {
                // Advances fileNumber past every existing file and leaves logfile set to the first
                // free name.
                for (; File.Exists(logfile = outpath + string.Format("{0:000}", fileNumber) + ".txt"); fileNumber++)
                    ;

                try
                {
                    // This first Log call is what creates and opens the file through _Log. The
                    // next line writes a build time derived from the assembly version: days from a
                    // base date in Build, and two-second steps in Revision.
                    this.Log("Starting log", Severity.INFO);

                    // include WV.exe's build date (YYYYMMDDD.HH:MM:SS) in the log
                    this.Log("Compiled: " + new DateTime(2000, 1, 1).AddDays(Assembly.GetExecutingAssembly().GetName().Version.Build).AddHours(1).AddSeconds(Assembly.GetExecutingAssembly().GetName().Version.Revision * 2).ToString(), Severity.INFO);
                    retry = false;
                }
                catch (Exception)
                {
                    writer = null;
                    // If the file was created before the failure, it now exists, so the next pass
                    // skips it and tries the following number; otherwise the loop ends.
                    retry = File.Exists(logfile);
                }
            }
            while (retry);
        }

        public static Logger Instance
        {
            get
            {
                // Created on first access, which is when the folder choice, cleanup and file
                // naming all happen.
                if (_inst == null)
                    _inst = new Logger();
                return _inst;
            }
        }

        #endregion // singleton

        public void LogDebug(string msg, params object[] sargs) { Log(msg, Severity.DEBUG, sargs); }
        public void LogInfo(string msg, params object[] sargs) { Log(msg, Severity.INFO, sargs); }
        public void LogProblem(string msg, params object[] sargs) { Log(msg, Severity.PROBLEM, sargs); }
        /// <summary>
        /// Logs the exception and then each inner exception in turn. The first heading includes aux
        /// in parentheses when given, later headings are prefixed " caused by:", and each
        /// stack-trace line follows on its own indented line.
        /// </summary>
        public void LogException(Exception e, string aux = "")
        {
            var ee = e;
            bool first = true;
            while (ee != null)
            {
                LogProblem((first ? "Exception thrown" + (string.IsNullOrEmpty(aux) ? "" : "(" + aux + ")") + ": " : " caused by:") + ee.GetType().Name + ": " + ee.Message);
                first = false;
                if (ee.StackTrace != null)
                    foreach (var line in ee.StackTrace.Split('\n'))
                        LogProblem("   " + line.Trim());
                // Stops at an exception that lists itself as its own inner exception, which would
                // otherwise loop forever.
                if (ee != ee.InnerException)
                    ee = ee.InnerException;
                else
                    ee = null;
            }
        }

        public void Log(string msg, Severity s, params object[] sargs)
        {
            _Log(msg, s, null, sargs);
        }

        /// <summary>
        /// A non-null _severitystring replaces the computed severity column; the timer passes "
        /// T".
        /// </summary>
        private void _Log(string msg, Severity s, string _severitystring, params object[] sargs)
        {
            if (s >= CurrentLoggingSeverity)
            {
                // Formatting errors, such as braces in a message with no arguments, are swallowed
                // and the raw text is logged instead.
                try { msg = string.Format(msg, sargs); }
                catch (Exception) { }

                Log2WinDebug(msg);

                string severity = _severitystring;
                if (_severitystring == null)
                {
                    // Pads the column to three characters: DEBUG (1) gives "+  ", INFO (2) gives
                    // "++ " and PROBLEM (3) gives "+++".
                    for (int kk = 0; kk < (int)(s); kk++)
                        severity += "+";
                    for (int kk = (int)(s); kk < 3; kk++)
                        severity += " ";
                }

                // Things will get out of order in these loggings...
                lock (this)
                {
                    // The lock serializes the lazy open, the write and the flush across threads
                    // sharing the instance.
                    if (writer == null)
                        writer = new StreamWriter(logfile, true);

                    writer.WriteLine(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
                      + " " + severity + " | "
                      + msg);
                    // Flushing each line keeps the file complete even if the process ends without
                    // Dispose.
                    writer.Flush();
                }
            }
        }

        /// <summary>
        /// Log info to be seen in Windows Debug mode (F5 Visual Studio);
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        private void Log2WinDebug(string msg)
        {
            var st = new System.Diagnostics.StackTrace();
            System.Reflection.MethodBase mi = null;
            // Walks up from frame 1 to the first method not declared by Logger, so the trace names
            // the outside caller rather than Log, LogInfo or _Log.
            for (int i = 1; mi == null || mi.DeclaringType == typeof(Logger); i++)
                mi = st.GetFrame(i).GetMethod();

            var m = "Webify::" + mi.DeclaringType.Name + "." + mi.Name + ": " + msg;
            System.Diagnostics.Trace.WriteLine(m);
        }

        /// <summary>
        /// Fixes a string to 20 characters: shorter ones are right-padded with spaces, and longer
        /// ones keep their last 20 characters.
        /// </summary>
        private string truncpad(string p)
        {
            if (p.Length <= 20)
                return p.PadRight(20);
            else
                return p.Substring(p.Length - 20);
        }

        public void Dispose() {
          // Takes the writer out of the field before closing it; a Log call afterwards opens a new
          // writer on the same file.
          var openWriter = writer;
          writer = null;
          if (openWriter != null)
              openWriter.Close();
        }

        public interface TimeMeasurement : IDisposable { void Stop(); }

        /// <summary>
        /// Records the start time at construction. Dispose simply calls Stop, so each Stop or
        /// Dispose writes another INFO line with the time elapsed since construction.
        /// </summary>
        private class TimeMeasurementImpl : TimeMeasurement
        {
            private DateTime _t;
            private string _desc;
            private bool _printCaller;

            public TimeMeasurementImpl(string desc = null, bool printCaller = true)
            {
                this._t = DateTime.Now;
                this._desc = desc;
                this._printCaller = printCaller;
            }
            public void Stop()
            {
                var tnow = DateTime.Now;
                // Frame 1 of a fresh stack trace is the method that invoked Stop, named here as
                // Type.Method.
                var caller = new System.Diagnostics.StackTrace().GetFrame(1).GetMethod().DeclaringType.Name + "." + new System.Diagnostics.StackTrace().GetFrame(1).GetMethod().Name;
                // The label is padded to 65 characters so the millisecond values line up in the
                // log.
                Logger.Instance._Log(((_printCaller ? caller : "") + (string.IsNullOrEmpty(_desc) ? "" : "; " + _desc) + ": ").PadRight(65) + (tnow - _t).TotalMilliseconds + "ms", Logger.Severity.INFO, "  T");
            }
            public void Dispose() { Stop(); }
        }

        public TimeMeasurement StartTimeMeasurement(string desc = null, bool printCaller = true)
        {
            return new TimeMeasurementImpl(desc, printCaller);
        }
    }
}
