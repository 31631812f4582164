/*
 * Drives a Worker from a Windows Forms window. Connecting builds a Worker from a registry profile
 * chosen by the Fake switch and chkWOM, opens a private send queue and fills the client list. Long
 * jobs (one loop pass, a batch update or continuous loops) run on a single background thread held
 * in _oThread, and timer1 checks each tick until that thread ends, then restores the controls and
 * disconnects if _bThreadDisconnect is set. Expert-mode controls post XML command messages to the
 * listen queue and read replies from the send queue. Log text from the worker and the form is
 * marshalled onto the UI thread before it is appended to txtDebug.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using Zendelor.LibDGraph2.Interop;
using System.Xml;
using BRAROZO.X4D.DBTools;
using Environment=System.Environment;
using Thread=System.Threading.Thread;

namespace BRAROZO.X4D.DBManager
{
	public class frmMain : Form
	{
		#region fields

		/// <summary>
		/// Null while disconnected. connect throws into its own catch when this is already set, and
		/// disconnect disposes it and clears it.
		/// </summary>
		private Worker _oWorker;
		private string _sWorkDir;
		/// <summary>
		/// Private queue created on connect. Send names it as the reply queue, and Receive reads
		/// from it, returning early while it is 0.
		/// </summary>
		private int _iSendQueueId;
		/// <summary>
		/// Target queue for Send. It is taken from the worker on the first connect while it is
		/// still 0, changed through txtQueueId, and reset on disconnect only if it still equals the
		/// worker's own queue.
		/// </summary>
		private int _iListenQueueId;
		/// <summary>
		/// Holds at most one job at a time. Non-null means a job is running, or has finished but
		/// has not yet been reaped by timer1_Tick.
		/// </summary>
		private Thread _oThread;
		/// <summary>
		/// Tells timer1_Tick which kind of job ended, so that the loop buttons are re-enabled only
		/// after a Looping job.
		/// </summary>
		private ThreadType _eThreadType;
		/// <summary>
		/// Set by btnLoop_Click or by SingleLoop when Loop returns false. timer1_Tick disconnects
		/// once the thread ends and then clears this flag.
		/// </summary>
		private bool _bThreadDisconnect;
		/// <summary>
		/// _sClient and _bBuild are copied from the controls on the UI thread before DoUpdate
		/// starts, so the job thread reads fields instead of controls.
		/// </summary>
		private string _sClient;
		private bool _bBuild;

		private IContainer components;
		private TextBox txtDebug;
		private Button btnConnect;
		private CheckBox chkWOM;
		private Button btnDisconnect;
		private Button btnGetClientList;
		private GroupBox grpClient;
		private Label labelClient;
		private Button btnUpdate;
		private CheckBox chkRebuild;
		private GroupBox GrpCommand;
		private Button btnSend;
		private TextBox txtData;
		private Label label2;
		private ComboBox cmbClient;
		private TextBox txtQueueId;
		private Label label4;
		private ComboBox cmbCommand;
		private Button btnReceive;
		private Label lblLastUpdate;
		private Label lblState;
		private Label lblLastCheck;
		private Label label1;
		private TextBox txtPollingInterval;
		private Label lblRoot;
		private Label lblSrc;
		private Label lblDst;
		private Label lblTmp;
		private Label label5;
		private Label label8;
		private Label label7;
		private Label label6;
		private Label lblShare;
		private Button btnCheckRequest;
		private System.Windows.Forms.Timer timer1;
		private TextBox txtDebugLevel;
		private Button btnLoop;
		private Button btnLoopStep;
		private Button btnBreak;
		private GroupBox grpLoop;
		private Label lblDebug;

		#endregion

		#region GUI support methods

		private enum ThreadType
		{
			Nothing,
			Simple,
			Looping,
		}

		/// <summary>
		/// Shows the exception details in a modal box. A null or empty function name leaves only
		/// the application title as the caption.
		/// </summary>
		private void MsgBox(Exception e, string csFunction)
		{
			if (string.IsNullOrEmpty(csFunction))
				csFunction = "EvvaTro DBManager";
			else
				csFunction = "EvvaTro DBManager::" + csFunction;
			MessageBox.Show(
				"Exception: " + e.Message + Environment.NewLine +
				"Source: " + e.Source + Environment.NewLine +
				"Stack trace: " + e.StackTrace.ToString(),
				csFunction);
		}

		/// <summary>
		/// Writes a blank separator line, then the start time, machine and user, to trace output.
		/// </summary>
		private void initLog()
		{
			try {
				mylog("");
				mylog("Started at " + DateTime.Now.ToString());
				mylog("Started on " + Environment.MachineName + " by " + Environment.UserDomainName + "\\" + Environment.UserName);
			}
			catch (Exception e) {
				MsgBox(e, "initLog");
			}
		}

		/// <summary>
		/// Trace-only variant that never touches the form.
		/// </summary>
		private void mydebug_st(string src, string msg)
		{
			Utils.SafeTrace(src, msg);
		}

		private void mydebug(string msg)
		{
			mydebug(null, msg);
		}

		/// <summary>
		/// Can be called from any thread, including the worker's OnLogMessage event. It traces at
		/// once, and when called off the UI thread it posts the text box update with BeginInvoke,
		/// so the caller does not wait for the UI.
		/// </summary>
		private void mydebug(string src, string msg)
		{
			Utils.SafeTrace(src, msg);
			if (string.IsNullOrEmpty(src))
				Trace.WriteLine("GUI: " + msg);
			else
				Trace.WriteLine("EvvaTro DBManager::" + src + ": " + msg);

			if (InvokeRequired) {
				BeginInvoke(new mydebugDelegate(mydebug_), src, msg);
			} else {
				mydebug_(src, msg);
			}
		}

		private delegate void mydebugDelegate(string src, string msg);

		private void mydebug_(string src, string msg)
		{
			try {
				// Make 'all' newlines windows style,
				// regardless of what a message provides ...
				msg = msg.Replace(Environment.NewLine, "\n");
				// Example: "a\r\nb\nc" becomes "a\nb\nc" after the first step and "a\r\nb\r\nc"
				// after this one. Running only this step would turn an existing "\r\n" into
				// "\r\r\n".
				msg = msg.Replace("\n", Environment.NewLine);
				// A posted call can run after the form has closed, so disposed controls are
				// skipped.
				if (IsDisposed || Disposing || txtDebug.IsDisposed)
					return;
				// In silent mode only messages with a source are shown, and all of them get the
				// same "- " prefix. Otherwise unsourced messages get "* " and the rest get "src:
				// ".
				if (Program.Switch.Silent) {
					// only trace if there is a source
					if (string.IsNullOrEmpty(src))
						return;
					src = "- ";
				} else if (string.IsNullOrEmpty(src)) {
					src = "* ";
				} else {
					src += ": ";
				}

				txtDebug.AppendText(Environment.NewLine + src + msg);
				txtDebug.ScrollToCaret();
				txtDebug.Refresh();
			} catch (Exception ex) {
				MsgBox(ex, null);
			}
		}

		/// <summary>
		/// Primitive logging function.
		/// </summary>
		/// <param name="msg">Message</param>
		private void mylog(string msg)
		{
			// If a trace listener fails, the failure is written straight into txtDebug rather than
			// through mydebug.
			try {
				Trace.WriteLine("EvvaTro DBManager: " + msg);
			} catch (Exception e) {
				if (IsDisposed || Disposing || txtDebug.IsDisposed)
					return;
				txtDebug.Text = txtDebug.Text +
					"\r\nmylog: Exception: " + e.Message +
					Environment.NewLine + "Source: " + e.Source +
					Environment.NewLine + "Stack trace: " + e.StackTrace.ToString();
				txtDebug.ScrollToCaret();
			}
		}

		#endregion

		#region GUI initialization

		/// <summary>
		/// _sWorkDir is read here for later use by connect. InitializeComponent must run before
		/// RefreshState and the combo setup touch any controls.
		/// </summary>
		public frmMain()
		{
			_sWorkDir = Program.Switch.WorkingDir;
			InitializeComponent();

			initLog();
			RefreshState();
			cmbCommand.Items.Add("Update");
			cmbCommand.Items.Add("SetPolling");
			cmbCommand.Items.Add("Rebuild");
			cmbCommand.Items.Add("Terminate");
			cmbCommand.Items.Add("SetDebugLevel");
			cmbCommand.Items.Add("SetShare");
			cmbCommand.Items.Add("SrcPath");
			cmbCommand.Items.Add("DstPath");
			cmbCommand.Items.Add("TmpPath");
			cmbCommand.Items.Add("DBPath");
			cmbCommand.Items.Add("Reset");
			cmbCommand.Items.Add("ResetAll");
			cmbCommand.Items.Add("UpdateUnknown");
			cmbCommand.SelectedIndex = 0;
			// The box shows the level plus one; connect and txtDebugLevel_TextChanged subtract one
			// again. For example, a switch DebugLevel of 2 is displayed as "3".
			txtDebugLevel.Text = (Program.Switch.DebugLevel+1).ToString();
			if (!Program.Switch.ExpertMode) {
				// Outside expert mode RefreshState hides the command group, so the client group is
				// stretched to the command group's right edge.
				grpClient.Width = GrpCommand.Width + GrpCommand.Left - grpClient.Left;
			}
		}

		private void frmMain_Load(object sender, EventArgs e)
		{
		}

		#endregion

		#region private methods

		/// <summary>
		/// Returns true once the worker is connected, both queues are known and the client list is
		/// filled. Any exception, or false from Connect, tears everything down through disconnect
		/// and returns false.
		/// </summary>
		private bool connect()
		{
			try {
				if (_oWorker != null)
					throw new InvalidOperationException("worker already connected");

				string sProfile;

				Cursor = Cursors.WaitCursor;
				// The Fake switch decides first; otherwise chkWOM chooses between the two manager
				// profiles.
				sProfile = Program.Switch.Fake ? @"\HKEY_LOCAL_MACHINE\Software\Zendelor\Jalnevo\DCore\Profiles\\DBControl\DBControl_WOM" :
					@"\HKEY_LOCAL_MACHINE\Software\Zendelor\Jalnevo\DCore\Profiles\DBManager\" + (chkWOM.Checked ? "DBMgr_WOM" : "DBMgr_FS");
				timer1.Enabled = false;
				mydebug("Starting with profile " + sProfile);
				_oWorker = new Worker(sProfile);
				_oWorker.OnLogMessage += mydebug;
				// Subtracts the one added for display. An empty box makes int.Parse throw, which
				// lands in the catch and disconnects.
				_oWorker.DebugLevel = int.Parse(txtDebugLevel.Text) - 1;
				// Only the file-system profile gets a working directory: the switch value, else an
				// fs folder next to the executable, else the folder two levels up when that folder
				// holds an fs folder. Example: for an exe in X\bin\Debug with X\fs present,
				// _sWorkDir becomes X.
				if (!chkWOM.Checked) {
					if (string.IsNullOrEmpty(_sWorkDir)) {
						string sAppDir = Path.GetDirectoryName(Application.ExecutablePath);
						if (Directory.Exists(Path.Combine(sAppDir, "fs")))
							_sWorkDir = Path.Combine(sAppDir, "fs");
						else if (Directory.Exists(Path.Combine(sAppDir, @"..\..\fs")))
							_sWorkDir = new DirectoryInfo(Path.Combine(sAppDir, @"..\..")).FullName;
					}
					if (!string.IsNullOrEmpty(_sWorkDir)) {
						_oWorker.ExtendedProperties.Add("ChDir", _sWorkDir);
					}
				}
				if (!_oWorker.Connect()) {
					disconnect();
					return false;
				}

				// A non-zero listen queue chosen earlier is kept across reconnects. Otherwise the
				// worker's own queue is used, and the box shows GetQueueId's answer.
				if (_iListenQueueId == 0) {
					_iListenQueueId = _oWorker.QueueId;
					txtQueueId.Text = GetQueueId().ToString();
				}

				// Replies to Send arrive on this queue and are read by Receive.
				_iSendQueueId = _oWorker.CreatePrivateQueue("SendQueue");

				RefreshClientList();

				return true;
			} catch (Exception e) {
				mydebug("connect", "exception\r\n" + e.ToString());
				disconnect();
				return false;
			} finally {
				Cursor = Cursors.Default;
			}
		}

		/// <summary>
		/// Can be called when nothing is connected. It re-enables Connect, stops the timer, aborts
		/// and joins any job thread, then disconnects and disposes the worker. Exceptions are only
		/// logged.
		/// </summary>
		private void disconnect()
		{
			try {
				btnConnect.Enabled = true;
				timer1.Enabled = false;

				if (_oThread != null) {
					_oThread.Abort();
					_oThread.Join();
					_oThread = null;
					btnLoopStep.Enabled = true;
					btnLoop.Enabled = true;
					btnBreak.Enabled = true;
				}

				if (_oWorker != null) {
					// A listen queue the user typed in survives the disconnect; only the worker's
					// own queue is reset.
					if (_iListenQueueId == _oWorker.QueueId) {
						_iListenQueueId = 0;
						txtQueueId.Text = "";
					}

					_oWorker.Disconnect();
					_oWorker.Dispose();
					_oWorker = null;
				}
			} catch (Exception e) {
				Cursor = Cursors.Default;
				mydebug("disconnect", "exception\r\n" + e.ToString());
				return;
			}
		}

		/// <summary>
		/// The client and command groups stay disabled while a job thread exists, even when
		/// bEnabled is true.
		/// </summary>
		private void EnableBase(bool bEnabled)
		{
			btnDisconnect.Enabled = bEnabled;
			btnGetClientList.Enabled = bEnabled;
			btnCheckRequest.Enabled = bEnabled;
			grpClient.Enabled = bEnabled && _oThread == null;
			GrpCommand.Enabled = bEnabled && _oThread == null;
		}

		/// <summary>
		/// Does nothing without a worker or while a job thread exists. Each name becomes the
		/// selection as it is added, so the last client ends up selected. Table and column names
		/// are logged only when the worker level is below 1, that is, when the box shows 1 or less.
		/// </summary>
		private void RefreshClientList()
		{
			try {
				if (_oWorker == null || _oThread != null)
					return;

				_oWorker.ReadClients();
				cmbClient.Items.Clear();
				foreach (Worker.Client client in _oWorker.Clients) {
					cmbClient.Items.Add(client.Name);
					cmbClient.SelectedIndex = cmbClient.Items.Count - 1;
					if (_oWorker.GetClientConfig(client, true)) {
						if (_oWorker.DebugLevel < 1) {
							foreach (Worker.Table tbl in client.Tables) {
								string s = "Table " + tbl.Name + ":";
								if (tbl.Columns.Length == 0) {
									s += " <no columns>";
								} else {
									foreach (Worker.Column col in tbl.Columns) {
										s += " " + col.Name;
									}
								}
								mydebug(s);
							}
						}
						mydebug("");
					}
				}
				// Reads the details of the client selected above, which is the last one listed.
				RefreshClient();
			} catch (Exception e) {
				mydebug("RefreshClientList", "exception\r\n" + e.ToString());
				return;
			}
		}

		/// <summary>
		/// All enablement follows from whether the worker is connected: Connect is enabled exactly
		/// when it is not, and the base buttons and the loop group are enabled exactly when it is.
		/// </summary>
		private void RefreshState()
		{
			btnConnect.Enabled = _oWorker == null || !_oWorker.Connected;
			EnableBase(!btnConnect.Enabled);
			grpLoop.Enabled = !btnConnect.Enabled;
			btnUpdate.Enabled = !string.IsNullOrEmpty(cmbClient.Text);
			btnSend.Enabled = !string.IsNullOrEmpty(cmbClient.Text) && !string.IsNullOrEmpty(cmbCommand.Text);
			chkWOM.Visible = Program.Switch.ExpertMode;
			chkRebuild.Visible = Program.Switch.ExpertMode;
			GrpCommand.Visible = Program.Switch.ExpertMode;
			lblState.Visible = Program.Switch.ExpertMode;
			btnCheckRequest.Visible = Program.Switch.ExpertMode;
			//
			// set focus to connect button, which is enabled after start up
			//
			if (btnConnect.Enabled) {
				btnConnect.Focus();
			}
		}

		/// <summary>
		/// Shows the share if the worker reports one. Otherwise it shows DBPath from the client
		/// parameter, then the global parameter, then an empty string, and relabels the row to
		/// match. Backslashes are displayed as forward slashes. A failing GetClient leaves the
		/// labels unchanged.
		/// </summary>
		private void RefreshClientPaths()
		{
			if (_oWorker == null)
				return;

			Worker.Client client = null;
			try {
				client = _oWorker.GetClient(cmbClient.Text, true);
			} catch {
			}
			if (client == null)
				return;

			string s = _oWorker.GetShare();
			if (string.IsNullOrEmpty(s)) {
				s = _oWorker.GetClientParameter(client.Id, "DBPath") as string;
				if (s == null)
					s = _oWorker.GetGlobalParameter("DBPath") as string;
				if (s == null)
					s = "";
				lblShare.Text = "DBPath:";
			} else {
				lblShare.Text = "Share:";
			}
			lblRoot.Text = s.Replace(@"\", @"/");
			s = _oWorker.AltDstPath(client);
			if (s == null)
				s = "";
			lblDst.Text = s;
			s = _oWorker.AltSrcPath(client);
			if (s == null)
				s = "";
			lblSrc.Text = s;
			s = _oWorker.AltTmpPath(client);
			if (s == null)
				s = "";
			lblTmp.Text = s;
		}

		/// <summary>
		/// The polling box shows 00:00 when polling is off. When SetPolling is the chosen command,
		/// the raw interval is also copied into txtData so it can be sent directly.
		/// </summary>
		private void RefreshClient()
		{
			try {
				if (_oWorker == null)
					return;

				Worker.Client client;

				client = _oWorker.GetClient(cmbClient.Text, true);
				if (client == null)
					return;

				int i = client.Id;

				lblState.Text = _oWorker.GetClientParameter(i, ".DBMgr-State") as string;
				lblLastUpdate.Text = "LastUpdate: " + _oWorker.GetClientParameter(i, ".DBMgr-LastUpdate");
				lblLastCheck.Text = "LastCheck:  " + _oWorker.GetClientParameter(i, ".DBMgr-LastCheck");

				txtPollingInterval.Text = client.Polling ? Utils.IntToTime(client.PollingInterval) : "00:00";
				if (cmbCommand.Text == "SetPolling")
					txtData.Text = client.PollingInterval.ToString();

				RefreshClientPaths();
			} catch (Exception e) {
				mydebug("RefreshClient", "exception\r\n" + e.ToString());
				return;
			}
		}

		/// <summary>
		/// In echo mode, or without a worker, returns the current listen queue. Otherwise a numeric
		/// global .DBMgr-ListenQueue parameter wins, else the worker's own queue is used, and any
		/// exception falls back to the listen queue.
		/// </summary>
		private int GetQueueId()
		{
			try {
				if (Program.Switch.Echo || _oWorker == null)
					return _iListenQueueId;

				string s = _oWorker.GetGlobalParameter(".DBMgr-ListenQueue", true) as string;
				int i;
				if (int.TryParse(s, out i))
					return i;
				else
					return _oWorker.QueueId;
			} catch {
				return _iListenQueueId;
			}
		}

		/// <summary>
		/// Trims characters from the end until the rest parses: "12a" becomes "12" with iVal 12. If
		/// nothing parses, as with "x", the text becomes iDefault while iVal keeps the 0 left by
		/// the failed TryParse. Empty text stays empty and leaves iVal untouched.
		/// </summary>
		private void CheckNumericalText(ref string sText, ref int iVal, int iDefault)
		{
			if (sText == null)
				sText = "";
			if (sText == "")
				return;

			while (!int.TryParse(sText, out iVal)) {
				sText = sText.Substring(0, sText.Length - 1);
				if (sText.Length == 0) {
					sText = iDefault.ToString();
					break;
				}
			}
		}

		Worker.Client GetCurrentClient()
		{
			if (_oWorker == null)
				return null;

			return _oWorker.GetClient(cmbClient.Text, true);

		}

		/// <summary>
		/// Builds an XML message with ClientId, Command and an optional Data element, and posts it
		/// to the listen queue with the send queue as the reply target. UpdateUnknown takes the
		/// client id straight from sData without a client lookup and sends it as a plain Update;
		/// non-numeric data sends nothing.
		/// </summary>
		private void Send(string sClient, string sCommand, string sData)
		{
			try {
				if (_oWorker == null)
					return;

				Xml.Document loXml = new Xml.Document();
				if (sCommand == "UpdateUnknown") {
					int i;
					if (!int.TryParse(sData, out i))
						return;
					loXml.Root.CreateNewStringChild("ClientId", sData);
					loXml.Root.CreateNewStringChild("Command", "Update");
				} else {
					Worker.Client client;

					client = _oWorker.GetClient(sClient, true);
					if (client == null)
						return;

					loXml.Root.CreateNewStringChild("ClientId", client.Id.ToString());
					loXml.Root.CreateNewStringChild("Command", sCommand);
					if (!string.IsNullOrEmpty(sData))
						loXml.Root.CreateNewStringChild("Data", sData);
				}

				byte[] data = loXml.SaveToBuffer();
				mydebug("Send", "sending to queue " + _iListenQueueId.ToString() + ":");
				mydebug("Send", new String(Encoding.UTF8.GetChars(data)));
				Worker.QueueData qd = new Worker.QueueData();
				qd.CorrelationId = "TestSender";
				_oWorker.SendQueueMessage(_iListenQueueId, _iSendQueueId, qd.CorrelationId, 0, data);
			} catch (Exception e) {
				mydebug("Send", "exception\r\n" + e.ToString());
				return;
			}
		}

		/// <summary>
		/// Checks for a disconnect request first, then polls the send queue once with a wait
		/// argument of 5. Only byte-array bodies are parsed as XML and echoed. RefreshState runs on
		/// every path through the finally block.
		/// </summary>
		private void Receive()
		{
			mydebug("Receive");
			try {
				if (_iSendQueueId == 0)
					return;

				if (_oWorker == null)
					return;

				if (_oWorker.CheckForDisconnectRequest()) {
					txtDebug.AppendText(Environment.NewLine + "disconnect requested");
					disconnect();
					return;
				}

				Worker.QueueData qd = new Worker.QueueData();
				DateTime sent = new DateTime();
				object response = new object();

				bool hasMsg = _oWorker.ReceiveQueueMessage(_iSendQueueId, 5,
					ref qd.ResponseQueueId, ref qd.MessageId, ref qd.CorrelationId,
					ref sent, ref response);

				if (hasMsg != true)
					return;

				qd.Valid = true;

				if (response == null || !(response is byte[]))
					return;

				Xml.Document loXml = new Xml.Document();
				txtDebug.AppendText(Environment.NewLine + "received message from " + sent.ToString());
				loXml.LoadFromBuffer(response as byte[]);
				txtDebug.AppendText(Environment.NewLine + loXml.SaveToString());

				RefreshClientPaths();
			} catch (Exception e) {
				mydebug("Receive", "exception\r\n" + e.ToString());
				return;
			} finally {
				RefreshState();
			}
		}

		/// <summary>
		/// Runs on the job thread. A false result from Loop(true) marks the worker to be
		/// disconnected once timer1_Tick reaps the thread.
		/// </summary>
		private void SingleLoop()
		{
			try {
				mydebug("SingleLoop");
				_eThreadType = ThreadType.Simple;
				_bThreadDisconnect = !_oWorker.Loop(true);
				mydebug("SingleLoop done");
			} catch (Exception e) {
				mydebug("SingleLoop", "exception\r\n" + e.ToString());
				return;
			}
		}

		/// <summary>
		/// Runs on the job thread, using the _sClient and _bBuild values captured in
		/// buttonUpdate_Click.
		/// </summary>
		private void DoUpdate()
		{
			try {
				_eThreadType = ThreadType.Simple;
				mydebug("DoUpdate");
				_oWorker.ExecBatch(_sClient, _bBuild);
				mydebug("DoUpdate done");
				RefreshClientPaths();
			} catch (Exception e) {
				mydebug("DoUpdate", "exception\r\n" + e.ToString());
				return;
			}
		}

		#endregion

		#region GUI event handlers

		private void frmMain_FormClosed(object sender, FormClosedEventArgs e)
		{
			disconnect();
		}

		private void btnConnect_Click(object sender, EventArgs e)
		{
			try
			{
				mydebug("btnConnect");
				connect();
				cmbClient.Enabled = true;
				cmbClient.Focus();
			} catch (Exception ex) {
				mydebug("btnConnect", "exception\r\n" + ex.ToString());
			} finally {
				RefreshState();
			}
		}

		private void btnDisconnect_Click(object sender, EventArgs e)
		{
			try {
				mydebug("btnDisconnect");
				disconnect();
			} catch (Exception ex) {
				mydebug("btnDisconnect", "exception\r\n" + ex.ToString());
			} finally {
				RefreshState();
			}
		}

		private void btnGetClientList_Click(object sender, EventArgs e)
		{
			try {
				RefreshClientList();
			} catch (Exception ex) {
				mydebug("btnGetClientList", "exception\r\n" + ex.ToString());
			} finally {
				RefreshState();
			}
		}

		/// <summary>
		/// Starts one Loop pass on a background thread, and timer1 then checks on each tick whether
		/// it has ended. The base controls and the loop group stay disabled until then.
		/// </summary>
		private void btnLoopStep_Click(object sender, EventArgs e)
		{
			if (_oWorker == null || _oThread != null)
				return;

			_oThread = new Thread(SingleLoop);
			_eThreadType = ThreadType.Simple;
			_oThread.Start();
			_oThread.Priority = ThreadPriority.BelowNormal;
			EnableBase(false);
			grpLoop.Enabled = false;
			Cursor = Cursors.WaitCursor;
			timer1.Enabled = true;
		}

		/// <summary>
		/// The Rebuild box is consumed: its value goes into _bBuild and it is unchecked, so the
		/// next update is a plain one unless it is ticked again.
		/// </summary>
		private void buttonUpdate_Click(object sender, EventArgs e)
		{
			if (_oWorker == null || _oThread != null)
				return;

			_sClient = cmbClient.Text;
			_bBuild = chkRebuild.Checked;
			chkRebuild.Checked = false;
			_oThread = new Thread(DoUpdate);
			_eThreadType = ThreadType.Simple;
			_oThread.Priority = ThreadPriority.Lowest;
			_oThread.Start();
			EnableBase(false);
			grpLoop.Enabled = false;
			Cursor = Cursors.WaitCursor;
			timer1.Enabled = true;
		}

		private void txtClient_TextChanged(object sender, EventArgs e)
		{
			btnUpdate.Enabled = !string.IsNullOrEmpty(cmbClient.Text);
			btnSend.Enabled = !string.IsNullOrEmpty(cmbClient.Text) && !string.IsNullOrEmpty(cmbCommand.Text);
		}

		private void btnSend_Click(object sender, EventArgs e)
		{
			Send(cmbClient.Text, cmbCommand.Text, txtData.Text);
		}

		/// <summary>
		/// When the cleaned text differs, assigning it raises TextChanged again, and that call
		/// parses at once. The worker level is the text minus one, so "0" gives -1.
		/// </summary>
		private void txtDebugLevel_TextChanged(object sender, EventArgs e)
		{
			string sText = txtDebugLevel.Text;
			int i = 0;

			CheckNumericalText(ref sText, ref i, 0);
			txtDebugLevel.Text = sText;
			if (_oWorker != null)
				_oWorker.DebugLevel = i - 1;
		}

		/// <summary>
		/// Typing 0 replaces the text with GetQueueId's answer; the reassignment raises TextChanged
		/// again, which stores that number. Any other text is trimmed to a number written straight
		/// into _iListenQueueId, with the worker's queue, or 0, as the fallback text.
		/// </summary>
		private void txtQueueId_TextChanged(object sender, EventArgs e)
		{
			string sText = txtQueueId.Text;
			int defaultQueueId;

			if (sText == null)
				sText = "";
			if (sText == "0") {
				sText = GetQueueId().ToString();
			} else {
				defaultQueueId = _oWorker == null ? 0 : _oWorker.QueueId;
				CheckNumericalText(ref sText, ref _iListenQueueId, defaultQueueId);
			}
			txtQueueId.Text = sText;
		}

		/// <summary>
		/// With the Fake switch it starts another copy of this executable with echo arguments
		/// instead of looping. Otherwise RunLoops runs on the job thread, and _bThreadDisconnect is
		/// preset so the worker is disconnected when the loops end. Only Disconnect and StopLoop
		/// stay usable while it runs.
		/// </summary>
		private void btnLoop_Click(object sender, EventArgs e)
		{
			try {
				if (Program.Switch.Fake) {
					ProcessStartInfo si = new ProcessStartInfo();
					si.Arguments = "/alivetime=1 /Echo";
					si.FileName = Application.ExecutablePath;
					Process.Start(si);
					return;
				}

				if (_oWorker == null && _oThread != null)
					return;

				_oThread = new Thread(_oWorker.RunLoops);
				_eThreadType = ThreadType.Looping;
				_bThreadDisconnect = true;
				_oThread.Start();
				EnableBase(false);
				btnDisconnect.Enabled = true;
				btnLoopStep.Enabled = false;
				btnLoop.Enabled = false;
				btnBreak.Focus();
				timer1.Enabled = true;
			} catch (Exception ex) {
				mydebug("btnLoop", "exception\r\n" + ex.ToString());
			}
		}

		/// <summary>
		/// Only signals the worker. The thread ends on its own, and timer1_Tick then restores the
		/// buttons and the cursor.
		/// </summary>
		private void btnBreak_Click(object sender, EventArgs e)
		{
			if (_oWorker != null && _oThread != null && _oThread.IsAlive) {
				mydebug("setting break signal");
				Cursor = Cursors.WaitCursor;
				_oWorker.Break();
				btnBreak.Enabled = false;
			}
		}

		/// <summary>
		/// Path, share and reset commands accept free text. Every other command, including Update
		/// and SetPolling, forces the data to be numeric.
		/// </summary>
		private void txtData_TextChanged(object sender, EventArgs e)
		{
			string sText = txtData.Text;
			int i = 0;

			switch (cmbCommand.Text) {
				case "SetShare":
					break;
				case "SrcPath":
				case "DstPath":
				case "TmpPath":
				case "DBPath":
				case "Reset":
				case "ResetAll":
					break;
				default:
					CheckNumericalText(ref sText, ref i, 0);
					txtData.Text = sText;
					break;
			}
		}

		private void btnReceive_Click(object sender, EventArgs e)
		{
			Receive();
		}

		private void cmbClient_Click(object sender, EventArgs e)
		{
			RefreshClient();
		}

		private void cmbClient_SelectedIndexChanged(object sender, EventArgs e)
		{
			RefreshClient();
		}

		private void btnCheckRequest_Click(object sender, EventArgs e)
		{
			try {
				if (_oWorker == null || _oThread != null)
					return;

				if (_oWorker.DisconnectRequested()) {
					disconnect();
					return;
				}

				mydebug("no disconnect requested");
			} catch (Exception ex) {
				mydebug("btnCheckRequest", "exception\r\n" + ex.ToString());
			} finally {
				RefreshState();
			}
		}

		/// <summary>
		/// Applies the typed time through SetPolling, then shows what the client actually holds:
		/// 00:00 if polling ended up off, otherwise the interval reformatted.
		/// </summary>
		private void txtPollingInterval_Leave(object sender, EventArgs e)
		{
			Worker.Client client = GetCurrentClient();

			if (client == null)
				return;

			int i = Utils.TimeToInt(txtPollingInterval.Text);
			_oWorker.SetPolling(client, i);
			if (!client.Polling) {
				txtPollingInterval.Text = "00:00";
				return;
			}
			txtPollingInterval.Text = Utils.IntToTime(client.PollingInterval);
		}

		private void labelClient_Click(object sender, EventArgs e)
		{
			cmbClient.Focus();
		}

		/// <summary>
		/// Reaps a finished job thread on the UI thread: it joins the thread, clears _oThread,
		/// restores the cursor, and re-enables the loop buttons only after a Looping job. The
		/// disconnect runs before RefreshState, so the buttons reflect the final connection state.
		/// </summary>
		private void timer1_Tick(object sender, EventArgs e)
		{
			if (_oThread == null)
				return;
			if (_oThread.IsAlive)
				return;
			timer1.Enabled = false;
			_oThread.Join();
			_oThread = null;
			Cursor = Cursors.Default;

			switch (_eThreadType) {
				case ThreadType.Looping:
					mydebug("loop has terminated");
					btnLoop.Enabled = true;
					btnBreak.Enabled = true;
					btnLoopStep.Enabled = true;
					break;
			}
			_eThreadType = ThreadType.Nothing;
			if (_bThreadDisconnect)
				disconnect();
			_bThreadDisconnect = false;
			RefreshState();
			RefreshClient();
		}

		private void grpClient_Enter(object sender, EventArgs e)
		{
			cmbClient.Focus();
		}

		private void GrpCommand_Enter(object sender, EventArgs e)
		{
			cmbCommand.Focus();
		}

		/// <summary>
		/// Overriding without calling the base method means KeyDown handlers attached to the form
		/// are not raised.
		/// </summary>
		protected override void OnKeyDown(KeyEventArgs e)
		{
		}

		#endregion

		#region Windows Form Designer generated code

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null)) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Creates and lays out the controls and wires their events. chkWOM starts checked, so
		/// connect uses the WOM profile by default, and timer1 ticks every 500 ms once it is
		/// enabled.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new Container();
			this.txtDebug = new TextBox();
			this.btnConnect = new Button();
			this.chkWOM = new CheckBox();
			this.btnDisconnect = new Button();
			this.btnGetClientList = new Button();
			this.grpClient = new GroupBox();
			this.label8 = new Label();
			this.label7 = new Label();
			this.label6 = new Label();
			this.lblShare = new Label();
			this.label5 = new Label();
			this.lblTmp = new Label();
			this.lblSrc = new Label();
			this.lblDst = new Label();
			this.lblRoot = new Label();
			this.label1 = new Label();
			this.txtPollingInterval = new TextBox();
			this.lblLastCheck = new Label();
			this.lblLastUpdate = new Label();
			this.lblState = new Label();
			this.cmbClient = new ComboBox();
			this.btnUpdate = new Button();
			this.chkRebuild = new CheckBox();
			this.labelClient = new Label();
			this.GrpCommand = new GroupBox();
			this.cmbCommand = new ComboBox();
			this.txtQueueId = new TextBox();
			this.label4 = new Label();
			this.btnSend = new Button();
			this.txtData = new TextBox();
			this.btnReceive = new Button();
			this.label2 = new Label();
			this.btnCheckRequest = new Button();
			this.timer1 = new System.Windows.Forms.Timer(this.components);
			this.txtDebugLevel = new TextBox();
			this.btnLoop = new Button();
			this.btnLoopStep = new Button();
			this.btnBreak = new Button();
			this.grpLoop = new GroupBox();
			this.lblDebug = new Label();
			this.grpClient.SuspendLayout();
			this.GrpCommand.SuspendLayout();
			this.grpLoop.SuspendLayout();
			this.SuspendLayout();
			//
			// txtDebug
			//
			this.txtDebug.AcceptsReturn = true;
			this.txtDebug.AcceptsTab = true;
			this.txtDebug.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			this.txtDebug.BackColor = SystemColors.Window;
			this.txtDebug.Font = new Font("Courier New", 9.75F, FontStyle.Bold, GraphicsUnit.Point, 0);
			this.txtDebug.Location = new Point(16, 181);
			this.txtDebug.Margin = new Padding(4);
			this.txtDebug.Multiline = true;
			this.txtDebug.Name = "txtDebug";
			this.txtDebug.ReadOnly = true;
			this.txtDebug.ScrollBars = ScrollBars.Both;
			this.txtDebug.Size = new Size(1136, 378);
			this.txtDebug.TabIndex = 20;
			this.txtDebug.TabStop = false;
			this.txtDebug.Text = " ";
			this.txtDebug.WordWrap = false;
			//
			// btnConnect
			//
			this.btnConnect.Location = new Point(16, 12);
			this.btnConnect.Margin = new Padding(4);
			this.btnConnect.Name = "btnConnect";
			this.btnConnect.Size = new Size(117, 28);
			this.btnConnect.TabIndex = 1;
			this.btnConnect.Text = "Con&nect";
			this.btnConnect.UseVisualStyleBackColor = true;
			this.btnConnect.Click += new EventHandler(this.btnConnect_Click);
			//
			// chkWOM
			//
			this.chkWOM.AutoSize = true;
			this.chkWOM.Checked = true;
			this.chkWOM.CheckState = CheckState.Checked;
			this.chkWOM.Location = new Point(16, 153);
			this.chkWOM.Margin = new Padding(4);
			this.chkWOM.Name = "chkWOM";
			this.chkWOM.Size = new Size(62, 21);
			this.chkWOM.TabIndex = 202;
			this.chkWOM.Text = "&WOM";
			this.chkWOM.UseVisualStyleBackColor = true;
			//
			// btnDisconnect
			//
			this.btnDisconnect.Location = new Point(16, 47);
			this.btnDisconnect.Margin = new Padding(4);
			this.btnDisconnect.Name = "btnDisconnect";
			this.btnDisconnect.Size = new Size(117, 28);
			this.btnDisconnect.TabIndex = 201;
			this.btnDisconnect.Text = "&Disconnect";
			this.btnDisconnect.UseVisualStyleBackColor = true;
			this.btnDisconnect.Click += new EventHandler(this.btnDisconnect_Click);
			//
			// btnGetClientList
			//
			this.btnGetClientList.Location = new Point(16, 84);
			this.btnGetClientList.Margin = new Padding(4);
			this.btnGetClientList.Name = "btnGetClientList";
			this.btnGetClientList.Size = new Size(117, 28);
			this.btnGetClientList.TabIndex = 203;
			this.btnGetClientList.Text = "&GetClientList";
			this.btnGetClientList.UseVisualStyleBackColor = true;
			this.btnGetClientList.Click += new EventHandler(this.btnGetClientList_Click);
			//
			// grpClient
			//
			this.grpClient.Controls.Add(this.label8);
			this.grpClient.Controls.Add(this.label7);
			this.grpClient.Controls.Add(this.label6);
			this.grpClient.Controls.Add(this.lblShare);
			this.grpClient.Controls.Add(this.label5);
			this.grpClient.Controls.Add(this.lblTmp);
			this.grpClient.Controls.Add(this.lblSrc);
			this.grpClient.Controls.Add(this.lblDst);
			this.grpClient.Controls.Add(this.lblRoot);
			this.grpClient.Controls.Add(this.label1);
			this.grpClient.Controls.Add(this.txtPollingInterval);
			this.grpClient.Controls.Add(this.lblLastCheck);
			this.grpClient.Controls.Add(this.lblLastUpdate);
			this.grpClient.Controls.Add(this.lblState);
			this.grpClient.Controls.Add(this.cmbClient);
			this.grpClient.Controls.Add(this.btnUpdate);
			this.grpClient.Controls.Add(this.chkRebuild);
			this.grpClient.Controls.Add(this.labelClient);
			this.grpClient.Location = new Point(317, 7);
			this.grpClient.Margin = new Padding(4);
			this.grpClient.Name = "grpClient";
			this.grpClient.Padding = new Padding(4);
			this.grpClient.Size = new Size(561, 166);
			this.grpClient.TabIndex = 1001;
			this.grpClient.TabStop = false;
			this.grpClient.Text = " Cl&ient";
			this.grpClient.Enter += new EventHandler(this.grpClient_Enter);
			//
			// label8
			//
			this.label8.AutoSize = true;
			this.label8.Location = new Point(8, 106);
			this.label8.Margin = new Padding(4, 0, 4, 0);
			this.label8.Name = "label8";
			this.label8.Size = new Size(48, 17);
			this.label8.TabIndex = 10014;
			this.label8.Text = "Temp:";
			//
			// label7
			//
			this.label7.AutoSize = true;
			this.label7.Location = new Point(8, 87);
			this.label7.Margin = new Padding(4, 0, 4, 0);
			this.label7.Name = "label7";
			this.label7.Size = new Size(57, 17);
			this.label7.TabIndex = 10013;
			this.label7.Text = "Source:";
			//
			// label6
			//
			this.label6.AutoSize = true;
			this.label6.Location = new Point(9, 69);
			this.label6.Margin = new Padding(4, 0, 4, 0);
			this.label6.Name = "label6";
			this.label6.Size = new Size(41, 17);
			this.label6.TabIndex = 10012;
			this.label6.Text = "Dest:";
			//
			// lblShare
			//
			this.lblShare.AutoSize = true;
			this.lblShare.Location = new Point(9, 50);
			this.lblShare.Margin = new Padding(4, 0, 4, 0);
			this.lblShare.Name = "lblShare";
			this.lblShare.Size = new Size(50, 17);
			this.lblShare.TabIndex = 10011;
			this.lblShare.Text = "Share:";
			//
			// label5
			//
			this.label5.AutoSize = true;
			this.label5.Location = new Point(259, 25);
			this.label5.Margin = new Padding(4, 0, 4, 0);
			this.label5.Name = "label5";
			this.label5.Size = new Size(100, 17);
			this.label5.TabIndex = 10010;
			this.label5.Text = " PollingInterval";
			//
			// lblTmp
			//
			this.lblTmp.AutoSize = true;
			this.lblTmp.Location = new Point(67, 106);
			this.lblTmp.Margin = new Padding(4, 0, 4, 0);
			this.lblTmp.Name = "lblTmp";
			this.lblTmp.Size = new Size(0, 17);
			this.lblTmp.TabIndex = 10009;
			//
			// lblSrc
			//
			this.lblSrc.AutoSize = true;
			this.lblSrc.Location = new Point(67, 87);
			this.lblSrc.Margin = new Padding(4, 0, 4, 0);
			this.lblSrc.Name = "lblSrc";
			this.lblSrc.Size = new Size(0, 17);
			this.lblSrc.TabIndex = 10008;
			//
			// lblDst
			//
			this.lblDst.AutoSize = true;
			this.lblDst.Location = new Point(67, 69);
			this.lblDst.Margin = new Padding(4, 0, 4, 0);
			this.lblDst.Name = "lblDst";
			this.lblDst.Size = new Size(0, 17);
			this.lblDst.TabIndex = 10007;
			//
			// lblRoot
			//
			this.lblRoot.AutoSize = true;
			this.lblRoot.Location = new Point(67, 50);
			this.lblRoot.Margin = new Padding(4, 0, 4, 0);
			this.lblRoot.Name = "lblRoot";
			this.lblRoot.Size = new Size(0, 17);
			this.lblRoot.TabIndex = 10006;
			//
			// label1
			//
			this.label1.AutoSize = true;
			this.label1.Location = new Point(263, 23);
			this.label1.Margin = new Padding(4, 0, 4, 0);
			this.label1.Name = "label1";
			this.label1.Size = new Size(12, 17);
			this.label1.TabIndex = 10004;
			this.label1.Text = " ";
			//
			// txtPollingInterval
			//
			this.txtPollingInterval.Location = new Point(368, 18);
			this.txtPollingInterval.Margin = new Padding(4);
			this.txtPollingInterval.Name = "txtPollingInterval";
			this.txtPollingInterval.Size = new Size(87, 22);
			this.txtPollingInterval.TabIndex = 10003;
			this.txtPollingInterval.Leave += new EventHandler(this.txtPollingInterval_Leave);
			//
			// lblLastCheck
			//
			this.lblLastCheck.AutoSize = true;
			this.lblLastCheck.Location = new Point(8, 126);
			this.lblLastCheck.Margin = new Padding(4, 0, 4, 0);
			this.lblLastCheck.Name = "lblLastCheck";
			this.lblLastCheck.Size = new Size(78, 17);
			this.lblLastCheck.TabIndex = 10002;
			this.lblLastCheck.Text = "LastCheck:";
			//
			// lblLastUpdate
			//
			this.lblLastUpdate.AutoSize = true;
			this.lblLastUpdate.Location = new Point(8, 145);
			this.lblLastUpdate.Margin = new Padding(4, 0, 4, 0);
			this.lblLastUpdate.Name = "lblLastUpdate";
			this.lblLastUpdate.Size = new Size(89, 17);
			this.lblLastUpdate.TabIndex = 10001;
			this.lblLastUpdate.Text = "LastUpdate: ";
			//
			// lblState
			//
			this.lblState.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.lblState.AutoSize = true;
			this.lblState.Location = new Point(263, 145);
			this.lblState.Margin = new Padding(4, 0, 4, 0);
			this.lblState.Name = "lblState";
			this.lblState.Size = new Size(49, 17);
			this.lblState.TabIndex = 10000;
			this.lblState.Text = "State: ";
			//
			// cmbClient
			//
			this.cmbClient.FormattingEnabled = true;
			this.cmbClient.Location = new Point(61, 16);
			this.cmbClient.Margin = new Padding(4);
			this.cmbClient.Name = "cmbClient";
			this.cmbClient.Size = new Size(192, 24);
			this.cmbClient.TabIndex = 2;
			this.cmbClient.SelectedIndexChanged += new EventHandler(this.cmbClient_SelectedIndexChanged);
			this.cmbClient.Click += new EventHandler(this.cmbClient_Click);
			//
			// btnUpdate
			//
			this.btnUpdate.Anchor = AnchorStyles.None;
			this.btnUpdate.Location = new Point(457, 128);
			this.btnUpdate.Margin = new Padding(4);
			this.btnUpdate.Name = "btnUpdate";
			this.btnUpdate.Size = new Size(96, 28);
			this.btnUpdate.TabIndex = 3;
			this.btnUpdate.Text = "Do&Update";
			this.btnUpdate.UseVisualStyleBackColor = true;
			this.btnUpdate.Click += new EventHandler(this.buttonUpdate_Click);
			//
			// chkRebuild
			//
			this.chkRebuild.AutoSize = true;
			this.chkRebuild.Location = new Point(367, 126);
			this.chkRebuild.Margin = new Padding(4);
			this.chkRebuild.Name = "chkRebuild";
			this.chkRebuild.RightToLeft = RightToLeft.Yes;
			this.chkRebuild.Size = new Size(75, 21);
			this.chkRebuild.TabIndex = 8;
			this.chkRebuild.Text = "Rebuild";
			this.chkRebuild.UseVisualStyleBackColor = true;
			//
			// labelClient
			//
			this.labelClient.AutoSize = true;
			this.labelClient.Location = new Point(8, 21);
			this.labelClient.Margin = new Padding(4, 0, 4, 0);
			this.labelClient.Name = "labelClient";
			this.labelClient.Size = new Size(43, 17);
			this.labelClient.TabIndex = 9999;
			this.labelClient.Text = "Client";
			this.labelClient.Enter += new EventHandler(this.labelClient_Click);
			//
			// GrpCommand
			//
			this.GrpCommand.Controls.Add(this.cmbCommand);
			this.GrpCommand.Controls.Add(this.txtQueueId);
			this.GrpCommand.Controls.Add(this.label4);
			this.GrpCommand.Controls.Add(this.btnSend);
			this.GrpCommand.Controls.Add(this.txtData);
			this.GrpCommand.Controls.Add(this.btnReceive);
			this.GrpCommand.Controls.Add(this.label2);
			this.GrpCommand.Location = new Point(887, 7);
			this.GrpCommand.Margin = new Padding(4);
			this.GrpCommand.Name = "GrpCommand";
			this.GrpCommand.Padding = new Padding(4);
			this.GrpCommand.Size = new Size(267, 166);
			this.GrpCommand.TabIndex = 1002;
			this.GrpCommand.TabStop = false;
			this.GrpCommand.Text = "Co&mmand";
			this.GrpCommand.Enter += new EventHandler(this.GrpCommand_Enter);
			//
			// cmbCommand
			//
			this.cmbCommand.FormattingEnabled = true;
			this.cmbCommand.Location = new Point(20, 22);
			this.cmbCommand.Margin = new Padding(4);
			this.cmbCommand.Name = "cmbCommand";
			this.cmbCommand.Size = new Size(237, 24);
			this.cmbCommand.TabIndex = 4;
			//
			// txtQueueId
			//
			this.txtQueueId.Location = new Point(97, 87);
			this.txtQueueId.Margin = new Padding(4);
			this.txtQueueId.Name = "txtQueueId";
			this.txtQueueId.Size = new Size(160, 22);
			this.txtQueueId.TabIndex = 6;
			this.txtQueueId.TextChanged += new EventHandler(this.txtQueueId_TextChanged);
			//
			// label4
			//
			this.label4.AutoSize = true;
			this.label4.Location = new Point(16, 87);
			this.label4.Margin = new Padding(4, 0, 4, 0);
			this.label4.Name = "label4";
			this.label4.Size = new Size(62, 17);
			this.label4.TabIndex = 9999;
			this.label4.Text = "QueueId";
			//
			// btnSend
			//
			this.btnSend.Location = new Point(20, 129);
			this.btnSend.Margin = new Padding(4);
			this.btnSend.Name = "btnSend";
			this.btnSend.Size = new Size(100, 28);
			this.btnSend.TabIndex = 7;
			this.btnSend.Text = "&Send";
			this.btnSend.UseVisualStyleBackColor = true;
			this.btnSend.Click += new EventHandler(this.btnSend_Click);
			//
			// txtData
			//
			this.txtData.Location = new Point(97, 55);
			this.txtData.Margin = new Padding(4);
			this.txtData.Name = "txtData";
			this.txtData.Size = new Size(160, 22);
			this.txtData.TabIndex = 5;
			this.txtData.TextChanged += new EventHandler(this.txtData_TextChanged);
			//
			// btnReceive
			//
			this.btnReceive.Location = new Point(141, 129);
			this.btnReceive.Margin = new Padding(4);
			this.btnReceive.Name = "btnReceive";
			this.btnReceive.Size = new Size(117, 28);
			this.btnReceive.TabIndex = 105;
			this.btnReceive.Text = "&Receive";
			this.btnReceive.UseVisualStyleBackColor = true;
			this.btnReceive.Click += new EventHandler(this.btnReceive_Click);
			//
			// label2
			//
			this.label2.AutoSize = true;
			this.label2.Location = new Point(16, 59);
			this.label2.Margin = new Padding(4, 0, 4, 0);
			this.label2.Name = "label2";
			this.label2.Size = new Size(38, 17);
			this.label2.TabIndex = 9999;
			this.label2.Text = "Data";
			//
			// btnCheckRequest
			//
			this.btnCheckRequest.Location = new Point(16, 118);
			this.btnCheckRequest.Margin = new Padding(4);
			this.btnCheckRequest.Name = "btnCheckRequest";
			this.btnCheckRequest.Size = new Size(117, 28);
			this.btnCheckRequest.TabIndex = 10001;
			this.btnCheckRequest.Text = "Chec&kRequest";
			this.btnCheckRequest.UseVisualStyleBackColor = true;
			this.btnCheckRequest.Click += new EventHandler(this.btnCheckRequest_Click);
			//
			// timer1
			//
			this.timer1.Interval = 500;
			this.timer1.Tick += new EventHandler(this.timer1_Tick);
			//
			// txtDebugLevel
			//
			this.txtDebugLevel.Location = new Point(240, 149);
			this.txtDebugLevel.Margin = new Padding(4);
			this.txtDebugLevel.Name = "txtDebugLevel";
			this.txtDebugLevel.Size = new Size(41, 22);
			this.txtDebugLevel.TabIndex = 2;
			this.txtDebugLevel.Text = "0";
			this.txtDebugLevel.TextChanged += new EventHandler(this.txtDebugLevel_TextChanged);
			//
			// btnLoop
			//
			this.btnLoop.Location = new Point(25, 63);
			this.btnLoop.Margin = new Padding(4);
			this.btnLoop.Name = "btnLoop";
			this.btnLoop.Size = new Size(115, 28);
			this.btnLoop.TabIndex = 103;
			this.btnLoop.Text = "RunL&oops";
			this.btnLoop.UseVisualStyleBackColor = true;
			this.btnLoop.Click += new EventHandler(this.btnLoop_Click);
			//
			// btnLoopStep
			//
			this.btnLoopStep.Location = new Point(25, 23);
			this.btnLoopStep.Margin = new Padding(4);
			this.btnLoopStep.Name = "btnLoopStep";
			this.btnLoopStep.Size = new Size(115, 28);
			this.btnLoopStep.TabIndex = 7;
			this.btnLoopStep.Text = "Single&Loop";
			this.btnLoopStep.UseVisualStyleBackColor = true;
			this.btnLoopStep.Click += new EventHandler(this.btnLoopStep_Click);
			//
			// btnBreak
			//
			this.btnBreak.Location = new Point(25, 98);
			this.btnBreak.Margin = new Padding(4);
			this.btnBreak.Name = "btnBreak";
			this.btnBreak.Size = new Size(115, 28);
			this.btnBreak.TabIndex = 104;
			this.btnBreak.Text = "Sto&pLoop";
			this.btnBreak.UseVisualStyleBackColor = true;
			this.btnBreak.Click += new EventHandler(this.btnBreak_Click);
			//
			// grpLoop
			//
			this.grpLoop.Controls.Add(this.btnBreak);
			this.grpLoop.Controls.Add(this.btnLoopStep);
			this.grpLoop.Controls.Add(this.btnLoop);
			this.grpLoop.Location = new Point(141, 7);
			this.grpLoop.Margin = new Padding(4);
			this.grpLoop.Name = "grpLoop";
			this.grpLoop.Padding = new Padding(4);
			this.grpLoop.Size = new Size(168, 138);
			this.grpLoop.TabIndex = 10000;
			this.grpLoop.TabStop = false;
			this.grpLoop.Text = "Loop";
			//
			// lblDebug
			//
			this.lblDebug.AutoSize = true;
			this.lblDebug.Location = new Point(148, 153);
			this.lblDebug.Margin = new Padding(4, 0, 4, 0);
			this.lblDebug.Name = "lblDebug";
			this.lblDebug.Size = new Size(84, 17);
			this.lblDebug.TabIndex = 9999;
			this.lblDebug.Text = "DebugLevel";
			//
			// frmMain
			//
			this.AutoScaleDimensions = new SizeF(8F, 16F);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.ClientSize = new Size(1169, 575);
			this.Controls.Add(this.btnCheckRequest);
			this.Controls.Add(this.btnGetClientList);
			this.Controls.Add(this.btnDisconnect);
			this.Controls.Add(this.txtDebugLevel);
			this.Controls.Add(this.btnConnect);
			this.Controls.Add(this.lblDebug);
			this.Controls.Add(this.chkWOM);
			this.Controls.Add(this.grpLoop);
			this.Controls.Add(this.GrpCommand);
			this.Controls.Add(this.grpClient);
			this.Controls.Add(this.txtDebug);
			this.Margin = new Padding(4);
			this.Name = "frmMain";
			this.Text = "DBManager Test";
			this.Load += new EventHandler(this.frmMain_Load);
			this.FormClosed += new FormClosedEventHandler(this.frmMain_FormClosed);
			this.grpClient.ResumeLayout(false);
			this.grpClient.PerformLayout();
			this.GrpCommand.ResumeLayout(false);
			this.GrpCommand.PerformLayout();
			this.grpLoop.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();
		}

		#endregion
	}
}
