/*
 * Connects to Visual Studio's automation events (debugger mode changes, build begin and end, and
 * selected commands) and forwards each one to an AddInIDEEnvironment after writing a Debug3 log
 * line. HookEvents must run before UnhookEvents, because unhooking removes exactly the event
 * objects and delegate instances that hooking stored in fields. Every access to the DTE object
 * model is wrapped in its own Utils.CallIDEWithRetryLogic call. The helper decides nothing itself:
 * cancel flags are passed by ref so the environment can stop a command.
 */
using System;

using EnvDTE;
using System.Diagnostics;

namespace Zendelor.AddIn.AddInManager
{
	/// <summary>
	/// helps to detect events in IDE
	/// </summary>
	class IDEEventHookHelper
	{
		/// <summary>
		/// Receiver of every forwarded event; set once in the constructor.
		/// </summary>
		AddInIDEEnvironment m_AddInIDEEnvironment;

		/// <summary>
		/// Both stay empty until HookEvents supplies them; m_Context appears only in the log lines
		/// of the debugger and build handlers.
		/// </summary>
		DTE m_DTE;
		string m_Context;

		/// <summary>
		/// When true, Command_BeforeExecute looks up the command's name for its log line; the
		/// constructor sets it false and nothing in this class changes it.
		/// </summary>
		bool m_ShowCommandNames = false;

		/// <summary>
		/// Event source objects are kept in fields so they stay referenced while hooked and
		/// UnhookEvents can reach the same instances.
		/// </summary>
		CommandEvents m_CmdDebugStartEvents;
		CommandEvents m_CmdDebugStepIntoEvents;
		CommandEvents m_CmdDebugStepOverEvents;
		CommandEvents m_CmdFileExitEvents;
		CommandEvents m_CmdFileSaveEvents;
		CommandEvents m_CmdFileSaveAllEvents;
		CommandEvents m_CmdAllEvents;
		DebuggerEvents m_DebuggerEvents;
		BuildEvents m_BuildEvents;

		/// <summary>
		/// Delegates are stored, not recreated, because removing a handler needs the same delegate
		/// that was added.
		/// </summary>
		_dispDebuggerEvents_OnEnterRunModeEventHandler m_OnEnterRunModeEventHandler;
		_dispDebuggerEvents_OnEnterDesignModeEventHandler m_OnEnterDesignModeEventHandler;
		_dispBuildEvents_OnBuildBeginEventHandler m_OnBuildBeginEventHandler;
		_dispBuildEvents_OnBuildDoneEventHandler m_OnBuildDoneEventHandler;

		/// <summary>
		/// This one delegate is attached to three commands: Debug.Start, Debug.StepInto and
		/// Debug.StepOver.
		/// </summary>
		_dispCommandEvents_BeforeExecuteEventHandler m_DebugBeforeExecuteEventHandler;
		_dispCommandEvents_BeforeExecuteEventHandler m_FileExitBeforeExecuteEventHandler;
		/// <summary>
		/// This one delegate is attached to both File.SaveSelectedItems and File.SaveAll.
		/// </summary>
		_dispCommandEvents_AfterExecuteEventHandler m_FileSaveAfterExecuteEventHandler;
		_dispCommandEvents_BeforeExecuteEventHandler m_CommandBeforeExecuteEventHandler;

		/// <summary>
		///  Object constructor.
		/// </summary>
		internal IDEEventHookHelper(AddInIDEEnvironment env)
			: base()
		{
			// Only the environment is known here; the DTE and the context label arrive later
			// through HookEvents.
			m_AddInIDEEnvironment = env;

			m_DTE = null;
			m_Context = "";
			m_ShowCommandNames = false;
		}

		///	<summary>
		///	  Hooks an event handler to object's events. 
		///	</summary>
		public void HookEvents(DTE IDE, string Context)
		{
			// Get the events objects and hook the event handlers to them
			m_DTE = IDE;
			// The context is only a label that appears in the log output.
			m_Context = Context;

            // Each step below gets its own retry wrapper, so each event object is fetched before a
            // handler is attached to it.
            Utils.CallIDEWithRetryLogic(delegate() { m_DebuggerEvents = m_DTE.Events.DebuggerEvents; });
            Utils.CallIDEWithRetryLogic(delegate() { m_OnEnterRunModeEventHandler = new _dispDebuggerEvents_OnEnterRunModeEventHandler(DebuggerEvents_OnEnterRunMode); });
            Utils.CallIDEWithRetryLogic(delegate() { m_DebuggerEvents.OnEnterRunMode += m_OnEnterRunModeEventHandler; });
            Utils.CallIDEWithRetryLogic(delegate() { m_OnEnterDesignModeEventHandler = new _dispDebuggerEvents_OnEnterDesignModeEventHandler(DebuggerEvents_OnEnterDesignMode); });
            Utils.CallIDEWithRetryLogic(delegate() { m_DebuggerEvents.OnEnterDesignMode += m_OnEnterDesignModeEventHandler; });



            // Build events follow the same fetch, create and attach order as the debugger events.
            Utils.CallIDEWithRetryLogic(delegate() { m_BuildEvents = m_DTE.Events.BuildEvents; });
            Utils.CallIDEWithRetryLogic(delegate() { m_OnBuildBeginEventHandler = new _dispBuildEvents_OnBuildBeginEventHandler(BuildEvents_OnBuildBegin); });
            Utils.CallIDEWithRetryLogic(delegate() { m_BuildEvents.OnBuildBegin += m_OnBuildBeginEventHandler; });
            Utils.CallIDEWithRetryLogic(delegate() { m_OnBuildDoneEventHandler = new _dispBuildEvents_OnBuildDoneEventHandler(BuildEvents_OnBuildDone); });
            Utils.CallIDEWithRetryLogic(delegate() { m_BuildEvents.OnBuildDone += m_OnBuildDoneEventHandler; });

            // Reused for every command lookup below; each command is resolved by name, and then
            // its Guid and ID select that command's events object.
            Command cmd = null;

            Utils.CallIDEWithRetryLogic(delegate() { cmd = m_DTE.Commands.Item("Debug.Start", 0); });
            Utils.CallIDEWithRetryLogic(delegate() { m_CmdDebugStartEvents = (CommandEvents)m_DTE.Events.get_CommandEvents(cmd.Guid, cmd.ID); });
            Utils.CallIDEWithRetryLogic(delegate() { m_DebugBeforeExecuteEventHandler = new _dispCommandEvents_BeforeExecuteEventHandler(Command_DebugBeforeExecute); });
            Utils.CallIDEWithRetryLogic(delegate() { m_CmdDebugStartEvents.BeforeExecute += m_DebugBeforeExecuteEventHandler; });

            // StepInto and StepOver reuse the delegate created for Debug.Start, so all three end
            // up in Command_DebugBeforeExecute.
            Utils.CallIDEWithRetryLogic(delegate() { cmd = m_DTE.Commands.Item("Debug.StepInto", 0); });
            Utils.CallIDEWithRetryLogic(delegate() { m_CmdDebugStepIntoEvents = (CommandEvents)m_DTE.Events.get_CommandEvents(cmd.Guid, cmd.ID); });
            Utils.CallIDEWithRetryLogic(delegate() { m_CmdDebugStepIntoEvents.BeforeExecute += m_DebugBeforeExecuteEventHandler; });
            Utils.CallIDEWithRetryLogic(delegate() { cmd = m_DTE.Commands.Item("Debug.StepOver", 0); });
            Utils.CallIDEWithRetryLogic(delegate() { m_CmdDebugStepOverEvents = (CommandEvents)m_DTE.Events.get_CommandEvents(cmd.Guid, cmd.ID); });
            Utils.CallIDEWithRetryLogic(delegate() { m_CmdDebugStepOverEvents.BeforeExecute += m_DebugBeforeExecuteEventHandler; });

            // A before-execute hook on File.Exit lets the environment cancel the exit through
            // CancelDefault.
            Utils.CallIDEWithRetryLogic(delegate() { cmd = m_DTE.Commands.Item("File.Exit", 0); });
            Utils.CallIDEWithRetryLogic(delegate() { m_CmdFileExitEvents = (CommandEvents)m_DTE.Events.get_CommandEvents(cmd.Guid, cmd.ID); });
            Utils.CallIDEWithRetryLogic(delegate() { m_FileExitBeforeExecuteEventHandler = new _dispCommandEvents_BeforeExecuteEventHandler(Command_FileExitBeforeExecute); });
            Utils.CallIDEWithRetryLogic(delegate() { m_CmdFileExitEvents.BeforeExecute += m_FileExitBeforeExecuteEventHandler; });

            // Save commands are hooked after execution, so the handler runs once the save has
            // already happened.
            Utils.CallIDEWithRetryLogic(delegate() { cmd = m_DTE.Commands.Item("File.SaveSelectedItems", 0); });
            Utils.CallIDEWithRetryLogic(delegate() { m_CmdFileSaveEvents = (CommandEvents)m_DTE.Events.get_CommandEvents(cmd.Guid, cmd.ID); });
            Utils.CallIDEWithRetryLogic(delegate() { m_FileSaveAfterExecuteEventHandler = new _dispCommandEvents_AfterExecuteEventHandler(Command_FileSaveAfterExecute); });
            Utils.CallIDEWithRetryLogic(delegate() { m_CmdFileSaveEvents.AfterExecute += m_FileSaveAfterExecuteEventHandler; });

            Utils.CallIDEWithRetryLogic(delegate() { cmd = m_DTE.Commands.Item("File.SaveAll", 0); });
            Utils.CallIDEWithRetryLogic(delegate() { m_CmdFileSaveAllEvents = (CommandEvents)m_DTE.Events.get_CommandEvents(cmd.Guid, cmd.ID); });
            Utils.CallIDEWithRetryLogic(delegate() { m_CmdFileSaveAllEvents.AfterExecute += m_FileSaveAfterExecuteEventHandler; });

            // A null Guid with ID 0 requests events for every command, so Command_BeforeExecute
            // also fires for the commands hooked individually above, alongside their own handlers.
            Utils.CallIDEWithRetryLogic(delegate() { m_CmdAllEvents = (CommandEvents)m_DTE.Events.get_CommandEvents(null, 0); });
            Utils.CallIDEWithRetryLogic(delegate() { m_CommandBeforeExecuteEventHandler = new _dispCommandEvents_BeforeExecuteEventHandler(Command_BeforeExecute); });
            Utils.CallIDEWithRetryLogic(delegate() { m_CmdAllEvents.BeforeExecute += m_CommandBeforeExecuteEventHandler; });
		}

		/// <summary>
		/// Detaches every handler that HookEvents attached, using the stored objects and delegates;
		/// it expects HookEvents to have run, since the fields are null before that.
		/// </summary>
		public void UnhookEvents()
		{
			// The debugger and build handlers are removed first, then the command handlers, in the
			// same order that HookEvents attached them.
			Utils.CallIDEWithRetryLogic(delegate() { m_DebuggerEvents.OnEnterRunMode -= m_OnEnterRunModeEventHandler; });
			Utils.CallIDEWithRetryLogic(delegate() { m_DebuggerEvents.OnEnterDesignMode -= m_OnEnterDesignModeEventHandler; });
			Utils.CallIDEWithRetryLogic(delegate() { m_BuildEvents.OnBuildBegin -= m_OnBuildBeginEventHandler; });
			Utils.CallIDEWithRetryLogic(delegate() { m_BuildEvents.OnBuildDone -= m_OnBuildDoneEventHandler; });

			Utils.CallIDEWithRetryLogic(delegate() { m_CmdDebugStartEvents.BeforeExecute -= m_DebugBeforeExecuteEventHandler; });
			Utils.CallIDEWithRetryLogic(delegate() { m_CmdDebugStepIntoEvents.BeforeExecute -= m_DebugBeforeExecuteEventHandler; });
			Utils.CallIDEWithRetryLogic(delegate() { m_CmdDebugStepOverEvents.BeforeExecute -= m_DebugBeforeExecuteEventHandler; });
			Utils.CallIDEWithRetryLogic(delegate() { m_CmdFileExitEvents.BeforeExecute -= m_FileExitBeforeExecuteEventHandler; });
			Utils.CallIDEWithRetryLogic(delegate() { m_CmdFileSaveEvents.AfterExecute -= m_FileSaveAfterExecuteEventHandler; });
			Utils.CallIDEWithRetryLogic(delegate() { m_CmdFileSaveAllEvents.AfterExecute -= m_FileSaveAfterExecuteEventHandler; });
			Utils.CallIDEWithRetryLogic(delegate() { m_CmdAllEvents.BeforeExecute -= m_CommandBeforeExecuteEventHandler; });
		}

		/// <summary>
		/// CancelDefault is passed on by ref, so the environment's choice decides whether the debug
		/// command goes ahead.
		/// </summary>
		public void Command_DebugBeforeExecute(string Guid, int ID, object CustomIn, object CustomOut, ref bool CancelDefault)
		{
			Logging.LogMessage(Logging.ELogLevel.Debug3, "Command_DebugBeforeExecute (GUID=" + Guid + ", ID=" + ID + ") called");
			m_AddInIDEEnvironment.Command_DebugBeforeExecute(Guid, ID, CustomIn, CustomOut, ref CancelDefault);
		}


		/// <summary>
		/// Forwards the exit request with CancelDefault by ref, so the environment can keep the IDE
		/// open.
		/// </summary>
		public void Command_FileExitBeforeExecute(string Guid, int ID, object CustomIn, object CustomOut, ref bool CancelDefault)
		{
			Logging.LogMessage(Logging.ELogLevel.Debug3, "Command_FileExitBeforeExecute (GUID=" + Guid + ", ID=" + ID + ") called");
			m_AddInIDEEnvironment.Command_FileExitBeforeExecute(Guid, ID, CustomIn, CustomOut, ref CancelDefault);
		}

		/// <summary>
		/// Runs after either save command finishes; it has no cancel flag because the command has
		/// already executed.
		/// </summary>
		public void Command_FileSaveAfterExecute(string Guid, int ID, object CustomIn, object CustomOut)
		{
			Logging.LogMessage(Logging.ELogLevel.Debug3, "Command_FileSaveAfterExecute (GUID=" + Guid + ", ID=" + ID + ") called");
			m_AddInIDEEnvironment.Command_FileSaveAfterExecute(Guid, ID, CustomIn, CustomOut);
		}

		/// <summary>
		/// Called when the debugger enters run mode; the reason is passed on unchanged.
		/// </summary>
		public void DebuggerEvents_OnEnterRunMode(dbgEventReason Reason)
		{
			Logging.LogMessage(Logging.ELogLevel.Debug3, "### EventTest: DebuggerEvents_OnEnterRunMode for " + m_Context + " called ###");
			m_AddInIDEEnvironment.DebuggerEvents_OnEnterRunMode(Reason);
		}

		/// <summary>
		/// Called when the debugger returns to design mode, for example after debugging stops.
		/// </summary>
		public void DebuggerEvents_OnEnterDesignMode(dbgEventReason Reason)
		{
			Logging.LogMessage(Logging.ELogLevel.Debug3, "### EventTest: DebuggerEvents_OnEnterDesignMode for " + m_Context + " called ###");
			m_AddInIDEEnvironment.DebuggerEvents_OnEnterDesignMode(Reason);
		}

		/// <summary>
		/// Runs for every IDE command. It picks one of three log forms and then always forwards the
		/// call, including the by-ref cancel flag.
		/// </summary>
		public void Command_BeforeExecute(string Guid, int ID, object CustomIn, object CustomOut, ref bool CancelDefault)
		{
			if (m_ShowCommandNames && m_DTE != null)
			{
				try
				{
					Command cmd = null;

					// The name lookup uses the same Guid and ID the event reported; if the lookup
					// or the name read throws, the catch below logs the error and falls back to
					// the plain GUID/ID line.
					Utils.CallIDEWithRetryLogic(delegate() { cmd = m_DTE.Commands.Item(Guid, ID); });
					Logging.LogMessage(Logging.ELogLevel.Debug3, "Command_BeforeExecute for " + cmd.Name + " (GUID=" + Guid + ", ID=" + ID + ") called");
				}
				catch (Exception e)
				{
					Logging.LogMessage(Logging.ELogLevel.Debug, "Exception during accessing DTE: " + e.Message);
					Logging.LogMessage(Logging.ELogLevel.Debug3, "Command_BeforeExecute (GUID=" + Guid + ", ID=" + ID + ") called");
				}
			}
			else
			{
				Logging.LogMessage(Logging.ELogLevel.Debug3, "Command_BeforeExecute (GUID=" + Guid + ", ID=" + ID + ") called");
			}
			m_AddInIDEEnvironment.Command_BeforeExecute(Guid, ID, CustomIn, CustomOut, ref CancelDefault);
		}

		/// <summary>
		/// Private, like OnBuildDone, because only the delegates created in HookEvents call it.
		/// </summary>
		private void BuildEvents_OnBuildBegin(vsBuildScope Scope, vsBuildAction Action)
		{
			Logging.LogMessage(Logging.ELogLevel.Debug3, "### EventTest: OnBuildBegin for " + m_Context + " ###");
			m_AddInIDEEnvironment.BuildEvents_OnBuildBegin(Scope, Action);
		}

		private void BuildEvents_OnBuildDone(vsBuildScope Scope, vsBuildAction Action)
		{
			Logging.LogMessage(Logging.ELogLevel.Debug3, "### EventTest: OnBuildDone for " + m_Context + " ###");
			m_AddInIDEEnvironment.BuildEvents_OnBuildDone(Scope, Action);
		}
	}
}
