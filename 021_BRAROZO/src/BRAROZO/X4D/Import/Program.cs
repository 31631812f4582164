/*
 * Runs the import process. Main connects to DCore and builds the configuration and scheduler, plus
 * a remote listener and private message queue unless the file system connector is used. It then
 * loops until a disconnect is requested. Each pass checks for configuration changes, which tear
 * everything down and rebuild it. It also imports the next batch and ends the process when managed
 * memory passes a limit. Exceptions score points toward a limit of ten before the loop stops, and
 * Exit and Restart stop the scheduler before disconnecting and leave through Environment.Exit.
 */
using System;
using System.IO;
using BRAROZO.X4D.Import.Common;
using BRAROZO.X4D.Import.Configuration;
using BRAROZO.X4D.Import.Channels;
using BRAROZO.X4D.Import.Control;
using System.Threading;
using System.Windows.Forms;
using Microsoft.VisualBasic.Devices;

using Microsoft.Win32;

[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("BRAROZO.X4D.Import.Tests")]

namespace BRAROZO.X4D.Import
{
    static class Program
    {
        internal const string APP_NAME = "Import";
        internal static Configuration.ConfigurationHandling mConfig = null;
        internal static Channels.Scheduler mScheduler = null;
        private static Controller Communication = null;
        /// <summary>
        /// Created at type initialization because Connection.Connect hands it to the import tools
        /// and the controller listens on it.
        /// </summary>
        internal static RemoteControl Remote = new RemoteControl();
        /// <summary>
        /// Passes since the last successful import; drives the idle sleep in Main.
        /// </summary>
        private static int LastActionLoop = 0;
        /// <summary>
        /// Private queue handle, -1 until created; it is only created when the file system
        /// connector is not in use.
        /// </summary>
        private static int MyQueue = -1;
        internal static string[] Args;

        /// <summary>
        /// Stops the scheduler, asks the script manager to reload the import add-ins (ignoring any
        /// failure), disconnects, and starts a new instance before ending this one.
        /// </summary>
        internal static void Restart()
        {
            if (mScheduler != null)
                mScheduler.Terminate();
            if (Common.Globals.mController != null)
            {
                try
                {
                    Common.Globals.mController.ScriptManager.set_ExtendedProperty("Comp::ReloadImportVstaAddins", true);
                }
                catch (Exception e)
                {
                    string sMsg = e.Message;
                }
            }
            if (Connection.Connected)
                Connection.Disconnect();
            Application.Exit();
            Application.Restart();
            Application.ExitThread();
            try
            {
                Environment.Exit(0);
            }
            catch
            { }
        }

        /// <summary>
        /// Drops remote clients with a notice, stops the scheduler, disconnects and reruns the
        /// whole startup with the original arguments, so configuration and queue come from a fresh
        /// connection.
        /// </summary>
        private static void UpdateConfig()
        {
            Remote.DisconnectFromRemoteControl("Import configuration data changed. This connection was terminated for reconfiguration of the import application!");
            if (mScheduler != null)
                mScheduler.Terminate();
            Connection.Disconnect();
            ConnectToDCoreAndInitConfig(Args);
        }

        /// <summary>
        /// Order matters: configuration needs the connection handle, and the queue name uses
        /// Connection.MapId, which Connect has already replaced by the instance id. The scheduler
        /// is initialized before any pending signal is handled. Returns 0 on success; failures go
        /// through Exit(-1).
        /// </summary>
        private static int ConnectToDCoreAndInitConfig(string[] args)
        {
            try
            {
                if (Connection.ConnectToDCore(args) == false)
                    return Exit(-1);

                Logging.LogEnvironmentInformation();

                // On a rebuild the old scheduler is stopped before a new one replaces it.
                if (mScheduler != null)
                {
                    mScheduler.Terminate();
                }

                mConfig = new BRAROZO.X4D.Import.Configuration.ConfigurationHandling(Common.Globals.mController.Connector.ConnectionHandle, Globals.mController);

                if (Statistics.useStatisticsFeature)
                    Logging.LogAlways("Statistics enabled");
                else
                    Logging.LogAlways("Statistics disabled");

                if (!Connection.useFileSystem)
                {
                    Communication = new BRAROZO.X4D.Import.Control.Controller(BRAROZO.X4D.Import.Common.Globals.mController);
                    Communication.Listen(Remote, BRAROZO.X4D.Import.Common.Globals.mController.Connector.ConnectionHandle.ToString());
                    MyQueue = Common.Globals.mController.CreatePrivateQueue("ToImport_" + Connection.MapId);
                }

                mScheduler = new Channels.Scheduler();
                if (mScheduler.Init(mConfig.ImportConfigurations) == Zendelor.Import.Interop.EIMPORTSCRIPTRESULT.ISCR_RESULT_ERROR)
                    return Exit(-1);

                // A signal left by a run that ended inside an import: that batch is rolled back, any other state is cleared.
                if (Connection.ScriptImportTools.Signal.State == (int)ESTATE.eImpImporting) mScheduler.OnRollBack();
                else if (Connection.ScriptImportTools.Signal.State != (int)ESTATE.eImpNoState) mScheduler.OnResumeImport();

                mScheduler.ActivateOnGetBatchList();
            }
            catch (Exception e)
            {
                Logging.LogError(e);
                return Exit(-1);
            }

            return 0;
        }

        [STAThread]
        static int Main(string[] args)
        {
            // Registered first so every Application.Exit, including those in Exit and Restart,
            // disconnects from DCore.
            Application.ApplicationExit += new EventHandler(OnApplicationExit);

            Args = args;

            if (ConnectToDCoreAndInitConfig(args) < 0)
            {
                return -1;
            }

            int ErrorCount = 0;
            string OldErrorMethod = "";
            Zendelor.Import.Interop.EIMPORTSCRIPTRESULT ImportResult = Zendelor.Import.Interop.EIMPORTSCRIPTRESULT.ISCR_RESULT_NOBATCH;

            int OrderId = 0;
            string Message = null;
            string Part = null;
            DateTime LastSend = DateTime.Now;
            object Queued = null;
            while (!Connection.DisconnectRequested)
            {
                try
                {
                    Int64 startMem = GC.GetTotalMemory(true);

                    bool UpdateIsRequired = false;
                    try
                    {
                        if (!Connection.useFileSystem)
                        {
                            object O = Queued;
                            // A true result means the configuration changed; with the file system
                            // connector nothing is read and only the scheduler's client check can
                            // ask for an update.
                            UpdateIsRequired = Common.Globals.mController.ReceiveQueueMessage(MyQueue, 0, ref OrderId, ref Message, ref Part, ref LastSend, ref O);
                        }
                    }
                    catch (Exception e)
                    {
                        // A lost connection ends the process through Exit; other queue errors are
                        // ignored for this pass.
                        if (e.Message.StartsWith("Invalid connection"))
                        {
                            Logging.LogDebug("Connection closed, terminating import!");
                            Exit(0);
                        }
                    }
                    if (!UpdateIsRequired)
                    {
                        UpdateIsRequired = mScheduler.CheckClients4Update();
                    }
                    if (UpdateIsRequired)
                    {
                        UpdateConfig();
                    }

                    Int64 prepare = GC.GetTotalMemory(true);

                    mScheduler.ActivateOnGetBatchList();

                    Application.DoEvents();
                    // With 5 modules the threshold is 5, so after six passes in a row without a
                    // successful import each further pass sleeps 500 ms; the threshold never drops
                    // below 3.
                    if (LastActionLoop > Math.Max(3, mScheduler.ModuleCount))
                    {
                        Thread.Sleep(500);
                    }

                    BatchListItem Next = mScheduler.OnGetFirstBatch();

                    Int64 init = GC.GetTotalMemory(true);

                    if (Next != null)
                    {
                        // Database fill level in percent. Above 90 the batch is skipped and the
                        // pass restarts after 5 s, without counting a loop or clearing the error
                        // streak. Above 80 only a warning is logged.
                        int Percent = Common.Globals.mController.GetDataSpaceUsage();
                        if (Percent > 90)         // more than 90% used in database
                        {
                            Logging.ImportError("Not enough space in database to import batches.");
                            Logging.LogError("Not enough space in database to import batches.");
                            Thread.Sleep(5000);
                            continue;
                        }
                        else if (Percent > 80)         // more than 80% used in database
                        {
                            Logging.LogWarning("Low space in database for importing batches.");
                        }

                        // A throwing import is reported to the scheduler as an error for that
                        // batch before the exception reaches the outer handlers.
                        try { ImportResult = mScheduler.OnImportBatch(Next.Id); }
                        catch (Exception) { mScheduler.OnImportError(-1, Next.Id); throw; }
                    }
                    else
                        ImportResult = Zendelor.Import.Interop.EIMPORTSCRIPTRESULT.ISCR_RESULT_NOBATCH;

                    if (ImportResult == Zendelor.Import.Interop.EIMPORTSCRIPTRESULT.ISCR_RESULT_SUCCESS)
                    {
                        LastActionLoop = 0;
                    }

                    // Forces a full collection so check reflects live managed memory for the limit
                    // test below.
                    Int64 check = GC.GetTotalMemory(true);
                    ComputerInfo ci = new ComputerInfo();

                    UInt64 AMemP = ci.AvailablePhysicalMemory;
                    UInt64 AMemV = ci.AvailableVirtualMemory;
                    UInt64 TMemP = ci.TotalPhysicalMemory;
                    UInt64 TMemV = ci.TotalVirtualMemory;

                    // Without the Import registry key the limits are 512 KB and 50 percent; if the
                    // key exists, a missing MemPercentLimit becomes 20.
                    Int64 minMem = 512 * 1024;  // default 512 KB;
                    Int32 MemPercent = 50;

                    RegistryKey rk = Registry.LocalMachine.OpenSubKey(@"Software\Zendelor\Jalnevo\Import");
                    if (rk != null)
                    {
                        minMem = (Int64)rk.GetValue("MinimalMemoryLimit", minMem);
                        MemPercent = (Int32)rk.GetValue("MemPercentLimit", 20);
                    }

                    if (check > minMem)
                    {
                        // Ends the process when managed memory exceeds MemPercent of total virtual
                        // memory: at 20 percent of 2,147,483,648 bytes the limit is about
                        // 429,496,729 bytes. Below minMem no check is made.
                        if (((UInt64)(check * 100)) > ((UInt64)TMemV * (UInt64)MemPercent))
                        {
                            Logging.LogAlways("The import is using " + check + " bytes. This exceeds the granted memory.  The Import will be terminated and restarted by the nodeagent!");
                            Exit(0);
                        }
                    }

                    LastActionLoop++;
                    // A pass without exceptions clears the error streak.
                    ErrorCount = 0;
                }
                catch (OutDatedException e)
                {
                    string s = e.Message;
                    UpdateConfig();
                }
                catch (IOException e)
                {
                    // Takes the method of the first stack frame: "at A.B.C(Int32 x) in ..."
                    // becomes "A.B.C".
                    string ErrorType = e.StackTrace.Trim();
                    ErrorType = ErrorType.Substring(2).Trim();
                    int Blank = ErrorType.IndexOf(' ');
                    ErrorType = ErrorType.Substring(0, Blank).Trim();
                    int Klammer = ErrorType.IndexOf('(');
                    if (Klammer > 0)
                        ErrorType = ErrorType.Substring(0, Klammer).Trim();
                    Logging.LogError(e);
                    // An error in the DCore controller class adds one. A change of failing method,
                    // or a scheduler with fewer than two modules, adds another. Ten points stop
                    // the loop, while the same method failing again outside the controller with
                    // two or more modules adds nothing.
                    if (ErrorType.Contains("DCore.Interop.ControllerClass"))
                        ErrorCount++;
                    if (ErrorType != OldErrorMethod | mScheduler.ModuleCount < 2)
                        ErrorCount++;
                    OldErrorMethod = ErrorType;
                    if (ErrorCount >= 10)
                    {
                        Logging.LogAlways("To many errors in series, terminating import");
                        break;
                    }
                    Thread.Sleep(500);
                }
                catch (Exception e)
                {
                    // Same error scoring as for IOException.
                    string ErrorType = e.StackTrace.Trim();
                    ErrorType = ErrorType.Substring(2).Trim();
                    int Blank = ErrorType.IndexOf(' ');
                    ErrorType = ErrorType.Substring(0, Blank).Trim();
                    int Klammer = ErrorType.IndexOf('(');
                    if (Klammer > 0)
                        ErrorType = ErrorType.Substring(0, Klammer).Trim();
                    Logging.LogError(e);
                    if (ErrorType.Contains("DCore.Interop.ControllerClass"))
                        ErrorCount++;
                    if (ErrorType != OldErrorMethod | mScheduler.ModuleCount < 2)
                        ErrorCount++;
                    OldErrorMethod = ErrorType;
                    if (ErrorCount >= 10)
                    {
                        Logging.LogAlways("To many errors in series, terminating import");
                        break;
                    }
                    Thread.Sleep(500);
                }
            }
            // Reached when a disconnect is requested or the error limit stopped the loop.
            return Exit(0);
        }

        /// <summary>
        /// Disconnects when the application exits; any error is swallowed.
        /// </summary>
        private static void OnApplicationExit(
            object sender, EventArgs e)
        {
            try
            {
                Connection.Disconnect();
            }
            catch (Exception)
            { }
        }

        /// <summary>
        /// Notifies remote clients only for exit code 0, stops the scheduler, disconnects, then
        /// ends the process with Environment.Exit; ExitCode is returned only if that call throws.
        /// </summary>
        internal static int Exit(int ExitCode)
        {
            if (ExitCode == 0)
                Remote.DisconnectFromRemoteControl("This connection was terminated during the import shut down!");
            if (mScheduler != null)
            {
                mScheduler.Terminate();
            }
            if (Connection.Connected)
                Connection.Disconnect();
            Application.Exit();
            Application.ExitThread();
            try
            {
                Environment.Exit(0);
            }
            catch
            { }
            return ExitCode;
        }

    }
}
