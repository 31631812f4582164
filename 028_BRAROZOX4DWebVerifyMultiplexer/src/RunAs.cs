/*
 * Starts a worker executable with redirected standard streams and hands it extra environment
 * values as one base64 argument. The caller gets the process id, the input writer and the output
 * reader, and its callback runs when the process exits.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using System.Web;

namespace BRAROZO.X4D.WebVerify.Multiplexer
{
    /// <summary>
    /// Starts the worker process (Multiplexer.exe) with redirected standard streams. The additional
    /// environment goes to the worker as its first argument, the base64 of a query string, which
    /// the worker's Main puts into its environment. On Mono the exe is started through mono.
    /// </summary>
    internal static class RunAs
    {
        public static void StartProcess(string workingdir, string cmdline, string username, string domainname, string password, bool create_netonly,
            ref uint pid, ref uint hProcess, out StreamWriter stdin, out StreamReader stdout, out StreamReader stderr,
            Action admitObituary, Dictionary<string, string> additionalEnvironment = null)
        {
            // Pairs are URL-encoded and joined with "&". For example, {a: "1 2", b: "x"} gives
            // "a=1+2&b=x". A null dictionary gives an empty string, so the argument is empty too.
            string env = additionalEnvironment == null ? "" : string.Join("&", additionalEnvironment.Select(kv => HttpUtility.UrlEncode(kv.Key) + "=" + HttpUtility.UrlEncode(kv.Value)));
            string arg = Convert.ToBase64String(Encoding.UTF8.GetBytes(env));
            var psi = new ProcessStartInfo();
            // This type exists only under the Mono runtime. There the exe path is quoted and
            // passed to mono, followed by the argument.
            if (Type.GetType("Mono.Runtime") != null)
            {
                psi.FileName = "mono";
                psi.Arguments = "\"" + cmdline + "\" " + arg;
            }
            else
            {
                psi.FileName = cmdline;
                psi.Arguments = arg;
            }
            psi.WorkingDirectory = workingdir;
            psi.UseShellExecute = false;
            psi.CreateNoWindow = true;
            psi.RedirectStandardInput = true;
            psi.RedirectStandardOutput = true;
            psi.RedirectStandardError = true;
            psi.StandardOutputEncoding = Encoding.UTF8;
            // Credentials are set only when create_netonly is false and a user name is given. A
            // null password becomes an empty SecureString.
            if (!create_netonly && !string.IsNullOrEmpty(username))
            {
                psi.UserName = username;
                psi.Domain = domainname;
                var pw = new System.Security.SecureString();
                foreach (char c in password ?? "") pw.AppendChar(c);
                psi.Password = pw;
            }
            // EnableRaisingEvents must be set before Start, or Exited never fires and
            // admitObituary is never called.
            var p = new Process { StartInfo = psi, EnableRaisingEvents = true };
            p.Exited += (s, e) => { if (admitObituary != null) admitObituary(); };
            p.Start();
            // Standard error is read asynchronously and its lines are dropped, which is why the
            // stderr out value is null.
            p.ErrorDataReceived += (s, e) => { };
            p.BeginErrorReadLine();
            pid = (uint)p.Id;
            hProcess = (uint)p.Id;
            stdin = p.StandardInput;
            stdout = p.StandardOutput;
            stderr = null;
        }
    }
}
