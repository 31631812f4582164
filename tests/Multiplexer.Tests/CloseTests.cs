/*
 * Puts two real worker objects into the multiplexer's private process table through reflection,
 * calls Close, and checks that both operating-system processes end within ten seconds. Each worker
 * removes itself from the table when its Exited event fires.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Reflection;
using Xunit;

// Close at shutdown: every connected worker is killed.
public class CloseTests
{
    [Fact] // two workers registered as Connect registers them; a killed worker leaves the table on Exited
    public void CloseKillsEveryConnectedWorker()
    {
        var m = new BRAROZO.X4D.WebVerify.Multiplexer.Multiplexer();
        Type mt = m.GetType(), ipt = mt.GetNestedType("InnerProcess", BindingFlags.NonPublic);
        var processes = (IDictionary)mt.GetField("_processes", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(m);
        var pids = new int[2];
        for (int i = 0; i < 2; i++)
        {
            // An InnerProcess is built from the multiplexer and a host name, and Start gets two
            // null arguments. Its Id is the operating-system process id, which is kept for the
            // check after Close.
            object worker = Activator.CreateInstance(ipt, m, "localhost");
            ipt.GetMethod("Start").Invoke(worker, new object[] { null, null });
            pids[i] = (int)ipt.GetProperty("Id").GetValue(worker);
            // Keys 1000001 and 1000002 are arbitrary table ids. The lambda captures the
            // per-iteration id, so each handler removes only its own entry.
            int id = 1000001 + i;
            processes[id] = worker;
            EventHandler<EventArgs> exited = (s, e) => processes.Remove(id);
            var ev = ipt.GetEvent("Exited");
            ev.AddEventHandler(worker, Delegate.CreateDelegate(ev.EventHandlerType, exited.Target, exited.Method));
        }

        m.Close();

        foreach (int pid in pids)
        {
            Process p = null;
            // GetProcessById throws ArgumentException once the process is gone, which leaves p
            // null and counts as ended.
            try { p = Process.GetProcessById(pid); } catch (ArgumentException) { }
            Assert.True(p == null || p.WaitForExit(10000), "worker " + pid + " still runs");
        }
    }
}
