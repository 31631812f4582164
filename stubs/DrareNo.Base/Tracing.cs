// Stands in for the connector framework (DrareNo): the host's trace switch the IPSx connector plug-in (065) turns on and off
// (written by i20 beside i19's files): a listener writing <folder>/<file> while tracing is on.
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;

namespace DrareNo
{
    public static partial class Logger
    {
        private static readonly Dictionary<string, TraceListener> Listeners = new Dictionary<string, TraceListener>();

        public static void StartTracing(string application, SourceLevels levels, string folder, string file, string name, int level)
        {
            Directory.CreateDirectory(folder);
            StopTracing(application);
            var l = new TextWriterTraceListener(Path.Combine(folder, file), name);
            Listeners[application ?? ""] = l;
            Trace.Listeners.Add(l);
        }

        public static void StopTracing(string application)
        {
            TraceListener l;
            if (!Listeners.TryGetValue(application ?? "", out l)) return;
            Trace.Listeners.Remove(l);
            l.Flush(); l.Close();
            Listeners.Remove(application ?? "");
        }
    }
}
