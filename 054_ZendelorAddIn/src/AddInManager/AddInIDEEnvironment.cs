/*
 * Runs one IDE session for a single add-in through the DTE automation model. It starts or reuses
 * the IDE, opens the add-in's project or solution, places and shows the window, and later saves,
 * builds or quits it. IDE events wired up by IDEEventHookHelper, which is built with this
 * instance, come back into the public handler methods. Those handlers track save, build and debug
 * state and report changes through the IDEController's Raise methods. Connect must supply a
 * ControllerClass before debugging, because Command_DebugBeforeExecute reads its Config to list
 * hosts from the user table VSTADebugging and to register wait rows.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;

using Microsoft.VisualStudio.Tools.Applications.DesignTime.Interop;

using EnvDTE;

using Zendelor.DCore.Interop;
using Zendelor.DCID.Interop;
using Zendelor.InterProcessComm;
using Zendelor.NamedPipes;
using Zendelor.AddIn.AddInManager.Debugging;

namespace Zendelor.AddIn.AddInManager
{
    /// <summary>
    /// an environment where you can get all informations about the current "Visual Studio for Applications (VSTA)" session
    /// </summary>
    internal class AddInIDEEnvironment
    {
        #region private attributes

        /// <summary>
        /// The add-in edited in this session; its AddInType and Name key the event hooks, the
        /// VSTADebugging row filter and the StorageManager updates.
        /// </summary>
        private AddInEntry m_AddIn;
        /// <summary>
        /// Set only when a new DTE is created, so it holds the path that the running IDE was opened
        /// with. Its file name without extension identifies the add-in to StorageManager after
        /// saves and builds.
        /// </summary>
        private string m_AddInPath;
        /// <summary>
        /// Automation object of the running IDE, or null when none is known. CloseIDE nulls it
        /// before Quit, and StartIDEAtPosition nulls it when the old instance stops answering, so a
        /// null test is the "IDE exists" check used throughout.
        /// </summary>
        internal DTE m_DTE;
        /// <summary>
        /// Set by Connect and cleared by Disconnect. Debugging needs its Config; while it is
        /// missing, Command_DebugBeforeExecute raises RaiseOnConnectionRequired and then cancels if
        /// still unconnected.
        /// </summary>
        private ControllerClass m_Controller;
        /// <summary>
        /// The client name passed to StartIDEAtPosition, or "None" when that name was null or
        /// empty; it is shown in the debug host list and used for the client id lookup.
        /// </summary>
        private string m_ClientName;
        /// <summary>
        /// True once StartIDEAtPosition got an empty client name; the debug handler then keeps
        /// client id 0 and skips every lookup.
        /// </summary>
        private bool m_bIsGlobalClient;
        /// <summary>
        /// Mirrors the debugger events: true on entering run mode, false on entering design mode.
        /// Disconnect and the debug handler use it to decide whether a session is already active.
        /// </summary>
        private bool m_bDebuggingRunning;
        /// <summary>
        /// True only while Command_DebugBeforeExecute runs (its finally resets it); Disconnect
        /// skips its IDE mode query and debugger stop while it is set.
        /// </summary>
        private bool m_bStartDebugEventGuard;
        /// <summary>
        /// Ends the wait loop in Command_DebugBeforeExecute when true. It is reset to false before
        /// and after each wait, and it is internal so code outside this class can set it; the wait
        /// form gets a reference to this instance.
        /// </summary>
        internal bool m_bCancelWaitForDebugging;

        /// <summary>
        /// Created after a new IDE has opened the add-in, returned to StartIDE callers and used for
        /// every Raise call here; CloseIDE sets it back to null.
        /// </summary>
        private IDEController m_IDEController;
        private IDEEventHookHelper m_IDEEventHookHelper;
        private StorageManager m_StorageManager;

        /// <summary>
        /// Thread, connection, pipe name and received URI used by StartPipe and
        /// PipeListenerFunction; the listener keeps looping until m_HostDebugUri is non-empty.
        /// </summary>
        private System.Threading.Thread m_DebugURIPipeThread;
        private ServerPipeConnection m_DebugURIPipeConnection;
        /// <summary>
        /// Also set from the debug pipe identifier in Command_DebugBeforeExecute and written into
        /// the PIPE_ID column of the wait row it adds.
        /// </summary>
        private string m_DebugURIPipeId;
        /// <summary>
        /// Depending on the path, this holds a host debug URI passed to the debugger as
        /// /hostDebugUri, or, in WaitAttach mode, a process id in text form.
        /// </summary>
        private string m_HostDebugUri;

        /// <summary>
        /// Starts true; the property setter raises RaiseOnProjectModified only on the true-to-false
        /// change, and Save(true) writes the field directly to mark it saved again.
        /// </summary>
        private bool m_bAddInSavedInProject;
        /// <summary>
        /// Re-entrancy guard for CloseIDE; while set, a nested CloseIDE call returns true without
        /// doing anything.
        /// </summary>
        private bool m_bIDEIsClosing;
        /// <summary>
        /// True only during Save; Command_BeforeExecute checks it and skips its unsaved-state scan
        /// for the commands fired by that save.
        /// </summary>
        private bool m_bJalnevoProjectIsSaving;

        /// <summary>
        /// Deploy info taken when a build begins; BuildEvents_OnBuildDone compares the current info
        /// against it to detect a deployment change.
        /// </summary>
        private IDeployInfo[] m_DeployInfoBeforeBuild;

        /// <summary>
        /// -1 means unknown. CloseIDE then sleeps one second instead of handing the process to
        /// IDEProcessWatcher.
        /// </summary>
        private int m_IDEProcessID;

        #endregion

        #region constructor

        /// <summary>
        /// creates an 'AddInIDEEnvironment'-instance
        /// </summary>
        /// <param name="AddIn"> instance of type 'AddInEntry'</param>
        /// <param name="storageManager"> instance of type 'StorageManager'</param>
        public AddInIDEEnvironment(AddInEntry AddIn, StorageManager storageManager)
        {
            // Fields are set here only; no IDE is started and no controller is attached until
            // StartIDE and Connect are called.
            m_StorageManager = storageManager;

            m_AddIn = AddIn;
            m_AddInPath = "";
            m_DTE = null;
            m_Controller = null;
            m_ClientName = "";
            m_bIsGlobalClient = false;
            m_bDebuggingRunning = false;
            m_bCancelWaitForDebugging = false;

            m_IDEController = null;
            // The hook helper receives this instance so the IDE event callbacks it registers can
            // reach the handler methods below.
            m_IDEEventHookHelper = new IDEEventHookHelper(this);

            m_DebugURIPipeThread = null;
            m_DebugURIPipeConnection = null;
            m_DebugURIPipeId = "";
            m_HostDebugUri = "";

            // Starting at true lets the first edit after startup produce a true-to-false change,
            // which raises the modified event once.
            m_bAddInSavedInProject = true;
            m_bIDEIsClosing = false;
            m_bJalnevoProjectIsSaving = false;

            m_DeployInfoBeforeBuild = null;

            m_IDEProcessID = -1;
        }

        #endregion

        #region properties

        /// <summary>
        /// indicates whether a debugging session is running or not
        /// </summary>
        public bool IsDebugging
        {
            // Reflects only the debugger run and design mode events; it does not query the IDE.
            get { return m_bDebuggingRunning; }
        }

        /// <summary>
        /// Indicates whether all changes to the add-in have been saved in the project file.
        /// If set to false => Save project
        /// </summary>
        public bool AddInSavedInProject
        {
            get { return m_bAddInSavedInProject; }
            internal set
            {
                // The old value is kept so the event fires only on a true-to-false change.
                // Example: true then false raises once; a later false leaves it at false with no
                // event; false then true is silent. The setter calls m_IDEController, so it may
                // only turn false while an IDE controller exists.
                bool temp = m_bAddInSavedInProject;
                m_bAddInSavedInProject = value;
                if (temp && !m_bAddInSavedInProject)
                {
                    Logging.LogMessage(Logging.ELogLevel.Debug2, "Project " + m_AddInPath + " modified for the first time after last save");
                    m_IDEController.RaiseOnProjectModified(new EventArgs());
                }
            }
        }

        /// <summary>
        /// Indicates the process ID of the current running IDE process .
        /// </summary>
        public int IDEProcessID
        {
            // Set from outside; CloseIDE reads it to find and watch the IDE process after Quit.
            get { return m_IDEProcessID; }
            set { m_IDEProcessID = value; }
        }

        #endregion

        #region public methods

        /// <summary>
        /// Connects the passed (instance of type 'ControllerClass') to the current 'AddInIDEEnvironment'-instance.
        /// </summary>
        /// <param name="Controller">Is an instance of type 'ControllerClass'</param>
        public void Connect(ControllerClass Controller)
        {
            // Only stores the reference; passing null has the same effect as Disconnect without
            // stopping the debugger.
            m_Controller = Controller;
        }

        /// <summary>
        /// Disconnects the controller instance from this 'AddInIDEEnvironment'-instance
        /// </summary>
        public void Disconnect()
        {
            // The IDE is touched only when one is known; the controller reference is cleared in
            // every case.
            if (m_DTE != null)
            {
                // This initial value is replaced by the mode read below before it is tested.
                vsIDEMode mode = vsIDEMode.vsIDEModeDebug;
                try
                {
                    // When the event flag says a session runs, the debugger is stopped; Stop(true)
                    // waits until the IDE is back in design mode.
                    if (IsDebugging)
                    {
                        //kill debuggee
                        Utils.CallIDEWithRetryLogic(
                            () =>
                            {
                                m_DTE.Debugger.Stop(true);
                            });
                    }
                    //break
                    else if (!m_bStartDebugEventGuard)
                    {
                        // Without the run-mode flag the IDE mode is read directly, so a debug
                        // session the flag missed is still stopped.
                        Utils.CallIDEWithRetryLogic(
                            () =>
                            {
                                mode = m_DTE.Mode;
                            });
                        if (mode == vsIDEMode.vsIDEModeDebug)
                        {
                            Utils.CallIDEWithRetryLogic(
                                () =>
                                {
                                    m_DTE.Debugger.Stop(true);
                                });
                        }
                    }
                }
                catch (Exception) { }
            }

            // Any IDE error above is swallowed by the empty catch, so the controller is still
            // released even when the IDE no longer responds.
            m_Controller = null;
        }

        /// <summary>
        /// set a CID for the IDE to use it next time (only used for datascript add-ins)
        /// </summary>
        /// <param name="ExternalCID">the ExternalCID</param>
        public void SetExternalCID(CID ExternalCID)
        {
            // Only DataScript add-ins accept an external CID; every other type throws before any
            // file or pipe is touched.
            if (m_AddIn.AddInType != EAddInType.aitDataScriptAddIn)
            {
                throw new Exception("SetExternalCID() is only possible for DataScript addins");
            }

            IInterProcessConnection conn = null;
            try
            {
                // A fixed file name in the temp folder, so each call overwrites the CID from the
                // previous one.
                string file = Path.Combine(Path.GetTempPath(), "VSTA_CID.zip");

                // The pipe name ends in this process's id. Example: process 4321 connects to
                // "DVSTAIPHDataScriptPipe4321" on the local machine ".".
                conn = new ClientPipeConnection("DVSTAIPHDataScriptPipe" + System.Diagnostics.Process.GetCurrentProcess().Id.ToString(), ".");
                conn.Connect();
                // The CID is written to disk before the command is sent, so the file exists once
                // the receiver reads the path out of the message.
                ExternalCID.SaveToFile(file, Zendelor.LibDGraph2.Interop.EPersistFormat.ftZipCID);
                // The command text is "Use CID [" + path + "]", with the full file path inside the
                // brackets.
                conn.Write("Use CID [" + file + "]");
                conn.Close();
            }
            catch (Exception e)
            {
                // Any failure, from the connect, the save or the write, is rethrown as a plain
                // Exception that carries only the original message.
                throw new Exception("Failed to send command 'Use CID': " + e.Message);
            }
        }

        /// <summary>
        /// starts the IDE and shows it
        /// </summary>
        /// <param name="AddInPath">the path of the add-in (project or solution) to open</param>
        /// <param name="ClientName">the name of the public client</param>
        /// <returns>the 'IDEController' instance</returns>
        public IDEController StartIDE(string AddInPath, string ClientName)
        {
            // -1 for all four coordinates means "do not move or resize"; the IDE is shown.
            return StartIDEAtPosition(AddInPath, ClientName, -1, -1, -1, -1, true);
        }

        /// <summary>
        /// starts the IDE to open the add-in
        /// </summary>
        /// <param name="AddInPath">the path of the add-in (project or solution) to open</param>
        /// <param name="ClientName">the name of the public client</param>
        /// <param name="ShowIDE">flag if the IDE should be shown</param>
        /// <returns>the 'IDEController' instance</returns>
        public IDEController StartIDE(string AddInPath, string ClientName, bool ShowIDE)
        {
            return StartIDEAtPosition(AddInPath, ClientName, -1, -1, -1, -1, ShowIDE);
        }

        /// <summary>
        /// starts the IDE to open the add-in and moves the IDE to a specified position on the screen
        /// </summary>
        /// <param name="AddInPath">the add-in path</param>
        /// <param name="ClientName">the name of the public client</param>
        /// <param name="Left">an integer value for the x-position of the IDE to move to</param>
        /// <param name="Top">an integer value for the y-position of the IDE to move to</param>
        /// <param name="Width">an integer value for the width of the IDE to resize to</param>
        /// <param name="Height">an integer value for the height of the IDE to resize to</param>
        /// <returns>the 'IDEController' instance</returns>
        public IDEController StartIDEAtPosition(string AddInPath, string ClientName, int Left, int Top, int Width, int Height)
        {
            //default - make IDE visible
            return StartIDEAtPosition(AddInPath, ClientName, Left, Top, Width, Height, true);
        }

        /// <summary>
        /// starts the IDE to open the add-in and moves the IDE to a specified position on the screen
        /// </summary>
        /// <param name="AddInPath">the add-in path</param>
        /// <param name="ClientName">the name of the public client</param>
        /// <param name="Left">an integer value for the x-position of the IDE to move to</param>
        /// <param name="Top">an integer value for the y-position of the IDE to move to</param>
        /// <param name="Width">an integer value for the width of the IDE to resize to</param>
        /// <param name="Height">an integer value for the height of the IDE to resize to</param>
        /// <param name="ShowIDE">flag if the IDE should be shown</param>
        /// <returns>the 'IDEController' instance</returns>
        public IDEController StartIDEAtPosition(string AddInPath, string ClientName, int Left, int Top, int Width, int Height, bool ShowIDE)
        {

            // Blocks the calling thread, polling every 50 ms, until the watcher reports that the
            // previously closed IDE process has exited.
            while (!IDEProcessWatcher.WatchedProcessFinished)
            {
                //wait until IDE is really closed
                System.Threading.Thread.Sleep(50);
            }

            // A missing file is rejected before any IDE state changes.
            if (!File.Exists(AddInPath))
            {
                throw new Exception("AddIn " + AddInPath + " nicht gefunden");
            }

            m_ClientName = ClientName;
            // An empty or null client name makes the session global: the name shown becomes "None"
            // and debugging uses client id 0.
            if (String.IsNullOrEmpty(ClientName))
            {
                m_bIsGlobalClient = true;
                m_ClientName = "None";
            }

            // Reading Edition is a cheap COM call; if it throws, the old IDE is treated as gone
            // and a new one is created below.
            if (m_DTE != null)
            {
                //check whether the IDE is still alive
                try
                {
                    string edition = m_DTE.Edition;
                }
                catch (Exception e)
                {
                    Logging.LogMessage(Logging.ELogLevel.Debug, "VSTA IDE has crashed, create new one. Error: " + e.Message);
                    m_DTE = null;
                }
            }

            if (m_DTE == null)
            {
                // On reuse of an existing IDE this path is neither stored nor opened, so the IDE
                // keeps the add-in it already holds.
                m_AddInPath = AddInPath;
                m_DTE = DTEUtils.GetVSTAIDE();

                {
                    try
                    {
                        // A .sln is opened as a solution. Any other file is added with AddFromFile
                        // and Exclusive set to true, which closes the current solution and puts
                        // the project in a new one.
                        if (Path.GetExtension(AddInPath) == ".sln")
                        {
                            Utils.CallIDEWithRetryLogic(
                                () =>
                                {
                                    m_DTE.Solution.Open(AddInPath);
                                });
                        }
                        else
                        {
                            Utils.CallIDEWithRetryLogic(
                                () =>
                                {
                                    m_DTE.Solution.AddFromFile(AddInPath, true);
                                });
                        }

                        // Events are hooked after the solution is loaded, under the key
                        // "<AddInType>\<Name>", for example "aitDataScriptAddIn\Report".
                        m_IDEEventHookHelper.HookEvents(m_DTE, m_AddIn.AddInType + "\\" + m_AddIn.Name);

                        //move IDE window
                        if (Left > -1 && Top > -1 && Width > -1 && Height > -1)
                        {
                            // All four of Left, Top, Width and Height must be 0 or more; a single
                            // -1 skips the move, so (100, 50, -1, 600) leaves the window as it is.
                            // Each property is set in its own retry call.
                            Utils.CallIDEWithRetryLogic(
                                () =>
                                {
                                    m_DTE.MainWindow.Left = Left;
                                });
                            Utils.CallIDEWithRetryLogic(
                                () =>
                                {
                                    m_DTE.MainWindow.Top = Top;
                                });
                            Utils.CallIDEWithRetryLogic(
                                () =>
                                {
                                    m_DTE.MainWindow.Width = Width;
                                });
                            Utils.CallIDEWithRetryLogic(
                                () =>
                                {
                                    m_DTE.MainWindow.Height = Height;
                                });
                        }

                        // Visibility is only ever switched on here; ShowIDE false leaves the
                        // window in whatever state the IDE started in.
                        if (ShowIDE)
                        {
                            Utils.CallIDEWithRetryLogic(
                                () =>
                                {
                                    m_DTE.MainWindow.Visible = true;
                                });
                        }

                        // The controller is created only after opening, hooking, moving and
                        // showing have all succeeded.
                        m_IDEController = new IDEController(this);
                    }
                    catch (Exception e)
                    {
                        // Clearing both fields makes the next StartIDE call create a fresh IDE
                        // instead of reusing a half-opened one.
                        m_IDEController = null;
                        m_DTE = null;

                        throw e;
                    }
                }
            }
            else
            {
                // Reuse branch: only the window is moved and shown, and the existing controller is
                // returned unchanged.
                if (Left > -1 && Top > -1 && Width > -1 && Height > -1)
                {
                    Utils.CallIDEWithRetryLogic(
                        () =>
                        {
                            m_DTE.MainWindow.Left = Left;
                        });
                    Utils.CallIDEWithRetryLogic(
                        () =>
                        {
                            m_DTE.MainWindow.Top = Top;
                        });
                    Utils.CallIDEWithRetryLogic(
                        () =>
                        {
                            m_DTE.MainWindow.Width = Width;
                        });
                    Utils.CallIDEWithRetryLogic(
                        () =>
                        {
                            m_DTE.MainWindow.Height = Height;
                        });
                }

                if (ShowIDE)
                {
                    Utils.CallIDEWithRetryLogic(
                        () =>
                        {
                            m_DTE.MainWindow.Visible = true;
                        });
                }
            }

            // Repeated calls against the same running IDE return the same controller instance.
            return m_IDEController;
        }


        /// <summary>
        /// checks whether the IDE is visible or not
        /// </summary>
        /// <returns></returns>
        public bool IDE_Visible()
        {
            // The checks run in order, so a missing IDE or a missing main window returns false
            // instead of dereferencing null.
            if (m_DTE == null)
            {
                return false;
            }
            else if (m_DTE.MainWindow == null)
            {
                return false;
            }
            else
            {
                return m_DTE.MainWindow.Visible;
            }
        }

        /// <summary>
        /// closes the IDE with the given 'CloseMode'
        /// </summary>
        /// <param name="CloseMode">the mode in which the IDE should be closed (normal closing / normal closing with the possibility to cancel / forced closing)</param>
        /// <returns>whether the closing was succesfull or not</returns>
        public bool CloseIDE(EIDECloseMode CloseMode)
        {
            // Does nothing and reports success when there is no IDE or a close is already running;
            // the File.Exit handler can call in again during a close.
            if ((m_DTE != null) && !m_bIDEIsClosing)
            {
                try
                {
                    m_bIDEIsClosing = true;

                    // Waits for an earlier closed IDE process to exit before this close begins.
                    while (!IDEProcessWatcher.WatchedProcessFinished)
                    {
                        //wait until IDE is really closed
                        System.Threading.Thread.Sleep(50);
                    }

                    // Saved state is the AND of the solution, each project and each top-level
                    // project item; one unsaved entry makes it false. Nested items below the top
                    // level are not checked.
                    bool bIsSaved = true;


                    Utils.CallIDEWithRetryLogic(
                        () =>
                        {
                            bIsSaved = m_DTE.Solution.Saved;
                        });

                    Projects curProjects = null;
                    // The project collection is read inside a retry call, then enumerated outside
                    // it.
                    Utils.CallIDEWithRetryLogic(
                        () =>
                        {
                            curProjects = m_DTE.Solution.Projects;
                        });
                    foreach (Project curProject in curProjects)
                    {
                        // The project's Saved flag is read without the retry wrapper, while each
                        // item's flag below is read inside one.
                        bIsSaved = bIsSaved && curProject.Saved;
                        foreach (ProjectItem curItem in curProject.ProjectItems)
                        {
                            Utils.CallIDEWithRetryLogic(
                                () =>
                                {
                                    bIsSaved = bIsSaved && curItem.Saved;
                                });
                        }
                    }

                    if (!bIsSaved)
                    {
                        System.Windows.Forms.DialogResult result = System.Windows.Forms.DialogResult.Yes;
                        // The result starts as Yes, so modes that show no dialog proceed to save.
                        // AllowCancel shows the full dialog, ForceCloseAsking hides the cancel
                        // button, and ForceCloseNosave sets Yes explicitly.
                        if (CloseMode == EIDECloseMode.AllowCancel)
                        {
                            SaveChangesForm form = new SaveChangesForm();
                            Utils.SetForegroundWindow(form);
                            form.ShowDialog();
                            result = form.m_DialogResult;
                        }
                        else if (CloseMode == EIDECloseMode.ForceCloseAsking)
                        {
                            // Hiding btCancel before ShowDialog leaves the user only the save and
                            // don't-save choices.
                            SaveChangesForm form = new SaveChangesForm();
                            
                            form.btCancel.Visible = false;
                            Utils.SetForegroundWindow(form);
                            form.ShowDialog();
                            result = form.m_DialogResult;
                        }
                        
                        else if (CloseMode == EIDECloseMode.ForceCloseNosave)
                        {
                            result = DialogResult.Yes;
                        }


                        // Yes saves with the flag false, which leaves m_bAddInSavedInProject
                        // alone. Any result other than Yes or Cancel falls through and quits
                        // without saving.
                        if (result == System.Windows.Forms.DialogResult.Yes)
                        {
                            this.Save(false);
                        }
                        else if (result == System.Windows.Forms.DialogResult.Cancel)
                        {
                            // Cancel clears the guard so a later close attempt can run, and
                            // reports failure to the caller.
                            m_bIDEIsClosing = false;
                            return false;
                        }
                    }

                    // A running debug session is stopped and the IDE reaches design mode before
                    // events are unhooked and the IDE quits.
                    vsIDEMode mode = vsIDEMode.vsIDEModeDesign;
                    Utils.CallIDEWithRetryLogic(
                        () =>
                        {
                            mode = m_DTE.Mode;
                        });
                    if (mode == vsIDEMode.vsIDEModeDebug)
                    {
                        Utils.CallIDEWithRetryLogic(
                            () =>
                            {
                                m_DTE.Debugger.Stop(true);
                            });
                    }

                    // Unhooking before Quit keeps IDE shutdown events from calling back into this
                    // instance.
                    m_IDEEventHookHelper.UnhookEvents();

                    // m_DTE is cleared before Quit, so any code that checks for null during
                    // shutdown sees no IDE; the local copy is used for the Quit call.
                    DTE saveDTE = m_DTE;
                    m_DTE = null;
                    Utils.CallIDEWithRetryLogic(
                        () =>
                        {
                            saveDTE.Quit();
                        });

                    // Message pumping lets pending window and COM messages from the quit be
                    // handled before continuing.
                    System.Windows.Forms.Application.DoEvents();
                    System.Windows.Forms.Application.DoEvents();
                    System.Windows.Forms.Application.DoEvents();
                    saveDTE = null;

                    // With a known process id the process goes to IDEProcessWatcher, which the
                    // next StartIDE or CloseIDE waits on; GetProcessById throws if the process has
                    // already exited, and that lands in the catch below.
                    if (m_IDEProcessID > -1)
                    {
                        System.Diagnostics.Process ideProcess = System.Diagnostics.Process.GetProcessById(m_IDEProcessID);
                        if (ideProcess != null)
                        {
                            // The watcher receives the process and the value 10; the fixed wait
                            // below is used only when the id is unknown.
                            IDEProcessWatcher.StartWatching(ideProcess, 10);
                        }
                    }
                    else
                    {
                        //Wait one second, so that the IDE is really closed
                        System.Threading.Thread.Sleep(1000);
                    }

                    // The guard is cleared before the close event so handlers may start or close
                    // an IDE again.
                    m_bIDEIsClosing = false;

                    // Listeners learn of the close only after the IDE has been told to quit and
                    // the controller is still set; afterwards it is dropped.
                    m_IDEController.RaiseOnClose(new EventArgs());
                    m_IDEController = null;
                }
                catch (Exception e)
                {
                    // On failure the state is reset as if closed, listeners are still told, best
                    // effort, and the original exception is rethrown.
                    m_DTE = null;
                    m_bIDEIsClosing = false;

                    try
                    {
                        m_IDEController.RaiseOnClose(new EventArgs());
                    }
                    catch { }
                    m_IDEController = null;

                    throw e;
                }
            }
            return true;
        }

        /// <summary>
        /// tries to build the solution
        /// </summary>
        public void Build()
        {
            try
            {
                // LastBuildInfo counts the projects that failed in the last build; -1 is only the
                // starting value and is replaced by the read below.
                int infoOk = -1;
                if (m_DTE != null)
                {
                    Utils.CallIDEWithRetryLogic(
                        () =>
                        {
                            m_DTE.ExecuteCommand("Build.BuildSolution", "");
                        });
                }
                // The build result is read whether or not the build command above ran.
                Utils.CallIDEWithRetryLogic(
                    () =>
                    {
                        infoOk = m_DTE.Solution.SolutionBuild.LastBuildInfo;
                    });
                // One or more failed projects raises an exception; for example, two failed
                // projects give infoOk 2 and a "Build of ... failed" error.
                if (infoOk > 0)
                {
                    throw new Exception("Build of " + m_AddInPath + " failed");
                }
            }
            catch (Exception e)
            {
                // Errors are traced and rethrown to the caller unchanged.
                Trace.WriteLine(e.Message);
                throw (e);
            }
        }

        /// <summary>
        /// call save "All" command in VSTA.
        /// </summary>
        /// <param name="JalnevoProjectIsSaving">flag if the Jalnevo project is being saved</param>
        public void Save(bool JalnevoProjectIsSaving)
        {
            // Without an IDE, Save does nothing and the saved flag keeps its value.
            if (m_DTE != null)
            {

                // The flag is set for the duration of the save command so Command_BeforeExecute
                // skips its scan; the finally resets it even when the save fails.
                m_bJalnevoProjectIsSaving = JalnevoProjectIsSaving;
                try
                {
                    //mark project as saved before saving it
                    if (JalnevoProjectIsSaving)
                    {
                        // The field is written directly, bypassing the property setter, so marking
                        // the add-in saved raises no event.
                        m_bAddInSavedInProject = true;
                    }

                    Utils.CallIDEWithRetryLogic(
                        () =>
                        {
                            m_DTE.ExecuteCommand("File.SaveAll", "");
                        });
                }
                finally
                {
                    m_bJalnevoProjectIsSaving = false;
                }
            }

        }

        /// <summary>
        /// This event is raised immediately before a command executes
        /// </summary>
        /// <param name="Guid">A command generated GUID of the command to execute.</param>
        /// <param name="ID">The command identifier to execute</param>
        /// <param name="CustomIn">A Variant input of arguments</param>
        /// <param name="CustomOut">A Variant output of arguments</param>
        /// <param name="CancelDefault">When returned, allows the user to request that the command not execute (default = false)</param>
        public void Command_FileExitBeforeExecute(string Guid, int ID, object CustomIn, object CustomOut, ref bool CancelDefault)
        {
            try
            {
                // CloseIDE either quits the IDE itself or the user cancelled the close, so the
                // IDE's own exit is always suppressed.
                CloseIDE(EIDECloseMode.AllowCancel);
                CancelDefault = true;
            }
            catch (Exception e)
            {
                // The exception is traced and rethrown, so CancelDefault keeps the value the IDE
                // passed in.
                Trace.WriteLine(e.Message);
                throw e;
            }
        }


        /// <summary>
        /// This event is raised immediately after a command executes
        /// </summary>
        /// <param name="Guid">A command generated GUID of the command to execute.</param>
        /// <param name="ID">The command identifier to execute</param>
        /// <param name="CustomIn">A Variant input of arguments</param>
        /// <param name="CustomOut">A Variant output of arguments</param>
        public void Command_FileSaveAfterExecute(string Guid, int ID, object CustomIn, object CustomOut)
        {
            try
            {
                // Refreshes stored file info using the add-in type and the project file name, for
                // example "Report" for a path ending in "Report.csproj".
                m_StorageManager.UpdateExternalFileInfo(m_AddIn.AddInType, Path.GetFileNameWithoutExtension(m_AddInPath), m_DTE);
            }
            catch (Exception e)
            {
                Trace.WriteLine(e.Message);
                throw e;
            }
            // The save event is raised only after the storage update succeeded; a thrown update
            // skips it.
            m_IDEController.RaiseOnSave(new EventArgs());
        }

        /// <summary>
        /// This event is raised immediately before build begins
        /// </summary>
        /// <param name="Scope">The scope of the build; e.g. SELECTION, PROJECT, or SOLUTION</param>
        /// <param name="Action">The type of build occurring; e.g. Build, Rebuild, Clean, or Deploy</param>
        public void BuildEvents_OnBuildBegin(vsBuildScope Scope, vsBuildAction Action)
        {
            try
            {
                // The snapshot is replaced at each build start; OnBuildDone compares against the
                // most recent one.
                m_DeployInfoBeforeBuild = m_StorageManager.GetDeployInfo();
            }
            catch (Exception e)
            {
                Trace.WriteLine(e.Message);
                throw e;
            }
        }

        /// <summary>
        /// This event is raised after the build is done
        /// </summary>
        /// <param name="Scope">The scope of the build; e.g. SELECTION, PROJECT, or SOLUTION</param>
        /// <param name="Action">The type of build occurring; e.g. Build, Rebuild, Clean, or Deploy</param>
        public void BuildEvents_OnBuildDone(vsBuildScope Scope, vsBuildAction Action)
        {
            try
            {
                // File info is refreshed after every build, whatever its scope or action.
                m_StorageManager.UpdateExternalFileInfo(m_AddIn.AddInType, Path.GetFileNameWithoutExtension(m_AddInPath), m_DTE);

                // The modified event fires only when a snapshot exists and the deploy info has
                // changed since the build began; with no snapshot nothing is compared.
                if (m_DeployInfoBeforeBuild != null && !m_StorageManager.IsSameDeployInfo(m_DeployInfoBeforeBuild))
                {
                    m_IDEController.RaiseOnProjectModified(new EventArgs());
                }
            }
            catch (Exception e)
            {
                Trace.WriteLine(e.Message);
                throw e;
            }
        }

        /// <summary>
        /// This event is raised immediately before a command executes
        /// </summary>
        /// <param name="Guid">A command generated GUID of the command to execute.</param>
        /// <param name="ID">The command identifier to execute</param>
        /// <param name="CustomIn">A Variant input of arguments</param>
        /// <param name="CustomOut">A Variant output of arguments</param>
        /// <param name="CancelDefault">When returned, allows the user to request that the command not execute (default = false)</param>
        public void Command_BeforeExecute(string Guid, int ID, object CustomIn, object CustomOut, ref bool CancelDefault)
        {
            try
            {
                // Skipped while the Jalnevo project is saving, so its own File.SaveAll does not
                // flag the add-in as modified again.
                if ((m_DTE != null) && (m_bJalnevoProjectIsSaving == false))
                {
                    // Each project's Saved flag and each of its top-level items is ANDed into the
                    // property.
                    Projects curProjects = null;
                    Utils.CallIDEWithRetryLogic(
                        () =>
                        {
                            curProjects = m_DTE.Solution.Projects;
                        });
                    foreach (Project curProject in curProjects)
                    {
                        // Going through the setter means the first unsaved entry raises the
                        // modified event once. After that the AND keeps the flag false until
                        // Save(true) writes true again. Example: true, then one unsaved item gives
                        // false with one event; later commands leave it at false with no new
                        // event.
                        AddInSavedInProject = AddInSavedInProject && curProject.Saved;
                        foreach (ProjectItem curItem in curProject.ProjectItems)
                        {
                            Utils.CallIDEWithRetryLogic(
                                () =>
                                {
                                    AddInSavedInProject = AddInSavedInProject && curItem.Saved;
                                });
                        }
                    }
                }
            }
            catch (Exception e)
            {
                Trace.WriteLine(e.Message);
                throw e;
            }
        }

        /// <summary>
        /// This event is raised when the debugger enters run mode
        /// </summary>
        /// <param name="Reason">The cause of the event</param>
        public void DebuggerEvents_OnEnterRunMode(dbgEventReason Reason)
        {
            // Only these two debugger events change the debugging flag.
            m_bDebuggingRunning = true;
        }

        /// <summary>
        /// This event is raised when the debugger enters design mode
        /// </summary>
        /// <param name="Reason">The cause of the event</param>
        public void DebuggerEvents_OnEnterDesignMode(dbgEventReason Reason)
        {
            m_bDebuggingRunning = false;
        }

        #endregion

        /// <summary>
        /// Open pipe for host communication and start pipe thread
        /// </summary>
        private void StartPipe()
        {
            // Clearing the URI keeps the listener loop running until a host sends one.
            m_HostDebugUri = "";
            // A new Guid gives each call its own pipe name, for example "DVSTA_Pipe_" followed by
            // 36 characters.
            m_DebugURIPipeId = "DVSTA_Pipe_" + Guid.NewGuid().ToString();

            // The server side is created here; clients connect later from the listener thread.
            m_DebugURIPipeConnection = new ServerPipeConnection(m_DebugURIPipeId, 1024, 1024, 1024, false);

            m_DebugURIPipeThread = new System.Threading.Thread(this.PipeListenerFunction);
            // A background thread does not keep the process alive at exit while it is blocked
            // waiting for a client.
            m_DebugURIPipeThread.IsBackground = true;
            // The native handle in the thread name links log entries to the pipe instance.
            m_DebugURIPipeThread.Name = "Pipe thread " + m_DebugURIPipeConnection.NativeHandle.ToString();
            m_DebugURIPipeThread.Start();
        }

        /// <summary>
        /// Runs on the pipe thread: each pass waits for one client, reads one message and
        /// disconnects, until a URI has been stored.
        /// </summary>
        private void PipeListenerFunction()
        {
            Logging.LogMessage(Logging.ELogLevel.Debug3, "Thread '" + m_DebugURIPipeThread.Name + "' started");
            // The loop condition is the only exit; it ends once a message starting with "DebugURI"
            // sets m_HostDebugUri.
            while (String.IsNullOrEmpty(m_HostDebugUri))
            {
                try { 
                    m_DebugURIPipeConnection.Connect();
                    Logging.LogMessage(Logging.ELogLevel.Debug3, m_DebugURIPipeId + " listener connected");

                    m_DebugURIPipeConnection.GetState();
                    // Read returns one message per connection; a blank message is ignored and the
                    // loop waits for the next client.
                    string incoming = m_DebugURIPipeConnection.Read();

                    if (incoming.Trim() != "")
                    {
                        Logging.LogMessage(Logging.ELogLevel.Debug3, m_DebugURIPipeId + " listener received: " + incoming);
                        // A non-empty message shorter than eight characters makes Substring throw;
                        // the finally still disconnects, and the exception then ends the thread.
                        if (incoming.Substring(0, 8) == "DebugURI")
                        {
                            // Index 10 skips "DebugURI" and the next two characters, and trailing
                            // ']' are trimmed. Example: "DebugURI [abc]" gives "abc".
                            m_HostDebugUri = incoming.Substring(10).TrimEnd(']');
                        }
                    }

                    Logging.LogMessage(Logging.ELogLevel.Debug3, "Thread '" + m_DebugURIPipeThread.Name + "' ticked");
                    // Sleep(0) gives up the rest of the time slice before the next pass.
                    System.Threading.Thread.Sleep(0);
                }
                finally
                {
                    // Disconnecting after every pass frees the pipe so the next Connect can accept
                    // a new client.
                    m_DebugURIPipeConnection.Disconnect();
                    Logging.LogMessage(Logging.ELogLevel.Debug3, m_DebugURIPipeId + " listener disconnected");
                }
            }
        }

        /// <summary>
        /// Converts the passed object into a string array.
        /// </summary>
        /// <param name="arr">The object to convert.</param>
        public string[] ConvertToStringArray(Object arr)
        {

            // A null input gives null, which callers treat as an empty list.
            if (arr == null)
                return null;

            // The input must be an object[]; another array type throws InvalidCastException. Each
            // element is cast to string, so a non-string element throws and a null element stays
            // null.
            object[] arrObj = (object[])arr;
            string[] str = new string[arrObj.Length];
            for (int i = 0; i < arrObj.Length; i++)
            {
                str[i] = (string)arrObj[i];
            }
            return str;
        }


        /// <summary>
        /// checks if the specified table exists to store debugging information
        /// </summary>
        /// <param name="TableName"></param>
        /// <returns></returns>
        public bool ExistsUserTable(string TableName)
        {
            // Reads the user table list from the connected controller, so m_Controller must be set
            // before this is called.
            string[] tables = ConvertToStringArray(m_Controller.Config.GetUserParameterTableList());

            if (tables != null)
            {
                foreach (string table in tables)
                {
                    // The name match is exact and case-sensitive; a null table list returns false.
                    if (table == TableName) return true;
                }
            }

            return false;
        }

        /// <summary>
        /// This event is raised immediately before a command executes
        /// </summary>
        /// <param name="Guid">A command generated GUID of the command to execute.</param>
        /// <param name="ID">The command identifier to execute</param>
        /// <param name="CustomIn">A Variant input of arguments</param>
        /// <param name="CustomOut">A Variant output of arguments</param>
        /// <param name="CancelDefault">When returned, allows the user to request that the command not execute (default = false)</param>
        public void Command_DebugBeforeExecute(String Guid, int ID, Object CustomIn, Object CustomOut, ref Boolean CancelDefault)
        {
            try
            {
                // Set for the whole handler so Disconnect does not stop the debugger in the middle
                // of this setup; the finally clears it.
                m_bStartDebugEventGuard = true;

                // Listeners are asked to connect when the controller or its Config is missing, and
                // the check is repeated. A handler that connects during RaiseOnConnectionRequired
                // lets debugging continue.
                if ((m_Controller == null) || (m_Controller.Config == null))
                {
                    m_IDEController.RaiseOnConnectionRequired(new EventArgs());
                }

                // Each refusal below shows a message and sets CancelDefault, so the IDE does not
                // start its own debug session.
                if ((m_Controller == null) || (m_Controller.Config == null))
                {
                    string msg = "Not connected. Debugging not possible";
                    MessageBox.Show(msg);
                    CancelDefault = true;
                }
                else if (!ExistsUserTable("VSTADebugging"))
                {
                    string msg = "User table VSTADebugging is missing. Debugging not possible";
                    System.Windows.Forms.MessageBox.Show(msg);
                    CancelDefault = true;
                }
                else if (m_bDebuggingRunning)
                {
                    // A running session is left alone, and the IDE's default command goes ahead.
                    Logging.LogMessage(Logging.ELogLevel.Debug2, "VSTA debugging running, continue...");
                }
                else
                {
                    // Client id resolution: a global session keeps 0. An empty name uses the
                    // current job's client id, or cancels when no job is loaded. A named client
                    // gives 0 when no client database exists, and otherwise is looked up by name.
                    int clientID = 0;
                    if (!m_bIsGlobalClient)
                    {
                        if (String.IsNullOrEmpty(m_ClientName))
                        {
                            if (m_Controller.CurrentJob == null)
                            {
                                string msg = "Warning: AddIn manager is not able to determine the client id, so no debug host can be set";
                                MessageBox.Show(msg);
                                CancelDefault = true;
                                return;
                            }
                            else
                            {
                                clientID = m_Controller.Config.ClientId;
                            }
                        }
                        else
                        {
                            // Without a client database the id stays 0, so only host rows with
                            // client id 0 count as the same client below.
                            if (!m_Controller.Config.ClientDbExists)
                            {
                                clientID = 0;
                            }
                            else { 
                                try
                                {
                                    // A COM error is turned into a message box and a cancelled
                                    // debug start; one specific error code gets the "does not
                                    // exist" text and any other shows its own message.
                                    clientID = m_Controller.Config.GetClientIdByName(m_ClientName);
                                }
                                catch (System.Runtime.InteropServices.COMException e)
                                {
                                    if (e.ErrorCode == -2147220208)
                                    {
                                        System.Windows.Forms.MessageBox.Show("Warning: Client " + m_ClientName + " does not exist in the Jalnevo database. No live debugging will be possible.");
                                        CancelDefault = true;
                                        return;
                                    }
                                    else
                                    {
                                        System.Windows.Forms.MessageBox.Show("Error: " + e.Message);
                                        CancelDefault = true;
                                        return;                                        
                                    }
                                }
                            }
                        }
                    }

                    //get user parameter "VSTADebugging"
                    object debugRows = DebugTableRows.Of(m_Controller.Config.GetUserParameterRowList("VSTADebugging", new object[] { new object[] { "ADDIN_TYPE", "=", Utils.GetNameForAddInType(m_AddIn.AddInType) } }, null, 1000));
                    // The row query selects VSTADebugging rows whose ADDIN_TYPE equals this
                    // add-in's type name; the ids come back as an object array, and a null result
                    // skips the host list.
                    object[] listRows = (System.Object[])debugRows;

                    // The dialog's list is cleared so only the rows read now and the generic wait
                    // entry are offered.
                    SelectDebugHostForm form = new SelectDebugHostForm();
                    form.listHosts.Items.Clear();

                    //read the list of still running hosts from the user parameter table VSTADebugging
                    if (debugRows != null)
                    {
                        // Each row is read column by column; a failure on one row is only traced,
                        // and the remaining rows are still listed.
                        foreach (object row in listRows)
                        {
                            try
                            {
                                int rowId = (int)row;
                                int connectionId = (int)m_Controller.Config.GetUserParameter("VSTADebugging", rowId, "CONNECTION_ID");
                                int hostClientId = (int)m_Controller.Config.GetUserParameter("VSTADebugging", rowId, "CLIENT_ID");
                                string role = (string)m_Controller.Config.GetUserParameter("VSTADebugging", rowId, "ROLE");
                                string comment = (string)m_Controller.Config.GetUserParameter("VSTADebugging", rowId, "COMMENT");
                                string debugURI = (string)m_Controller.Config.GetUserParameter("VSTADebugging", rowId, "DEBUG_URI");
                                string pipeID = (string)m_Controller.Config.GetUserParameter("VSTADebugging", rowId, "PIPE_ID");
                                int processID = (int)m_Controller.Config.GetUserParameter("VSTADebugging", rowId, "PROCESS_ID");

                                // Rows holding a wait marker in DEBUG_URI or a PIPE_ID are waiting
                                // IDE registrations, not live hosts, so they are left out of the
                                // list.
                                if ((debugURI != "-WAITFORNEXTINSTANCEATTACH-") && (debugURI != "-WAITFORNEXTINSTANCESPECIAL-") && String.IsNullOrEmpty(pipeID))
                                {
                                    Logging.LogMessage(Logging.ELogLevel.Debug3, "Debug context available: Conn=" + connectionId + ", Role=" + role + ", Client=" + hostClientId + ", Comment=" + comment + ", URI=" + debugURI + ", PipeId=" + pipeID + ", ProcessId=" + processID + "\r\n");
                                    //role
                                    if ((m_AddIn.AddInType == EAddInType.aitDataScriptAddIn) ||
                                        (m_AddIn.ContainsRole(role)))
                                    {
                                        // A row is listed only if DataScript add-ins are involved
                                        // or the add-in has the row's role. A host with the same
                                        // client id goes into the attach group; one with another
                                        // client goes into the wait group with a wait-marker URI.
                                        // Example: client 5 with a host on client 7 gives "Role -
                                        // Wait for client <name> -".
                                        if (hostClientId == clientID)
                                        {
                                            string roleClient = role;
                                            if (!String.IsNullOrEmpty(comment))
                                            {
                                                roleClient += " [" + comment + "]";
                                            }
                                            // The attach item keeps the row's real DEBUG_URI and
                                            // PROCESS_ID so the later branch can attach to the
                                            // process or set that URI.
                                            DebugListItem attachItem = new
                                                DebugListItem(roleClient, rowId, debugURI, role, processID, DebugMode.Attach);
                                            attachItem.Group = form.listHosts.Groups["grpAttach"];
                                            attachItem.SubItems.Add(m_ClientName + " (" + hostClientId.ToString() + ")");
                                            attachItem.SubItems.Add(connectionId.ToString());
                                            form.listHosts.Items.Add(attachItem);
                                        }
                                        else
                                        {
                                            string hostClientName = "";
                                            // Client 0 is shown as "None (0)", and a failed name
                                            // lookup shows "Lookup error!" rather than dropping
                                            // the row.
                                            if (hostClientId == 0)
                                            {
                                                hostClientName = "None (0)";
                                            }
                                            else
                                            {
                                                try
                                                {
                                                    hostClientName = m_Controller.Config.GetClientNameById(hostClientId) + " (" + hostClientId.ToString() + ")";
                                                }
                                                catch (System.Exception)
                                                {
                                                    hostClientName = "Lookup error!";
                                                }
                                            }
                                            string roleClient = role + " - Wait for client " + m_ClientName + " -";                                                
                                            // The wait item carries the wait marker instead of the
                                            // row's URI, so picking it leads into the wait branch
                                            // rather than an immediate attach.
                                            DebugListItem waitAttachItem = new
                                                DebugListItem(roleClient, rowId, "-WAITFORNEXTINSTANCEATTACH-", role, processID, DebugMode.WaitAttach);
                                            waitAttachItem.Group = form.listHosts.Groups["grpWaitAttach"];
                                            waitAttachItem.SubItems.Add(hostClientName);
                                            waitAttachItem.SubItems.Add(connectionId.ToString());
                                            form.listHosts.Items.Add(waitAttachItem);
                                        }
                                    }
                                }
                            }
                            catch (Exception e)
                            {
                                // Only the trace records the failed row; the dialog shows the
                                // others.
                                Trace.WriteLine(e.Message);
                            }
                        }
                    }

                    { //localize scope
                        // Role names are joined with ';', for example roles A and B give "A;B";
                        // this string is the role of the generic wait entry.
                        string allRoles = "";
                        foreach (RoleEntry role in m_AddIn.Roles)
                        {
                            if (!String.IsNullOrEmpty(allRoles))
                            {
                                allRoles += ";";
                            }
                            allRoles += role.Name;
                        }
                        // The generic entry has row id -1 and process id 0, which sends it into
                        // the wait branch and registers a row without a CONNECTION_ID.
                        DebugListItem item = new
                            DebugListItem("Wait for next component with matching role/client", -1, "-WAITFORNEXTINSTANCEATTACH-", allRoles, 0, DebugMode.WaitAttach);
                        item.Group = form.listHosts.Groups["grpWaitAttach"];
                        form.listHosts.Items.Add(item);
                        // The generic entry was just added, so the list has at least one item and
                        // index 0 exists to preselect.
                        form.listHosts.Items[0].Selected = true;
                        form.BringToFront();
                        if (form.ShowDialog() == DialogResult.OK)
                        {
                            // A real row with a real URI goes to Special or Attach handling; a row
                            // id of -1 or a wait marker goes to the wait branch. Items built above
                            // carry only Attach or WaitAttach, and the dialog decides which item
                            // comes back selected.
                            DebugListItem selectedItem = (DebugListItem) form.listHosts.SelectedItems[0];

                            //respect the debug mode
                            if ((selectedItem.RowId > -1) && 
                                (selectedItem.DebugURI != "-WAITFORNEXTINSTANCEATTACH-") && 
                                (selectedItem.DebugURI != "-WAITFORNEXTINSTANCESPECIAL-"))
                            {
                                // In Special mode the add-in's own build is loaded into the chosen
                                // host, after a warning the user must confirm.
                                if (selectedItem.DebugMode == DebugMode.Special)
                                {
                                    Logging.LogMessage(Logging.ELogLevel.Debug3, "User has choosen debug mode 'Special'");
                                    //the user has selected an existing VSTADebugging row:
                                    //read host debug URI and set the debug info for the next debug session
                                    m_HostDebugUri = (string)m_Controller.Config.GetUserParameter("VSTADebugging", selectedItem.RowId, "DEBUG_URI");
                                    Logging.LogMessage(Logging.ELogLevel.Debug3, "Choosen debug context: " + m_HostDebugUri);
                                    if (System.Windows.Forms.MessageBox.Show("Warning: This functionality will load the current addin code into " +
                                        "the selected component and all events\r\nare raised for this addin code during the debug session " +
                                        "instead of the instead of the addin which is\r\ndeployed with the Jalnevo project (which is already loaded and running).\r\n\r\n" +
                                        "This means that this addin code will have no information about previous events called and the already\r\n" + 
                                        "loaded addin will know nothing about the events raised during the debug session.\r\n\r\n" +
                                        "If you have global variables in your addin and save state information inside the variables this debugging\r\n" +
                                        "mode is not recommended! It is recommended for fast development of event handler code which is using no\r\n" +
                                        "information about previous events only (stateless code).\r\n\r\n\r\n" +
                                        "Tip: The OnAddInInitialized event in the addin is called before debugging starts and can be used to execute\r\n" +
                                        "needed initialisation steps normally done in OnJobLoad, etc. especially for debug and test purposes.", 
                                        "Warning",
                                        System.Windows.Forms.MessageBoxButtons.OKCancel, 
                                        System.Windows.Forms.MessageBoxIcon.Warning) == System.Windows.Forms.DialogResult.OK)
                                    {
                                        // Projects.Item(1) is the first project, since the
                                        // collection is 1-based. The debug info points the IDE's
                                        // debugger launch at the host URI and the built assembly,
                                        // and CancelDefault stays false so the normal debug start
                                        // runs with it.
                                        Project tmpProject = null;
                                        Utils.CallIDEWithRetryLogic(
                                            () =>
                                            {
                                                tmpProject = m_DTE.Solution.Projects.Item(1);
                                            });

                                        IVstaHostAdapter vha = null;
                                        Utils.CallIDEWithRetryLogic(
                                            () =>
                                            {
                                                vha = (IVstaHostAdapter)tmpProject.Extender["VSTAHostAdapter"];
                                            });
                                        Utils.CallIDEWithRetryLogic(
                                            () =>
                                            {
                                               vha.SetDebugInfo(DebugHost.GetVSTADebuggerPath(), "/hostDebugUri:\"" + m_HostDebugUri + "\" /addInPath:\"[$OUTPUT][$ASSEMBLY]\"","");
                                            });
                                    }
                                    else
                                    {
                                        // Declining the warning cancels the debug start without
                                        // changing any project setting.
                                        Logging.LogMessage(Logging.ELogLevel.Debug3, "Debugging aborted by user");
                                        CancelDefault = true;
                                    }
                                }
                                else
                                {
                                    // Attach mode replaces the IDE's own debug start with an
                                    // attach to the chosen host process.
                                    Logging.LogMessage(Logging.ELogLevel.Debug3, "User has choosen debug mode 'Attach'");
                                    //attach to the selected process instead of starting a new debug session
                                    CancelDefault = true;
                                    EnvDTE.Process process = null;
                                    // The local process list is searched by id; if no process
                                    // matches, an exception is thrown, and the outer catch shows
                                    // it and cancels.
                                    foreach (EnvDTE.Process p in m_DTE.Debugger.LocalProcesses)
                                    {
                                        if (p.ProcessID == selectedItem.ProcessId)
                                        {
                                            process = p;
                                        }
                                    }
                                    if (process == null)
                                    {
                                        throw new Exception("Process " + selectedItem.ProcessId + " not found");
                                    }
                                    // Attaching enters debug mode in the IDE through the debugger
                                    // object instead of starting a new session.
                                    process.Attach();
                                }
                            }
                            else
                            {
                                //ask if the addin should be loaded into the selected component...
                                DialogResult choice = DialogResult.OK;
                                // Only WaitSpecial shows a warning that can cancel; WaitAttach
                                // goes on with the default OK.
                                if (selectedItem.DebugMode == DebugMode.WaitSpecial)
                                {
                                    Logging.LogMessage(Logging.ELogLevel.Debug3, "User has choosen debug mode 'WaitSpecial'");
                                    choice = System.Windows.Forms.MessageBox.Show("Warning: This functionality will wait for the next matching component/role and " +
                                        "will load the current addin\r\ncode into the selected component and all events are raised for this addin code during the debug session\r\n" +
                                        "instead of the addin which is deployed with the Jalnevo project.\r\n\r\n" +
                                        "This means that you can debug all startup events of the component (OnStart, OnJobLoad, etc.) and this addin\r\n" +
                                        "code will have all event information. Please keep in mind that the addin which is deployed with the Jalnevo\r\n" +
                                        "project will get all events after you stop your debug session but knows nothing about the events raised\r\n" +
                                        "during the debug session (especially the startup events)!\r\n\r\n" +
                                        "If you have global variables in your addin and save state information inside the variables it is higly\r\n" +
                                        "recommended to stop the component after you stopped your debug session! If your addin only consists of event\r\n" +
                                        "handler code which is using no information about previous events (stateless code) you can safely continue\r\n"+
                                        "without stopping the component.", 
                                        "Warning",
                                        System.Windows.Forms.MessageBoxButtons.OKCancel,
                                        System.Windows.Forms.MessageBoxIcon.Warning);
                                } else {
                                    Logging.LogMessage(Logging.ELogLevel.Debug, "User has choosen debug mode 'WaitAttach'");
                                }

                                if (choice == DialogResult.OK)
                                {
                                    //no row selected, wait until a new host is started
                                    m_HostDebugUri = string.Empty;

                                    // The cleared host URI keeps the wait loop below running until
                                    // the pipe delivers a value or the user cancels. The pipe's
                                    // identifier is stored and written into the wait row's PIPE_ID
                                    // column.
                                    HostProcessCommunication.HostProcessIdentifier debugPipe = HostProcessCommunication.CreateProcessIdentifierProxy();

                                    try
                                    {
                                        // The handshake signal is created before the row is
                                        // registered and set only after a successful attach in
                                        // WaitAttach mode.
                                        var handshake = debugPipe.CreateContinueAddInLoadingSignal();
                                        m_DebugURIPipeId = debugPipe.Identifier;

                                        int rowId;

                                        // For a listed host row, the new row copies that host's
                                        // CONNECTION_ID and PROCESS_ID. The generic entry inserts
                                        // DBNull as the connection and no process id. In both,
                                        // DEBUG_URI gets the wait string for the chosen mode.
                                        if (selectedItem.RowId > -1)
                                        {
                                            int connId = (int)m_Controller.Config.GetUserParameter("VSTADebugging", selectedItem.RowId, "CONNECTION_ID");
                                            object[] rows = new Object[] { new object[] { "CLIENT_ID", clientID },
                                                                       new object[] { "CONNECTION_ID", connId },
                                                                       new object[] { "ADDIN_TYPE", Utils.GetNameForAddInType(m_AddIn.AddInType) },
                                                                       new object[] { "ROLE", selectedItem.Role },
                                                                       new object[] { "COMMENT", "" },
                                                                       new object[] { "DEBUG_URI", DebugHost.GetWaitString(selectedItem.DebugMode) },
                                                                       new object[] { "PIPE_ID", m_DebugURIPipeId },
                                                                       new object[] {"PROCESS_ID", selectedItem.ProcessId}
                                                                     };
                                            // The returned row id is kept so an aborted wait can
                                            // delete exactly this row.
                                            rowId = (int)m_Controller.Config.AddUserParameterTableRow("VSTADebugging", rows);
                                        }
                                        else
                                        {
                                            object[] rows = new Object[] { new object[] { "CLIENT_ID", clientID },
                                                                       new object[] { "CONNECTION_ID", DBNull.Value },
                                                                       new object[] { "ADDIN_TYPE", Utils.GetNameForAddInType(m_AddIn.AddInType) },
                                                                       new object[] { "ROLE", selectedItem.Role },
                                                                       new object[] { "COMMENT", "" },
                                                                       new object[] { "DEBUG_URI", DebugHost.GetWaitString(selectedItem.DebugMode) },
                                                                       new object[] { "PIPE_ID", m_DebugURIPipeId }
                                                                     };
                                            rowId = (int)m_Controller.Config.AddUserParameterTableRow("VSTADebugging", rows);
                                        }

                                        // The pipe starts only after the row exists, so the row
                                        // and pipe id are in the table before anything can be
                                        // received.
                                        debugPipe.Start();

                                        // Reset before the loop so a cancel left over from a
                                        // previous wait does not end this one at once.
                                        m_bCancelWaitForDebugging = false;

                                        // The wait form is shown modeless, and the loop below
                                        // keeps the UI responsive by pumping messages on this
                                        // thread.
                                        WaitDebugForm waitDebugForm = new WaitDebugForm();
                                        waitDebugForm.m_AddInIDEEnvironment = this;
                                        waitDebugForm.ProgressBar.Maximum = 100;
                                        waitDebugForm.Show();

                                        //blocking call...
                                        while (String.IsNullOrEmpty(m_HostDebugUri) && !m_bCancelWaitForDebugging)
                                        {
                                            //ping user to show changes
                                            if (waitDebugForm.ProgressBar.Value < waitDebugForm.ProgressBar.Maximum)
                                            {
                                                // The bar counts up by one per pass and wraps to 0
                                                // after reaching 100, only to show that the wait is
                                                // still alive.
                                                waitDebugForm.ProgressBar.Value += 1;
                                            }
                                            else
                                            {
                                                waitDebugForm.ProgressBar.Value = 0;
                                            }
                                            Application.DoEvents();
                                            Application.DoEvents();
                                            Application.DoEvents();

                                            // Waiting up to 50 ms per pass paces the loop; with no
                                            // signal, a full sweep of the bar, 101 passes, takes
                                            // at least about five seconds.
                                            if (debugPipe.URIReceivedEvent.WaitOne(50))
                                            {
                                                m_HostDebugUri = debugPipe.HostURI;

                                                // A signal with an empty URI resets the event and
                                                // leaves the loop; the empty URI then takes the
                                                // abort path, which deletes the row.
                                                if (String.IsNullOrEmpty(m_HostDebugUri))
                                                {
                                                    debugPipe.URIReceivedEvent.Reset();
                                                    Trace.WriteLine("DVSTAAddInManager::AddInIDEEnvironment: Failed to get valid process id from add-in loading component.");
                                                    break;
                                                }
                                            }                                            
                                        }
                                        // The form is closed on every exit from the loop: URI
                                        // received, cancel, or empty signal.
                                        waitDebugForm.Close();

                                        if (!String.IsNullOrEmpty(m_HostDebugUri))
                                        {
                                            // In WaitAttach mode the received text must be a
                                            // decimal process id; int.Parse throws on anything
                                            // else, and the outer catch handles it.
                                            if (selectedItem.DebugMode == DebugMode.WaitAttach) {
                                                Logging.LogMessage(Logging.ELogLevel.Debug2, "Attach to process: " + m_HostDebugUri);
                                                CancelDefault = true;
                                                {
                                                    EnvDTE.Process process = null;
                                                    // Example: a received "4312" attaches to local
                                                    // process 4312; if it is not in the list, an
                                                    // exception is thrown and the handshake is not set.
                                                    int processId = int.Parse(m_HostDebugUri);
                                                    foreach (EnvDTE.Process p in m_DTE.Debugger.LocalProcesses)
                                                    {
                                                        if (p.ProcessID == processId)
                                                        {
                                                            process = p;
                                                        }
                                                    }
                                                    if (process == null)
                                                    {
                                                        throw new Exception("Process " + processId.ToString() + " not found");
                                                    }                                                    
                                                    process.Attach();
                                                }
                                                // Setting the handshake after the attach lets the
                                                // waiting host continue loading the add-in, now
                                                // under the debugger.
                                                handshake.Set();
                                            } else {
                                                // For the other wait modes the received URI becomes
                                                // the project's debug info, as in Special mode, and
                                                // the IDE's default debug start proceeds.
                                                Logging.LogMessage(Logging.ELogLevel.Debug3, "Choosen debug context: " + m_HostDebugUri);
                                                Project tmpProject = null;
                                                Utils.CallIDEWithRetryLogic(
                                                    () =>
                                                    {
                                                        tmpProject = m_DTE.Solution.Projects.Item(1);
                                                    });

                                                IVstaHostAdapter vha = null;
                                                Utils.CallIDEWithRetryLogic(
                                                    () =>
                                                    {
                                                        vha = (IVstaHostAdapter)tmpProject.Extender["VSTAHostAdapter"];
                                                    });
                                                Utils.CallIDEWithRetryLogic(
                                                    () =>
                                                    {
                                                        vha.SetDebugInfo(DebugHost.GetVSTADebuggerPath(), "/hostDebugUri:\"" + m_HostDebugUri + "\" /addInPath:\"[$OUTPUT][$ASSEMBLY]\"", "");
                                                    });
                                            }
                                        }
                                        else
                                        {
                                            // No URI means the wait was cancelled or failed: the
                                            // debug start is cancelled and the registered wait row
                                            // is removed.
                                            Logging.LogMessage(Logging.ELogLevel.Debug, "Debugging aborted by user");
                                            CancelDefault = true;

                                            // The cancel flag is reset for the next wait.
                                            m_bCancelWaitForDebugging = false;

                                            try
                                            {
                                                // A failed delete is only logged; the row then stays
                                                // in VSTADebugging.
                                                m_Controller.Config.DeleteUserParameterTableRow("VSTADebugging", rowId);
                                            }
                                            catch (Exception)
                                            {
                                                Logging.LogMessage(Logging.ELogLevel.Debug, "Warning: Row " + rowId + " in table VSTADebugging could not be removed");
                                            }
                                        }
                                    }
                                    finally
                                    {
                                        // The pipe proxy is disposed on every path, including
                                        // after exceptions from attach or parsing.
                                        if (debugPipe != null)
                                        {
                                            ((IDisposable)debugPipe).Dispose();
                                        }
                                    }
                                }
                                else
                                {
                                    //user cancelled
                                    Logging.LogMessage(Logging.ELogLevel.Debug, "Debugging aborted by user");
                                    CancelDefault = true;
                                }
                            }
                        }
                        else
                        {
                            //user cancelled
                            Logging.LogMessage(Logging.ELogLevel.Debug, "Debugging aborted by user");
                            CancelDefault = true;
                        }
                    }
                }
            }
            catch (Exception e)
            {
                // Any failure ends here: it is logged, shown to the user, and the IDE's debug
                // start is cancelled.
                Logging.LogMessage(Logging.ELogLevel.Debug, "Debugging aborted due to exception: " + e.Message);
                System.Windows.Forms.MessageBox.Show("Error: " + e.Message);
                CancelDefault = true;
            }
            finally
            {
                // Cleared even after an exception, so Disconnect can stop the debugger again.
                m_bStartDebugEventGuard = false;
            }
        }



    }
}
