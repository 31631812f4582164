using System.Collections.Generic;
using System.Reflection;
using System.Threading;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.Services;
using Xunit;

public class BackgroundWorkerTests
{
    // A queued item is cancelled while both workers are taking their held items; the others run in order
    [Fact]
    public void CancelWhileBothWorkersAreBusyRunsTheOthersInOrder()
    {
        var done = new List<int>();
        var gateA = new ManualResetEvent(false);
        var gateB = new ManualResetEvent(false);
        var last = new ManualResetEvent(false);
        object cancelled = null;
        using (var worker = new BackgroundWorker(2))
        {
            object queue = typeof(BackgroundWorker).GetField("_queue", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(worker);
            var caller = new Thread(() =>
            {
                // The queue's lock is held while both workers wake for the held items, so each has passed its wait when the cancel runs.
                lock (queue)
                {
                    worker.QueueUserWorkItem(_ => gateA.WaitOne(), null);
                    worker.QueueUserWorkItem(_ => gateB.WaitOne(), null);
                    Thread.Sleep(300);
                    foreach (var i in new[] { 1, 2, 3, 4 })
                        worker.QueueUserWorkItem(st => { lock (done) done.Add((int)st); if ((int)st == 4) last.Set(); }, i);
                    cancelled = worker.CancelUserWorkItem(2, (refState, state) => Equals(refState, state));
                }
            }) { IsBackground = true };
            caller.Start();
            Assert.True(caller.Join(5000), "CancelUserWorkItem hung");
            gateA.Set();  // one worker runs the rest, the other still holds B
            Assert.True(last.WaitOne(5000));
            gateB.Set();
        }
        Assert.Equal(2, cancelled);
        Assert.Equal(new[] { 1, 3, 4 }, done);
    }
}
