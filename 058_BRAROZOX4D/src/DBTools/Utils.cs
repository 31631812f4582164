/*
 * Static helpers used by the program. Tracing goes to the Windows debug output through
 * OutputDebugString, prefixed with the module name and a source tag. ReadSwitch and CheckSwitch
 * parse one command-line argument per call and are driven by Program.Switch.ReadSwitches. The UNC
 * helpers split a \\server\share\rest path, ask Netapi32, or the registry share table on Unix, for
 * the share's local folder, and append the rest. The remaining members convert strings, times and
 * paths, list processes by name and compare host names.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.IO;
using System.Runtime.InteropServices;
using System.Diagnostics;
using System.Text;

namespace BRAROZO.X4D.DBTools
{
    public class Utils
    {
        [DllImport("kernel32.dll")]
        static extern void OutputDebugString(string sOutputString);

        static void Prt(string sMsg)
        {
            // The appended newline keeps each message on its own line in a debug output viewer.
            OutputDebugString(sMsg + Environment.NewLine);
        }

        public static void SafeTrace(string source, string message)
        {
            // With no source the message is written bare, which is how Debug uses it. Otherwise
            // SafeTrace("Main", "x") writes "BRAROZOJalnevo DBManager::Main: x".
            if (string.IsNullOrEmpty(source))
                Prt(message);
            else
                Prt(Constants.ModuleName + "::" + source + ": " + message);
        }

        public static void SafeTrace(string source, Exception e)
        {
            // Only the exception's Message is logged, without type or stack trace.
            SafeTrace(source, "got exception: " + e.Message);
        }

        public static void Debug(string message)
        {
            SafeTrace(null, message);
        }

        #region ParseArgs

        public static bool ReadSwitch(string sArg, string sSwitch, ref string sVal)
        {
            // Accepts "-" or "/" as the switch marker, e.g. "-profile:X" or "/profile:X".
            if (!sArg.StartsWith("-") && !sArg.StartsWith("/"))
                return false;

            sArg = sArg.Substring(1);
            // Case-insensitive prefix match, so "-Profile=abc" matches "profile" and yields "abc".
            if (!sArg.StartsWith(sSwitch, StringComparison.OrdinalIgnoreCase))
                return false;

            // Skips the name plus one separator character of any kind, so "-debug:3" and
            // "-debug=3" both give "3". A bare "-name" with nothing after it is not accepted.
            if (sArg.Length <= sSwitch.Length)
                return false;
            sVal = sArg.Substring(sSwitch.Length + 1);
            // A value starting with a quote loses its first and last characters, e.g. "\"C:\\My
            // Dir\"" becomes C:\My Dir.
            if (sVal.StartsWith("\""))
                sVal = sVal.Substring(1, sVal.Length - 2);

            return true;
        }

        public static bool ReadSwitch(string sArg, string sSwitch, ref int iVal)
        {
            string sVal = "";
            if (!ReadSwitch(sArg, sSwitch, ref sVal))
                return false;

            // TryParse writes 0 into iVal when parsing fails, so a bad value such as "-debug:x"
            // leaves the target at 0 and returns false.
            if (int.TryParse(sVal, out iVal))
                return true;

            // Returning false lets the caller go on testing the remaining switch names against the
            // same argument.
            Debug("integer expected for option " + sArg + ", but got '" + sVal + "'");
            return false;
        }

        public static bool CheckSwitch(string sArg, string sSwitch, ref bool bVal)
        {
            if (!sArg.StartsWith("-") && !sArg.StartsWith("/"))
                return false;

            sArg = sArg.Substring(1);

            if (!sArg.Equals(sSwitch, StringComparison.OrdinalIgnoreCase))
                return false;

            // Flags are only ever set to true here; nothing on the command line clears them.
            bVal = true;
            return true;
        }

        #endregion

        #region DateTime

        /// <summary>
        /// Returns true, and moves oLast to now, once at least iSeconds have passed; with iSeconds
        /// at 0 or below it always does. For example, if oLast was 10 seconds ago and iSeconds is
        /// 30, it returns false and leaves oLast alone.
        /// </summary>
        public static bool CheckDelay(ref DateTime oLast, int iSeconds)
        {
            if (iSeconds > 0)
            {
                if (Since(oLast).TotalSeconds < iSeconds)
                    return false;
            }

            oLast = DateTime.Now;
            return true;
        }

        public static TimeSpan Since(DateTime oLast)
        {
            return DateTime.Now-oLast;
        }

        #endregion

        #region NetShareGetPath

        /// <summary>
        /// Values are the status codes NetShareGetInfo returns, so its int result casts directly
        /// into this enum. InvalidUNC is produced only by LocalPathFromUNC.
        /// </summary>
        public enum Error
        {
            Success = 0,
            AccessDenied = 5,
            NotEnoughMemory = 8,
            ServerNotFound = 53,
            InvalidParameter = 87,
            InvalidLevel = 124,
            MoreData = 234,
            BufToSmall = 2123,
            NetNameNotFound = 2310,
            InvalidUNC = 99999,
        }

        /// <summary>
        /// Field order and Unicode string layout mirror the native level-2 share record, because
        /// PtrToStructure copies the fields in sequence.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
        private struct SHARE_INFO_2
        {
            [MarshalAs(UnmanagedType.LPWStr)]
            public string shi2_netname;
            public uint shi2_type;
            [MarshalAs(UnmanagedType.LPWStr)]
            public string shi2_remark;
            public uint shi2_permissions;
            public uint shi2_max_uses;
            public uint shi2_current_uses;
            [MarshalAs(UnmanagedType.LPWStr)]
            public string shi2_path;
            [MarshalAs(UnmanagedType.LPWStr)]
            public string shi2_passwd;
        }

        /// <summary>
        /// Releases the buffer that NetShareGetInfo allocates.
        /// </summary>
        [DllImport("Netapi32", CharSet = CharSet.Auto)]
        static extern int NetApiBufferFree(IntPtr Buffer);

        [DllImport("Netapi32", CharSet = CharSet.Auto)]
        static extern int NetShareGetInfo(
            [MarshalAs(UnmanagedType.LPWStr)] string servername,
            [MarshalAs(UnmanagedType.LPWStr)] string netname,
            int level,
            ref IntPtr bufptr);

        /// <summary>
        /// Success maps to null, so a non-null result means an error; unlisted codes give a generic
        /// text carrying the number.
        /// </summary>
        public static string FormatMessage(Error eErr)
        {
            switch (eErr)
            {
                case Error.Success: return null;
                case Error.AccessDenied: return "The user does not have access to the requested information.";
                case Error.NotEnoughMemory: return "Insufficient memory is available.";
                case Error.ServerNotFound: return "The server does not exist.";
                case Error.InvalidParameter: return "The specified parameter is invalid.";
                case Error.InvalidLevel: return "The value specified for the level parameter is invalid.";
                case Error.MoreData: return "More entries are available. Specify a large enough buffer to receive all entries.";
                case Error.BufToSmall: return "The supplied buffer is too small.";
                case Error.NetNameNotFound: return "The share name does not exist.";
                case Error.InvalidUNC: return "The UNC-Path is not correct.";
                default: return "NetShareGetPath failed: ERROR-" + ((int)eErr).ToString() + ".";
            }
        }

        /// <summary>
        /// sLocal is written only on success; on any error the caller's value is left untouched.
        /// </summary>
        public static Error NetShareGetPath(ref string sLocal, string sServer, string sShare)
        {
            IntPtr ptr = IntPtr.Zero;

            // Netapi32 exists on Windows only. Elsewhere the share is looked up where Windows keeps
            // its share table: HKLM\SYSTEM\CurrentControlSet\Services\LanmanServer\Shares, one
            // multi-string value per share with a "Path=<folder>" line (%VARIABLES% expanded).
            if (Environment.OSVersion.Platform == PlatformID.Unix)
            {
                using (Microsoft.Win32.RegistryKey oKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(@"SYSTEM\CurrentControlSet\Services\LanmanServer\Shares"))
                {
                    // A missing key or value becomes an empty array, so the lookup falls through
                    // to NetNameNotFound.
                    string[] asInfo = (oKey == null ? null : oKey.GetValue(sShare) as string[]) ?? new string[0];
                    foreach (string sInfo in asInfo)
                        if (sInfo.StartsWith("Path=", StringComparison.OrdinalIgnoreCase))
                        {
                            // Substring(5) drops the "Path=" prefix.
                            sLocal = Environment.ExpandEnvironmentVariables(sInfo.Substring(5));
                            return Error.Success;
                        }
                    return Error.NetNameNotFound;
                }
            }

            try
            {
                // Level 2 asks for the share record that includes the local path; a null server
                // name means the local machine.
                Error eRes = (Error)NetShareGetInfo(sServer, sShare, 2, ref ptr);

                // An early return still passes through the finally block below.
                if (eRes != Error.Success)
                    return eRes;

                SHARE_INFO_2 shInfo = (SHARE_INFO_2)Marshal.PtrToStructure(ptr, typeof(SHARE_INFO_2));
                sLocal = shInfo.shi2_path;

                return Error.Success;
            }
            catch
            {
                throw;
            }
            finally
            {
                // Frees the native buffer on every exit path, but only if one was allocated.
                if (ptr != IntPtr.Zero)
                    NetApiBufferFree(ptr);
            }
        }
        #endregion

        #region Path/UNC

        public static bool IsUNC(string sPath)
        {
            // Either slash style counts, e.g. "\\\\srv\\x" and "//srv/x" are both UNC.
            return sPath != null && sPath.Replace("\\", "/").StartsWith("//");
        }

        /// <summary>
        /// Turns "\\srv\data\a\b" into the share's local folder plus "\a\b". A drive path such as
        /// "C:\x" passes through unchanged with sServer null.
        /// </summary>
        public static Error LocalPathFromUNC(out string sLocal, out string sServer, string sUNC)
        {
            sServer = null;
            if (sUNC != null)
                sUNC = sUNC.Replace('/', '\\');
            sLocal = sUNC;

            if (string.IsNullOrEmpty(sLocal))
                return Error.InvalidUNC;

            if (!IsUNC(sUNC))
            {
                // A colon as second character marks a drive-letter path, which is accepted as
                // already local.
                if (sUNC.Length > 1 && sUNC[1] == ':')
                    return Error.Success;

                return Error.InvalidUNC;
            }

            // After dropping the leading "\\", "srv\data\a\b" splits into server "srv" and the
            // remainder "data\a\b".
            sUNC = sUNC.Substring(2);
            int iSlash = sUNC.IndexOf("\\");
            sServer = sUNC.Substring(0, iSlash).Trim();
            sUNC = sUNC.Substring(iSlash + 1);

            iSlash = sUNC.IndexOf("\\");
            // With no further backslash the whole remainder is the share name, e.g. "\\srv\data".
            if (iSlash == -1)
                iSlash = sUNC.Length;

            string sShareName = sUNC.Substring(0, iSlash).Trim();

            // On failure sLocal still holds the normalised input path and the error is returned.
            Error eErr = NetShareGetPath(ref sLocal, sServer, sShareName);
            if (eErr != Error.Success)
                return eErr;

            string s2 = "";
            // Appends what follows the share name, e.g. share path "D:\Data" plus "a\b" gives
            // "D:\Data\a\b". Extra backslashes are trimmed so none are doubled.
            if (iSlash + 1 < sUNC.Length)
            {
                s2 = sUNC.Substring(iSlash + 1).Trim().Trim('\\');
                if (!sLocal.EndsWith("\\"))
                    sLocal += "\\";

                sLocal += s2;
            }

            return Error.Success;
        }

        #endregion

        #region StrOps

        /// <summary>
        /// Null and empty count as equal to each other; otherwise the comparison is ordinal and
        /// ignores case.
        /// </summary>
        public static bool StrEqI(string s0, string s1)
        {
            if (string.IsNullOrEmpty(s0))
                return string.IsNullOrEmpty(s1);

            if (string.IsNullOrEmpty(s1))
                return false;

            return s0.Equals(s1, System.StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Only "1", "true" and "t" (any case) give true; "0", null and anything else, such as
        /// "yes", give false.
        /// </summary>
        public static bool StrToBool(string s)
        {
            if (s == null || s == "0")
                return false;

            if (s == "1" || StrEqI(s, "true") || StrEqI(s, "t"))
                return true;

            return false;
        }

        /// <summary>
        /// Without a colon the whole string is minutes ("90" gives 90); text after a second colon
        /// is ignored ("1:02:30" gives 62). Null or unparsable input gives 0.
        /// </summary>
        public static int TimeToInt(string s)
        {
            // e.g. '72:09' -> 72*60+9=4329
            try
            {
                int iPos = s.IndexOf(":");
                int iHour = 0;
                if (iPos > 0)
                {
                    iHour = int.Parse(s.Substring(0, iPos));
                    s = s.Substring(iPos + 1);
                }
                iPos = s.IndexOf(":");
                if (iPos == -1)
                    iPos = s.Length;

                int iMin = int.Parse(s.Substring(0, iPos));
                return (iHour * 60) + iMin;
            }
            catch
            {
                return 0;
            }
        }

        /// <summary>
        /// Hours are not capped at 24, and both parts are zero-padded to two digits.
        /// </summary>
        public static string IntToTime(int iMinutes)
        {
            // e.g. 4329 -> '72:09'
            return string.Format("{0,2:00}:{1,2:00}", iMinutes / 60, iMinutes % 60);
        }

        /// <summary>
        /// Null gives an empty array rather than null, while UtfToStr maps null back to null.
        /// </summary>
        public static byte[] StrToUtf(string s)
        {
            if (s == null)
                return new byte[] { };

            return Encoding.UTF8.GetBytes(s);
        }

        public static string UtfToStr(byte[] oBuf)
        {
            if (oBuf == null)
                return null;

            return Encoding.UTF8.GetString(oBuf);
        }

        /// <summary>
        /// Null, non-numeric or out-of-range text all return iDefault.
        /// </summary>
        public static int ParseInt(string s, int iDefault)
        {
            int iVal;
            if (!Int32.TryParse(s, out iVal))
                return iDefault;
            return iVal;
        }

        public static long ParseLong(string s, long iDefault)
        {
            long iVal;
            if (!Int64.TryParse(s, out iVal))
                return iDefault;
            return iVal;
        }

        /// <summary>
        /// Makes a path usable inside a Tcl string: slashes become forward, and $, [ and ] are
        /// escaped so Tcl does not substitute them. For example, C:\a[1] becomes C:/a\[1\].
        /// </summary>
        public static string PathToTcl(string s)
        {
            if (s == null)
                return "";

            // Backslashes must be converted before the escapes are added, or the new escape
            // backslashes would be turned into slashes too.
            s = s.Replace("\\", "/");
            s = s.Replace("$", "\\$");
            s = s.Replace("[", "\\[");
            s = s.Replace("]", "\\]");

            return s;
        }

        public static string ToDos(string s)
        {
            if (s == null)
                return null;

            return s.Replace("/", "\\");
        }

        public static string ToPath(string s)
        {
            if (s == null)
                return null;

            return s.Replace("\\", "/");
        }

        #endregion

        #region MiscProcess

        /// <summary>
        /// Matches ProcessName exactly but ignoring case; ProcessName has no ".exe" extension. An
        /// empty name returns an empty array without enumerating.
        /// </summary>
        public static Process[] GetProcessList(string sName)
        {
            List<Process> oAll = new List<Process>();

            if (!string.IsNullOrEmpty(sName))
            {
                Process[] oProcs = Process.GetProcesses();

                foreach (Process oProc in oProcs)
                {
                    string sPName = oProc.ProcessName;

                    if (StrEqI(sPName, sName))
                        oAll.Add(oProc);
                }
            }
            return oAll.ToArray();
        }

        public static string StartFailureMsg(ProcessStartInfo oCmd)
        {
            // Adds the working directory only when one was set.
            string sMsg = "could not start " + oCmd.FileName;

            if (!string.IsNullOrEmpty(oCmd.WorkingDirectory))
                sMsg += " at " + oCmd.WorkingDirectory;

            return sMsg;
        }
        #endregion

        public static string GetFullHostName()
        {
            // Returns the HostName of the DNS entry resolved for "localhost".
            IPHostEntry oHost = Dns.GetHostEntry("localhost");
            return oHost.HostName;
        }

        public static string GetShortHostName()
        {
            return Dns.GetHostName();
        }

        public static bool IsThisMachine(string sServer)
        {
            try
            {
                IPHostEntry oHost = Dns.GetHostEntry(sServer);

                // Compares host names exactly, with case, against the localhost entry; any
                // resolution error means false.
                return oHost != null && oHost.HostName == GetFullHostName();
            }
            catch
            {
                return false;
            }
        }
    }
}
