/*
 * Reads the command-line switches into the static Switch fields, then takes one of two paths. With
 * -gui or -Expert it runs a Windows Forms session around frmMain and returns 0. Otherwise it runs
 * a headless Worker, and that result becomes the process exit code. ReadSwitches fills Switch
 * once, and every later decision reads that shared state. On the worker path, a Worker built from
 * the registry profile path connects and then runs either one batch for a client or its loops.
 */
using System;
using System.Windows.Forms;
using BRAROZO.X4D.DBTools;
using System.Threading;

namespace BRAROZO.X4D.DBManager
{
    static class Program
    {
        // The main entry point for the application.
        [STAThread]
        static int Main()
        {
            // Logs the managed thread id and the COM apartment state. [STAThread] sets the
            // apartment to STA before any form is created.
            Utils.SafeTrace("Main", "ThreadId=" + Thread.CurrentThread.ManagedThreadId + ", Apartment=" + Thread.CurrentThread.GetApartmentState());

            // Must run before GuiMode or any Switch field is read; until then every field holds
            // its declared default.
            Switch.ReadSwitches();

            // True when either -gui or -Expert was given, since Expert implies GUI.
            if (Switch.GuiMode)
            {
                Application.EnableVisualStyles();
                // SetCompatibleTextRenderingDefault must be called before the first window exists,
                // which is why both calls come before frmMain is constructed.
                Application.SetCompatibleTextRenderingDefault(false);
                Utils.SafeTrace("Main", "before Application.Run(new frmMain())");
                // Blocks until the main form closes; the GUI path returns 0 whatever happened
                // inside it.
                Application.Run(new frmMain());
                Utils.SafeTrace("Main", "after Application.Run()");
                return 0;
            }

            // Only reached in non-GUI mode.
            return RunWorker();
        }

        /// <summary>
        /// Returns -1 when a client id cannot be resolved or the batch fails. Exceptions are
        /// traced and also return -1.
        /// </summary>
        static int RunWorker()
        {
            // Stays 0 unless a step below reports failure.
            int iExit = 0;

            try
            {
                Utils.SafeTrace("RunWorker", "enter");

                // Profile path is the DBManager registry root plus the profile name, e.g.
                // "...\Profiles\DBManager\DBMgr_WOM" by default. The using block disposes the
                // Worker even when an exception escapes.
                using (Worker oWorker = new Worker(Constants.DCoreProfileRoot + Switch.Profile))
                {
                    // When Connect returns false, no work is done and iExit stays 0.
                    if (oWorker.Connect())
                    {
                        // Either -build or -update selects a single batch run; with neither, the
                        // worker runs its loops instead.
                        if (Switch.Build || Switch.Update)
                        {
                            // An explicit -clientname wins. The numeric -client id is looked up
                            // only when no name was given and the id is non-zero; with neither,
                            // sClient stays null.
                            string sClient = Switch.ClientName;
                            if (string.IsNullOrEmpty(sClient) && Switch.ClientId != 0)
                            {
                                sClient = oWorker.GetClientName(Switch.ClientId);
                                if (sClient == null)        // not found!
                                    iExit = -1;
                            }

                            if (iExit == 0)
                            {
                                // The second argument is true only for -build, so -update alone
                                // passes false.
                                if (!oWorker.ExecBatch(sClient, Switch.Build))
                                    iExit = -1;
                            }
                        }
                        else
                        {
                            oWorker.RunLoops();
                        }
                    }
                }

                Utils.SafeTrace("RunWorker", "leave");
            }
            catch (Exception e)
            {
                // e.ToString() includes the stack trace, unlike the SafeTrace overload that takes
                // an Exception and logs only its Message.
                Utils.SafeTrace("RunWorker", e.ToString());
                iExit = -1;
            }
            return iExit;
        }

        /// <summary>
        /// Shared command-line settings. A field keeps its initializer value when its switch is
        /// absent, and flags can only be switched on.
        /// </summary>
        public static class Switch
        {
            /// <summary>
            /// Same value as Constants.DCoreProfileWOM.
            /// </summary>
            public static string Profile = "DBMgr_WOM";

            public static int DebugLevel = 0;
            public static string WorkingDir = null;
            public static string ClientName = null;
            public static int ClientId = 0;
            public static int AliveTimeout = 30;
            public static bool Build = false;
            public static bool Update = false;
            public static bool CatDB2 = false;
            public static bool Echo = false;
            public static bool Fake = false;
            public static bool LogMark = false;
            public static bool Silent = false;
            public static string DefaultShare = null;
            public static bool SloppyCvt = false;

            /// <summary>
            /// Kept private so callers read them only through GuiMode and ExpertMode.
            /// </summary>
            private static bool _bGui = false;
            private static bool _bExpert = false;

            public static void ReadSwitches()
            {
                string[] sAll = Environment.GetCommandLineArgs();

                // Each argument is consumed by the first check that matches. ReadSwitch matches by
                // prefix, so "clientname" must be tested before "client": "-clientname:abc" would
                // also start with "client".
                foreach (string sArg in sAll)
                {
                    if (Utils.ReadSwitch(sArg, "profile", ref Profile)) continue;

                    if (Utils.ReadSwitch(sArg, "debug", ref DebugLevel)) continue;
                    if (Utils.ReadSwitch(sArg, "workdir", ref WorkingDir)) continue;
                    if (Utils.ReadSwitch(sArg, "clientname", ref ClientName)) continue;
                    if (Utils.ReadSwitch(sArg, "client", ref ClientId)) continue;
                    if (Utils.ReadSwitch(sArg, "alivetime", ref AliveTimeout)) continue;
                    if (Utils.ReadSwitch(sArg, "share", ref DefaultShare)) continue;

                    // CheckSwitch needs the whole name after the dash, case-insensitively, so
                    // "-GUI" sets the flag but "-gui:1" does not.
                    if (Utils.CheckSwitch(sArg, "gui", ref _bGui)) continue;
                    if (Utils.CheckSwitch(sArg, "Expert", ref _bExpert)) continue;
                    if (Utils.CheckSwitch(sArg, "build", ref Build)) continue;
                    if (Utils.CheckSwitch(sArg, "update", ref Update)) continue;
                    if (Utils.CheckSwitch(sArg, "catdb2", ref CatDB2)) continue;
                    if (Utils.CheckSwitch(sArg, "echo", ref Echo)) continue;
                    if (Utils.CheckSwitch(sArg, "fake", ref Fake)) continue;
                    if (Utils.CheckSwitch(sArg, "logmark", ref LogMark)) continue;
                    if (Utils.CheckSwitch(sArg, "silent", ref Silent)) continue;
                    if (Utils.CheckSwitch(sArg, "SloppyCvt", ref SloppyCvt)) continue;
                }

                // Any negative level collapses to -1, e.g. "-debug:-7" gives -1.
                if (DebugLevel < 0)
                    DebugLevel = -1;

                // An absent switch or an empty value such as "-share:" both end up as
                // "/MasterData".
                if (string.IsNullOrEmpty(DefaultShare))
                    DefaultShare = "/MasterData";       // default
            }

            public static bool GuiMode
            {
                get { return _bGui || _bExpert; }
            }

            public static bool ExpertMode
            {
                get { return _bExpert; }
            }
        }
    }
}
