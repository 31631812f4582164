/*
 * Hosts a scripting add-in inside the Visual Studio automation model: it keeps the host adapter, a
 * script explorer tool window and a named-pipe listener thread that loads CID files on request.
 * The listener loop connects, reads one message and disconnects each round; a "Use CID" message
 * replaces m_CID with a new CID loaded from the named file, refreshes the explorer and then
 * deletes that file. Calls that touch the explorer control go through Invoke, so the pipe thread
 * never updates the UI directly. Project closing runs its shutdown once: for client add-ins it
 * clears m_Listen and aborts the pipe thread, then closes the tool window.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using System.Threading;

using Zendelor.NamedPipes;
using Microsoft.VisualStudio.Tools.Applications.DesignTime;
using EnvDTE;
using EnvDTE80;
using Microsoft.VisualStudio.CommandBars;

using Zendelor.DCID.Interop;
using EPersistFormat = Zendelor.LibDGraph2.Interop.EPersistFormat;

namespace DVSTAInProcessHost
{
	public partial class InProcessHost : IInProcessHost
	{
		#region Properties
		internal HostAdapter m_HostAdapter;
        internal System.Threading.Thread m_PipeThread;
        internal ServerPipeConnection m_PipeConnection;
		/// <summary>
		/// Loop condition of PipeListener; cleared before the thread is aborted on project closing.
		/// </summary>
		internal bool m_Listen;

		/// <summary>
		/// Replaced by a fresh instance on every "Use CID" message, even when loading it then
		/// fails.
		/// </summary>
		internal CID m_CID;
		internal ConstraintForm m_ConstraintForm;
		
		#endregion

		#region Member variables
		private EnvDTE.Window m_ScriptExplorerToolWindow;

		// ein paar member variablen...
		private bool m_bClosingStarted;

        internal Zendelor.AddIn.AddInManager.EAddInType m_AddInType;
        private string m_AddInName;
        private string m_AddInManagerProcessId;

        private EnvDTE.CommandEvents m_CmdDebugStartEvents = null;
        private EnvDTE.CommandEvents m_CmdDebugStepIntoEvents = null;
        private EnvDTE.CommandEvents m_CmdDebugStepOverEvents = null;
        private EnvDTE.CommandEvents m_CmdBuildBuildSolutionEvents = null;
        private EnvDTE.CommandEvents m_CmdBuildBuildSelectionEvents = null;
        private EnvDTE.CommandEvents m_CmdFileExitEvents = null;
        private EnvDTE.CommandEvents m_CmdFileSaveEvents = null;
        private EnvDTE.CommandEvents m_CmdFileSaveAllEvents = null;

        private CommandBarButton m_ScriptExplorerMenuButton = null;

		#endregion

		#region Constructor
		public InProcessHost()
		{
			m_HostAdapter = null;

			// Guards m_HostAdapter_ProjectClosing so its shutdown steps run only on the first
			// call.
			m_bClosingStarted = false;
		}
		#endregion

		#region Operations of the ScriptExplorer
		/// <summary>
		/// Rebuilds the explorer window rather than reusing it: the old window is closed without
		/// saving, a new tool window hosting the ScriptExplorer class is created and shown, and its
		/// contents are refreshed.
		/// </summary>
		private void commandBarButton_Click(Microsoft.VisualStudio.CommandBars.CommandBarButton Ctrl, ref bool CancelDefault)
		{
			m_ScriptExplorerToolWindow.Close(vsSaveChanges.vsSaveChangesNo);

			DTE2 dte = (DTE2)m_HostAdapter.DTE;
			Windows2 windows2 = (Windows2)dte.Windows;
			// CreateToolWindow2 takes this by ref and writes the hosted control object into it.
			object missing = null;
			// Full path of this assembly's file, from which CreateToolWindow2 loads the
			// ScriptExplorer class.
			string classDir = Assembly.GetExecutingAssembly().Location;
			m_ScriptExplorerToolWindow = windows2.CreateToolWindow2(null, classDir,
				"DVSTAInProcessHost.ScriptExplorer", "Event Explorer",
				"{1486A5DE-B8CB-460f-933F-6DB816F1EDD1}",
				ref missing);

			m_ScriptExplorerToolWindow.Visible = true;

			UpdateScriptExplorer();
		}
		#endregion

		#region Eventbehandler für Hostadapter-Überwachung
		private void BuildEvents_OnBuildBegin(vsBuildScope Scope, vsBuildAction Action)
		{
        }

		private void BuildEvents_OnBuildDone(vsBuildScope Scope, vsBuildAction Action)
		{
        }

		public void Command_DebugBeforeExecute(string Guid, int ID, object CustomIn, object CustomOut, ref bool CancelDefault)
		{
		}

        public void Command_BuildAfterExecute(string Guid, int ID, object CustomIn, object CustomOut)
        {
        }

		public void Command_FileExitBeforeExecute(string Guid, int ID, object CustomIn, object CustomOut, ref bool CancelDefault)
		{
		}

        public void Command_FileSaveAfterExecute(string Guid, int ID, object CustomIn, object CustomOut)
        {
        }

		private void DTEEvents_OnBeginShutdown()
		{
		}

		private void SolutionEvents_AfterClosing()
		{
		}

		private void SolutionEvents_BeforeClosing()
		{
		}

		#endregion

		#region Operations of the HostAdapter
		private void m_HostAdapter_ProjectClosing()
		{
			try
			{
				if (!m_bClosingStarted)
				{
					m_bClosingStarted = true;

					try
					{
                        // Only client add-ins stop the listener here. Clearing m_Listen first ends
                        // the loop at its next check, and Abort breaks out of a pending Connect or
                        // Read; PipeListener catches the resulting ThreadAbortException silently.
                        if (m_AddInType == Zendelor.AddIn.AddInManager.EAddInType.Client)
                        {
                            m_Listen = false;
                            m_PipeThread.Abort();
                        }
                        
						// Skipped if stopping the thread throws; the error is then traced and
						// shown instead.
						m_ScriptExplorerToolWindow.Close(vsSaveChanges.vsSaveChangesNo);

					}
					catch (System.Exception ex)
					{
						Trace.WriteLine(ex.Message);
						MessageBox.Show(ex.Message);
					}
				}
			}
			catch (System.Exception ex)
			{
                Trace.WriteLine("InProcessHost.m_HostAdapter_ProjectClosing error: " + ex.Message);
                MessageBox.Show("InProcessHost.m_HostAdapter_ProjectClosing error: " + ex.Message);
			}
		}
		#endregion

		#region Operations of the PipeListener
		private void PipeListener()
		{
			try
			{
				string recvdata = "";
				while (m_Listen)
				{
					m_PipeConnection.Connect();
					m_PipeConnection.GetState();
					recvdata = m_PipeConnection.Read();
					// Blank messages are ignored, but the connection is still closed below.
					if (recvdata.Trim() != "")
					{
						if (recvdata.StartsWith("Use CID", StringComparison.Ordinal))
						{
							// For a message such as "Use CID [C:\a.zip]", Substring(9) skips "Use
							// CID [" and gives "C:\a.zip]", and TrimEnd then removes the closing
							// bracket, leaving "C:\a.zip".
							string fileName = recvdata.Substring(9);
							fileName = fileName.TrimEnd(new char[] { ']' });

							m_CID = new CID();
                            // Load errors are caught inside this pair, so the busy state is always
                            // cleared again.
                            ShowBusyState(true);
							try
							{
								m_CID.LoadFromFile(fileName, EPersistFormat.kRegistryFormat);
							}
							catch (System.Exception ex)
							{
								Trace.WriteLine("InProcessHost.PipeListener error: " + ex.Message);
								MessageBox.Show("InProcessHost.PipeListener error: " + ex.Message);
							}
                            ShowBusyState(false);

							UpdateScriptExplorer();
							try
							{
								// The file is deleted after loading, whether or not the load
								// worked, except for this one fixed path; delete errors are
								// ignored.
								if (fileName != @"C:\VSTA_CID.zip")
								{
									System.IO.File.Delete(fileName);
								}
							}
							catch (System.Exception)
							{
							}
						}
					}
					// Closes each connection so the next round's Connect starts from a
					// disconnected pipe.
					m_PipeConnection.Disconnect();
				}
			}
			catch (ThreadAbortException)
			{
				// closing the project stops the listener this way; that is no error
			}
			catch (System.Exception ex)
			{
				// Any other error ends the loop, and with it the listener thread.
				Trace.WriteLine("InProcessHost.PipeListener error: " + ex.Message);
				MessageBox.Show("InProcessHost.PipeListener error: " + ex.Message);
			}
		}
		#endregion

		#region Operations of the ScriptExplorer
		/// <summary>
		/// Both delegates match their methods' signatures so a method can re-invoke itself on the
		/// explorer's UI thread.
		/// </summary>
		private delegate void UpdateScriptExplorerBusy(bool busy);

		private delegate void UpdateScriptExplorerCallback();

		/// <summary>
		/// Called from the pipe thread, InvokeRequired is true and Invoke runs this same method
		/// synchronously on the explorer's thread, where the else branch calls UpdateConfig. Does
		/// nothing while no explorer exists.
		/// </summary>
		private void UpdateScriptExplorer()
		{
            try
            {
                if (DataSingleton.Explorer != null)
                {
                    if (DataSingleton.Explorer.InvokeRequired)
                    {
                        UpdateScriptExplorerCallback d = new UpdateScriptExplorerCallback(UpdateScriptExplorer);
                        DataSingleton.Explorer.Invoke(d, new object[] { });
                    }
                    else
                    {
                        DataSingleton.Explorer.UpdateConfig("");
                    }
                }
            }
			catch (System.Exception ex)
			{
                Trace.WriteLine("InProcessHost.UpdateScriptExplorer error: " + ex.Message);
				MessageBox.Show("InProcessHost.UpdateScriptExplorer error: " + ex.Message);
			}
		}

		/// <summary>
		/// Same marshalling pattern as UpdateScriptExplorer, but failures are only traced and never
		/// shown in a message box.
		/// </summary>
		private void ShowBusyState(bool busy)
		{
			try
			{
                if (DataSingleton.Explorer == null)
                    return;
                
                if (DataSingleton.Explorer.InvokeRequired)
                {
                    UpdateScriptExplorerBusy d = new UpdateScriptExplorerBusy(ShowBusyState);
                    DataSingleton.Explorer.Invoke(d, new object[] { busy });
                }
                else
                {
                    DataSingleton.Explorer.ShowBusyState(busy);
                }
			}
			catch (System.Exception ex)
			{
                Trace.WriteLine("InProcessHost.ShowBusyState error: " + ex.Message);
			}
		}
		#endregion
	}
}
