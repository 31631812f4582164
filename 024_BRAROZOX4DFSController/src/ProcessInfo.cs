using System.Collections.Generic;
using System.Diagnostics;
using System.IO;

namespace BRAROZO.X4D.FSController
{
    public partial class FSController
    {
        /// <summary>The processes of a program; under Mono a managed program runs as "mono", so its command line is searched for the program file.</summary>
        static Process[] GetProcessesByName(string name)
        {
            List<Process> procs = new List<Process>(Process.GetProcessesByName(name));
            foreach (Process p in Process.GetProcesses())
            {
                string cmd = ProcCommandLine(p.Id);
                if (cmd != null && !procs.Exists(x => x.Id == p.Id) && (cmd.Contains("/" + name + ".exe ") || cmd.StartsWith(name + ".exe ")))
                {
                    procs.Add(p);
                }
            }
            return procs.ToArray();
        }

        /// <summary>The command line from /proc where there is no WMI; null where there is neither.</summary>
        static string ProcCommandLine(int id)
        {
            try
            {
                return File.ReadAllText("/proc/" + id + "/cmdline").Replace('\0', ' ');
            }
            catch
            {
                return null;
            }
        }
    }
}
