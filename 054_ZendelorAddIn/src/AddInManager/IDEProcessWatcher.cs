/*
 * Shows a progress dialog on a background thread while one given process runs, for at most a given
 * number of seconds. StartWatching stores the process, start time and limit in static fields and
 * starts the thread. The thread's loop finally clears m_ProcessInfo, which is what
 * WatchedProcessFinished reports and what allows the next StartWatching call.
 */
using System;
using System.Threading;
using System.Diagnostics;

namespace Zendelor.AddIn.AddInManager
{
    internal static class IDEProcessWatcher
    {
        static Process m_ProcessInfo;
        static DateTime m_StartTime;
        static int m_MaxWatchTime;
        static Thread m_ProgressThread;
        static WaitIDEClosingForm m_WaitForm;

        static IDEProcessWatcher()
        {
            m_ProcessInfo = null;
        }

        public static bool WatchedProcessFinished { get { return m_ProcessInfo == null; } }


        public static void StartWatching(Process ProcessInfo, int MaxWatchTime)
        {
            // A call before the previous watch has ended throws, because all state is static and
            // shared.
            if (m_ProcessInfo != null)
                throw new Exception("Only one VSTA IDE process can be watched");

            m_ProcessInfo = ProcessInfo;
            m_StartTime = DateTime.Now;
            m_MaxWatchTime = MaxWatchTime;
            m_ProgressThread = new Thread(new ThreadStart(ProgressFunction));
            // A background thread does not keep the application running.
            m_ProgressThread.IsBackground = true;
            m_ProgressThread.Start();
        }


        /// <summary>
        /// The form is created on this thread, which runs no message loop of its own, so the
        /// DoEvents calls pump its messages. The bar rises by 1 every 50 ms and wraps from 100 to
        /// 0, roughly 5 seconds per cycle.
        /// </summary>
        static void ProgressFunction()
        {
            m_WaitForm = new WaitIDEClosingForm();
            m_WaitForm.Show();
            // MaxWatchTime is in seconds: 120 becomes TimeSpan(0,0,120), two minutes, and the loop
            // ends sooner if the process exits.
            while (m_ProcessInfo.HasExited == false && (DateTime.Now-m_StartTime) < new TimeSpan(0,0,m_MaxWatchTime))
            {
                if (m_WaitForm.ProgressBar.Value < 100)
                    m_WaitForm.ProgressBar.Value++;
                else
                    m_WaitForm.ProgressBar.Value = 0;
                System.Windows.Forms.Application.DoEvents();
                System.Windows.Forms.Application.DoEvents();
                System.Windows.Forms.Application.DoEvents();
                Thread.Sleep(50);
            }

            if (m_ProcessInfo.HasExited)
            {
                TimeSpan waitTime = DateTime.Now - m_StartTime;
            }

            m_WaitForm.Close();
            System.Windows.Forms.Application.DoEvents();
            System.Windows.Forms.Application.DoEvents();
            System.Windows.Forms.Application.DoEvents();
            // Cleared only after the form closes, and also after a timeout with the process still
            // running, so WatchedProcessFinished then reports true either way.
            m_ProcessInfo = null;
        }
    }
}
