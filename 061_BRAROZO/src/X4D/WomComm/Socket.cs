/*
 * Runs a connection-oriented request/response channel over control messages on a Wire. A listening
 * socket (Listen) polls its named queue for SYN messages. For each accepted client it creates a
 * fresh Socket whose Accept makes a private queue and answers with SYNACK, while a client socket
 * (Connect) sends SYN and waits for that SYNACK. All receiving happens in timer_tick, which runs
 * every 1.5 s; the _timer_do* flags pick the mode: listening, awaiting confirmation, or connected
 * with keepalives and payload traffic. Payloads are framed by AssemblePackets, reassembled per
 * request number by PacketBuffer, and handed to the EndpointInterface to compute or receive a
 * response.
 */
using System;
using System.Threading;
using System.Collections.Generic;
using System.Text;
using Timer = System.Threading.Timer;

namespace BRAROZO.X4D.WomComm
{
	using Trace = System.Diagnostics.Debug;

	/// <summary>
	/// Communication between applications on BRAROZO WOM L2 message bus.
	/// </summary>
	public class Socket 
	{
		#region Constants

		/// <summary>
		/// Stored in header byte 9; timer_tick treats any value other than the request value as a
		/// response.
		/// </summary>
		private const byte PACKET_MEANING_REQUEST	= 0;
		private const byte PACKET_MEANING_RESPONSE	= 1;

		private const int PACKET_MAXIMUM_LENGTH		= 64000;
		/// <summary>
		/// Ten bytes: an 8-byte request number, a one-byte slice index and a one-byte meaning,
		/// which leaves at most 63990 payload bytes per packet.
		/// </summary>
		private const int PACKET_HEADER_LENGTH		= sizeof(ulong) + 2 * sizeof(byte);

		#endregion

		#region Variables

		/// <summary>
		/// Next request number handed out by Send; it starts at 1 and is incremented under
		/// lock(this), so concurrent senders get distinct numbers.
		/// </summary>
		private ulong requestCounter = 1;

		/// <summary>
		/// DateTime.Now.Ticks of the last ALIVE or payload packet from the far side, or of
		/// connection setup; timer_tick compares it against a 60-second limit.
		/// </summary>
		private long _livecheck_last_far_alive_packet;
		/// <summary>
		/// Ticks left before a pending Connect gives up; Connect sets it and timer_tick counts it
		/// down.
		/// </summary>
		private long _synack_timeout_counter = 0;

		/// <summary>
		/// Mode switches read by timer_tick; Listen, Connect, Accept and a received SYNACK each set
		/// the whole combination. _timer_skip marks a tick in progress so that an overlapping tick
		/// does no work.
		/// </summary>
		private bool _timer_doCheckForAlivePackets, _timer_doCheckForIncomingClientConnections, _timer_doCheckForIncomingServerConfirmation, _timer_doCheckForPayloadPackets, _timer_doSendAlivePackets, _timer_doSynackTimeoutCheck, _timer_skip;
		/// <summary>
		/// Lock object guarding only _timer_skip.
		/// </summary>
		private object _timer_skip_semaphore;

		private Wire _wire;

		/// <summary>
		/// Internal ids of far queues connected through this socket. On a listening socket, Accept
		/// of each spawned connection adds to this set, so its Count drives the single-connection
		/// check and GetServerToClientConnectionCount.
		/// </summary>
		private HashSet<string> connectionsOnThisServerSocket_farqueuelist = new HashSet<string>();

		/// <summary>
		/// Queue this socket receives on: the listening queue, a client's private queue, or the
		/// private queue that Accept creates for one server-side connection.
		/// </summary>
		private Queue myQueue;
		/// <summary>
		/// Peer queue; non-null means connected (IsConnected), and SendPacket uses it as the
		/// default target.
		/// </summary>
		private Queue farQueue;
		/// <summary>
		/// Keeps incoming requests, numbered by the far side, apart from responses, numbered by
		/// this side's Send, because the two numbers can coincide.
		/// </summary>
		private PacketBuffer packetBufferRequests;
		private PacketBuffer packetBufferResponses;

		/// <summary>
		/// For a client this endpoint's Socket is this socket (set in Connect); for a server-side
		/// connection it is the listening socket (set in timer_tick).
		/// </summary>
		private EndpointInterface endpointInterface;
		private ServerInterface serverInterface;

		/// <summary>
		/// Set by Listen; false makes the listener refuse a SYN while any connection is recorded.
		/// </summary>
		private bool multipleConnectionsAllowed = false;

		/// <summary>
		/// Either a System.Timers.Timer or a Windows Forms timer, chosen in the constructor by
		/// Wire.MultiThreadCapable; it is stored as object, so Disconnect tries both casts.
		/// </summary>
		private object timer;
		private Action<string> farqueueDisconnectedHandler;

		/// <summary>
		/// Called with a reason text on RST, on a keepalive or SYNACK timeout, or on a failed
		/// keepalive send. When it is unset on this socket, the one on endpointInterface.Socket is
		/// used instead.
		/// </summary>
		public Action<string> FarqueueDisconnectedHandler {
			get {
				return farqueueDisconnectedHandler;
			}
			set {
				farqueueDisconnectedHandler = value;
			}
		}

		#endregion

		#region Public interface

		/// <exception cref="InvalidOperationException">If no new private queue for receiving messages could be created.</exception>
		public void Connect(string serviceName, string instanceName, EndpointInterface endpointInterface)
		{
			// The endpoint must point back here so that Disconnect and the handler fallback find
			// this socket.
			endpointInterface.Socket = this;
			this.endpointInterface = endpointInterface;

			int tries = 50;
			myQueue = null;

			Random r = new Random();
			// Random names may collide with existing queues, so creation is retried; the
			// post-decrement test lets tries run from 50 down to 0, which is at most 51 attempts.
			while (myQueue == null && tries-- >= 0)
			{
				myQueue = _wire.CreatePrivateQueue("WomComm|client|"+r.Next());
			}

			if (myQueue == null)
			{
				throw new InvalidOperationException("Client was unable to create new private queue for receiving server messages.");
			}

			// Must equal the name Listen builds, e.g. service "svc" and instance "a" give
			// "WomComm|svc|a".
			string farqueuename = "WomComm|"+serviceName+"|"+instanceName;
			Queue farqueue = _wire.GetQueueByName(farqueuename);

			if (farqueue == null)
			{
				throw new InvalidOperationException("Could not find servers main queue '"+farqueuename+"'.");
			}

			// The SYN carries this private queue's id and internal id so the server can address
			// its reply; the server parses them as SYN|<id>|<internalId>.
			Encoding e = Encoding.UTF8;

			// Syn packet
			SendPacket(e.GetBytes("SYN|"+myQueue.QueueId+"|"+myQueue.InternalId), farqueue);

			// New timer state
			_timer_doSendAlivePackets = false;
			_timer_doCheckForIncomingClientConnections = false;
			_timer_doCheckForIncomingServerConfirmation = true;
			_timer_doCheckForAlivePackets = false;
			_timer_doCheckForPayloadPackets = false;
			_timer_doSynackTimeoutCheck = true;
			// The client waits only for SYNACK. The counter drops by one per 1.5 s tick, so the
			// attempt gives up after 101 ticks, about 151.5 seconds.
			_synack_timeout_counter = 100;

			DebPrint("Clients tries to connect to farqueue " + farqueue + " with nearqueue " + myQueue.InternalId, false);
		}

		/// <exception cref="InvalidOperationException">If no new private queue could be created.</exception>
		public void Listen(string serviceName, string instanceName, ServerInterface serverInterface, bool multipleConnectionsAllowed = false)
		{
			this.multipleConnectionsAllowed = multipleConnectionsAllowed;
			this.serverInterface = serverInterface;

			string myqueuename = "WomComm|" + serviceName + "|" + instanceName;
			// No retry here, because the name must be the fixed one that clients look up.
			myQueue = _wire.CreatePrivateQueue(myqueuename);
			if (myQueue == null)
			{
				throw new InvalidOperationException("Unable to create new private queue '" + myqueuename + "' for listening.");
			}

			// New timer state
			_timer_doSendAlivePackets = false;
			// Listening mode: only SYN packets are looked for, with no keepalives and no payload.
			_timer_doCheckForIncomingClientConnections = true;
			_timer_doCheckForIncomingServerConfirmation = false;
			_timer_doCheckForAlivePackets = false;
			_timer_doCheckForPayloadPackets = false;
			_timer_doSynackTimeoutCheck = false;

			string msg = "Server listens for incoming connections on " + myQueue + " (" + myqueuename + ")";
			DebPrint(msg, false);
		}

		public void Disconnect(EndpointInterface sourceEndpoint, string msg="")
		{
			// Only one of the two casts can succeed. Stopping the timer prevents further ticks,
			// but a tick already running still finishes.
			System.Windows.Forms.Timer myTimer = timer as System.Windows.Forms.Timer;
			System.Timers.Timer myoTimer = timer as System.Timers.Timer;

			// Stop timer
			if (myoTimer != null)
			{
				myoTimer.Stop();
			}
			if (myTimer != null)
			{
				myTimer.Stop();
			}
			// A tick already running (the one that handed on a Detached reply) sends no keepalive afterwards.
			KeepSilence();

			DebPrint("Disconnection from nearqueue " + this.myQueue.InternalId, false);
			if (this.farQueue != null)
			{
				// Removes the entry both here and on endpointInterface.Socket; for a server-side
				// connection the latter is the listening socket, where Accept recorded the far
				// queue.
				connectionsOnThisServerSocket_farqueuelist.Remove(this.farQueue.InternalId);

				if (endpointInterface != null && endpointInterface.Socket != null)
				{
					endpointInterface.Socket.connectionsOnThisServerSocket_farqueuelist.Remove(this.farQueue.InternalId);
				}

				DebPrint("... and farqueue " + this.farQueue, false);
			}
			// The given endpoint's target may differ from farQueue, so its entry is removed as
			// well.
			if (sourceEndpoint != null && sourceEndpoint.TargetQueue != null)
			{
				connectionsOnThisServerSocket_farqueuelist.Remove(sourceEndpoint.TargetQueue.InternalId);

				if (endpointInterface != null && endpointInterface.Socket != null)
				{
					endpointInterface.Socket.connectionsOnThisServerSocket_farqueuelist.Remove(sourceEndpoint.TargetQueue.InternalId);
				}

				DebPrint("... and farqueue " + sourceEndpoint.TargetQueue, false);
			}
			DebPrint("... with message: " + msg, false);

			try
			{
				// RST goes to the endpoint's target, or else to farQueue; an exception while
				// sending is only logged, so Disconnect still clears farQueue.
				var tq = (sourceEndpoint != null ? sourceEndpoint.TargetQueue : farQueue);
				Encoding e = System.Text.Encoding.UTF8;
				// Format RST%<queueId>%<internalId>%<message>, which the receiver splits on '%'.
				SendPacket(e.GetBytes("RST%" + myQueue.QueueId + "%" + myQueue.InternalId + "%" + msg), tq);
			}
			catch(Exception xyz)
			{
				DebPrint("Reset packet could not be sent from nearqueue " + this.myQueue + " to " + this.farQueue + ": " + xyz.GetType().Name + " " + xyz.StackTrace, false);
			}

			// Cleared last so the RST above can still fall back to farQueue; afterwards
			// IsConnected returns false.
			farQueue = null;
		}

		public int GetServerToClientConnectionCount()
		{
			// On a listening socket this counts live server-side connections, since Accept and
			// Disconnect update this set on it.
			return connectionsOnThisServerSocket_farqueuelist.Count;
		}

		public bool IsConnected()
		{
			return farQueue != null;
		}

		#endregion

		#region Public static (debugging)

		/// <summary>
		/// Static, so one subscriber receives log lines from every socket; DebPrint raises it with
		/// a null sender.
		/// </summary>
		public static event EventHandler<LogMessageEventArgs> WomCommLogMessageArrived;

		public class LogMessageEventArgs : EventArgs
		{
			private bool _IsForDebug;

			private string _Message;

			public LogMessageEventArgs(string msg, bool forDebug)
			{
				this.Message = msg;
				this.IsForDebug = forDebug;
			}

			public bool IsForDebug
			{
				get { return _IsForDebug; }
				private set { _IsForDebug = value; }
			}

			public string Message
			{
				get { return _Message; }
				private set { _Message = value; }
			}
		}

		/// <summary>
		/// Writes to the debug trace, then raises WomCommLogMessageArrived; an exception from a
		/// subscriber is caught and dropped, so it does not reach the caller.
		/// </summary>
		public static void DebPrint(string msg, bool isDebug=false)
		{
			Trace.Print("WomComm: " + msg);
			if (WomCommLogMessageArrived != null)
			{
				try
				{
					WomCommLogMessageArrived(null, new LogMessageEventArgs(msg, isDebug));

				}
				catch (Exception ex)
				{
					string errormsg = ex.Message;
				}
			}
		}

		public static void LogPacket(byte[] payload, string prefix)
		{
			// Marked as debug output; the whole packet, header included, is decoded as UTF-8.
			DebPrint(prefix + ": " + System.Text.Encoding.UTF8.GetString(payload), true);
		}

		#endregion

		#region Internals

		/// <summary>
		/// Starts a 1500 ms timer at once with every mode flag off, so ticks do nothing until
		/// Listen, Connect or Accept sets a mode.
		/// </summary>
		internal Socket(Wire wire)
		{
			this._wire = wire;

			packetBufferRequests = new PacketBuffer();
			packetBufferResponses = new PacketBuffer();

			_timer_skip = false;
			_timer_skip_semaphore = new object();
			_timer_doSendAlivePackets = false;
			_timer_doCheckForIncomingClientConnections = false;
			_timer_doCheckForIncomingServerConfirmation = false;
			_timer_doCheckForAlivePackets = false;
			_timer_doCheckForPayloadPackets = false;
			_timer_doSynackTimeoutCheck = false;

			// Create newly configured timer
			if (wire.MultiThreadCapable)
			{
				System.Timers.Timer myoTimer =new System.Timers.Timer();
				myoTimer.Interval = 1500;
				// Elapsed runs on thread-pool threads, which is why timer_tick guards against
				// overlapping runs with _timer_skip.
				myoTimer.Elapsed += delegate(object debug_sender, System.Timers.ElapsedEventArgs debug_e) { timer_tick(debug_sender, null); };
				myoTimer.Start();
				this.timer = myoTimer;
			}
			else
			{
				System.Windows.Forms.Timer myTimer = new System.Windows.Forms.Timer();
				myTimer.Interval = 1500;
				// A Windows Forms timer ticks on the thread that owns its message loop.
				myTimer.Tick += new EventHandler(this.timer_tick);
				myTimer.Start();
				this.timer = myTimer;
			}

			DebPrint("Socket created", false);
		}

		/// <summary>
		/// Frames the payload under a fresh request number and sends every packet to the endpoint's
		/// target. The far side answers with the same number, so the caller can match the later
		/// GotResponse by the returned value.
		/// </summary>
		internal ulong Send(byte[] payload, EndpointInterface sourceEndpoint)
		{
			LogPacket(payload, "Sending a packet");

			if (sourceEndpoint.TargetQueue == null)
			{
				throw new InvalidOperationException("Tried to send something onto an unconnected socket");
			}

			ulong requestNumber;
			lock (this)
			{
				requestNumber = this.requestCounter++;
			}

			// The last array element is the tail packet, which tells the receiver the slice count.
			byte[][] packets = AssemblePackets(requestNumber, PACKET_MEANING_REQUEST, payload);

			Queue dstq = sourceEndpoint.TargetQueue;
			foreach (byte[] packet in packets)
			{
				SendPacket(packet, dstq);
			}

			return requestNumber;
		}

		#endregion

		#region Static

		/// <summary>
		/// Sends from myQueue; a null target falls back to farQueue, which Accept, response packets
		/// and ALIVE rely on.
		/// </summary>
		private void SendPacket(byte[] payload, Queue targetQueue = null)
        {
            _wire.SendControlMessage(payload, this.myQueue, targetQueue != null ? targetQueue : farQueue);
        }

        /// <summary>
        /// Runs on the new per-connection Socket that the listener created. It records the client's
        /// queue as the peer, creates a private queue, and sends SYNACK with that queue's id so the
        /// client talks to this queue instead of the listening one.
        /// </summary>
        protected void Accept(string farqueuename, int queueId)
        {
            // farQueue must be set before SYNACK goes out, because SendPacket with a null target
            // uses it.
            endpointInterface.TargetQueue = this.farQueue = new Queue(queueId, farqueuename);

            int tries = 50;
            Random r = new Random();
            myQueue = null;
            // Same retry as Connect: at most 51 attempts.
            while (myQueue == null && tries-- >= 0)
            {
                myQueue = _wire.CreatePrivateQueue("WomComm|server|" + r.Next());
            }

            if (myQueue == null)
            {
                throw new InvalidOperationException("Server was unable to create new private queue for receiving client messages.");
            }

            // SYNACK
            SendPacket(Encoding.UTF8.GetBytes("SYNACK|" + myQueue.QueueId), null);

            // Livecheck
            _livecheck_last_far_alive_packet = DateTime.Now.Ticks;

            // New timer state
            _timer_doSendAlivePackets = true;
            // Connected mode: keepalives are sent and checked, and payload packets are accepted.
            _timer_doCheckForIncomingClientConnections = false;
            _timer_doCheckForIncomingServerConfirmation = false;
            _timer_doCheckForAlivePackets = true;
            _timer_doCheckForPayloadPackets = true;
            _timer_doSynackTimeoutCheck = false;

            DebPrint("Server accepts an incoming connection on nearqueue " + this.myQueue.InternalId, false);

            // endpointInterface.Socket is the listening socket here, so the connection is counted
            // there for the single-connection check.
            this.endpointInterface.Socket.connectionsOnThisServerSocket_farqueuelist.Add(this.farQueue.InternalId);
        }

        /// <summary>
        /// Cuts the payload into slices of at most 63990 bytes, each prefixed by the header, and
        /// appends a header-only tail whose index byte holds the slice count. Example: 100000 bytes
        /// give 100000/63990+1 = 2 slices of 63990 and 36010 bytes plus a tail with index 2, three
        /// packets in all.
        /// </summary>
        protected static byte[][] AssemblePackets(ulong requestNumber, byte meaning, byte[] payload)
        {
            int packetsLength = payload.Length;
            int src = 0;

            int numberOfPackets = packetsLength / (PACKET_MAXIMUM_LENGTH - PACKET_HEADER_LENGTH) + 1;

            // One slot more than the slices, for the tail.
            byte[][] ret = new byte[numberOfPackets + 1][];
            byte[] requestArr = UInt64ToByteArr(requestNumber);

            for (int i = 0; i < numberOfPackets; i++)
            {
                int sliceLength = Math.Min(packetsLength, PACKET_MAXIMUM_LENGTH - PACKET_HEADER_LENGTH);
                packetsLength -= sliceLength;

                byte[] currPacket = new byte[sliceLength + PACKET_HEADER_LENGTH];

                for (int j = 0; j < 8; j++)
                {
                    currPacket[j] = requestArr[j];
                }

                currPacket[sizeof(ulong)] = (byte)i;
                currPacket[sizeof(ulong) + 1] = (byte)meaning;

                // src advances by each slice, so the slices cover the payload in order.
                Array.Copy(payload, src, currPacket, PACKET_HEADER_LENGTH, sliceLength);
                src += sliceLength;
                ret[i] = currPacket;
            }

            // IsTail recognises this packet because its length equals the header length.
            byte[] tailPacket = new byte[PACKET_HEADER_LENGTH];

            for (int j = 0; j < 8; j++)
            {
                tailPacket[j] = requestArr[j];
            }

            tailPacket[sizeof(ulong)] = (byte)numberOfPackets;
            tailPacket[sizeof(ulong) + 1] = meaning;

            ret[ret.Length - 1] = tailPacket;

            return ret;
        }

        /// <summary>
        /// Little-endian, matching UInt64ToByteArr: byte 0 is the least significant, so 1 reads
        /// back from 01 00 00 00 00 00 00 00. Only the first 8 bytes of v are read.
        /// </summary>
        protected static ulong ByteArrToUInt64(byte[] v)
        {
            ulong res = 0;

            for (int i = 0; i < 8; i++)
            {
                ulong b = v[i];
                res += (b << (i * 8));
            }

            return res;
        }

        /// <summary>
        /// Extracts one byte at a time from the lowest, the inverse of ByteArrToUInt64.
        /// </summary>
        protected static byte[] UInt64ToByteArr(ulong v)
        {
            byte[] res = new byte[8];

            for (int i = 0; i < 8; i++)
            {
                ulong cr = ((ulong)0xff) << i * 8;

                res[i] = (byte)((v & cr) >> i * 8);
            }

            return res;
        }

        protected static byte GetMeaning(byte[] packet)
        {
            return packet[sizeof(ulong) + 1];
        }

        protected static byte GetPacketOrderIdx(byte[] packet)
        {
            return packet[sizeof(ulong)];
        }

        /// <param name="packets">Must be ordered by packet order idx.</param>
        protected static byte[] GetPayload(byte[][] packets)
        {
            // Makes two passes: the first sizes the result from the non-tail packets, the second
            // copies their bodies in array order, so the caller's ordering fixes the byte order.
            long total = 0;

            for (int i = 0; i < packets.Length; i++)
            {
                if (IsTail(packets[i]) == false)
                {
                    total += packets[i].Length - PACKET_HEADER_LENGTH;
                }
            }

            byte[] ret = new byte[total];
            int trg = 0;

            for (int i = 0; i < packets.Length; i++)
            {
                byte[] currPacket = packets[i];
                int currPacketLen = currPacket.Length - PACKET_HEADER_LENGTH;

                if (IsTail(currPacket) == false)
                {
                    Array.Copy(currPacket, PACKET_HEADER_LENGTH, ret, trg, currPacketLen);
                    trg += currPacketLen;
                }


            }

            return ret;
        }

        protected static ulong GetRequestNumber(byte[] packet)
        {
            // The request number is the first 8 bytes of every packet.
            return ByteArrToUInt64(packet);
        }

        protected static bool IsTail(byte[] packet)
        {
            return packet.Length == PACKET_HEADER_LENGTH;
        }

        #endregion

        /// <summary>
        /// Drives the protocol. It drains myQueue of every waiting message and dispatches each one
        /// by prefix, or as a payload packet, according to the mode flags. Then it checks the
        /// keepalive and SYNACK timeouts and sends ALIVE.
        /// </summary>
        private void timer_tick(object sender, EventArgs e)
        {
            try
            {
                bool _skip;
                // Test-and-set under the lock: a tick that finds _timer_skip already true skips
                // the body, so one socket never runs two bodies at once.
                lock (_timer_skip_semaphore)
                {
                    _skip = _timer_skip;
                    _timer_skip = true;
                }

                if (_skip == false)
                {
                    // Wait for packets from farqueue
                    if (_timer_doCheckForIncomingClientConnections ||
                        _timer_doCheckForIncomingServerConfirmation ||
                        _timer_doCheckForPayloadPackets ||
                        _timer_doCheckForAlivePackets)
                    {
                        object data = null;
                        // Loops until the wire reports no message, so one tick can process many
                        // packets.
                        while (_wire.ReceiveControlMessage(this.myQueue.QueueId, ref data))
                        {
                            byte[] packet = (byte[])data;
                            LogPacket(packet, "Received a packet");
                            // Got a packet.
                            string str = Encoding.UTF8.GetString(packet);

                            // Set by each control branch so the same packet is not also taken as
                            // payload.
                            bool _handled = false;

                            // SYN
                            if (_timer_doCheckForIncomingClientConnections)
                            {
                                if (str.StartsWith("SYN|"))
                                {
                                    // When a single connection is allowed and one exists, the
                                    // rejected client gets a reset; the listener keeps listening.
                                    if (multipleConnectionsAllowed == false && connectionsOnThisServerSocket_farqueuelist.Count > 0)
                                    {
                                        // The id runs from index 4 to the next '|'; e.g.
                                        // "SYN|17|abc" gives seppos 6, id "17" and internal id
                                        // "abc".
                                        int seppos = str.IndexOf("|", 4);
                                        string farQueueId = str.Substring(4, seppos - 4);
                                        string farqueuename = str.Substring(seppos + 1);

                                        Queue refusedQueue = new Queue(int.Parse(farQueueId), farqueuename);


                                        SendPacket(Encoding.UTF8.GetBytes("RST%" + myQueue.QueueId + "%" + myQueue.InternalId + "%multiple connections are not allowed!"), refusedQueue);
                                    }
                                    else
                                    {
                                        int seppos2 = str.IndexOf("|", 4);
                                        string farQueueId2 = str.Substring(4, seppos2 - 4);
                                        string farqueuename2 = str.Substring(seppos2 + 1);

                                        // Each accepted client gets its own Socket and timer,
                                        // while this socket keeps listening.
                                        Socket theConnectedSocket = new Socket(this._wire);

                                        lock (serverInterface)
                                        {
                                            theConnectedSocket.endpointInterface = serverInterface.ConnectionAccepted();
                                        }

                                        // Points the new endpoint at the listening socket. Accept
                                        // and Disconnect use it to update the listener's
                                        // connection set, and it supplies the fallback
                                        // FarqueueDisconnectedHandler.
                                        theConnectedSocket.endpointInterface.Socket = this;

                                        theConnectedSocket.Accept(farqueuename2, int.Parse(farQueueId2));
                                        // Called only after Accept has set TargetQueue and sent
                                        // SYNACK.
                                        serverInterface.ConnectionEstablished(theConnectedSocket.endpointInterface);
                                        DebPrint("Client is connected. new nearqueue: " + theConnectedSocket.myQueue + "; farqueue: " + farqueuename2, false);
                                    }
                                    _handled = true;
                                }
                            }

                            // ALIVE
                            if (_timer_doCheckForAlivePackets)
                            {
                                if (str.StartsWith("ALIVE|"))
                                {
                                    // ALIVE only refreshes the liveness timestamp.
                                    _livecheck_last_far_alive_packet = DateTime.Now.Ticks;
                                    _handled = true;
                                }
                            }

                            // SYNACK
                            if (_timer_doCheckForIncomingServerConfirmation)
                            {
                                if (str.StartsWith("SYNACK|"))
                                {
                                    // The text after "SYNACK|" (7 characters) is the id of the
                                    // server's per-connection queue, which becomes the peer in
                                    // place of the listening queue.
                                    string farQueueId = str.Substring(7);
                                    endpointInterface.TargetQueue = this.farQueue = _wire.GetQueueById(int.Parse(farQueueId));

                                    _livecheck_last_far_alive_packet = DateTime.Now.Ticks;

                                    // Switches to connected mode and ends the SYNACK countdown.
                                    _timer_doSendAlivePackets = true;
                                    _timer_doCheckForIncomingClientConnections = false;
                                    _timer_doCheckForIncomingServerConfirmation = false;
                                    _timer_doCheckForAlivePackets = true;
                                    _timer_doCheckForPayloadPackets = true;
                                    _timer_doSynackTimeoutCheck = false;

                                    // Fired after the target and flags are set, so the endpoint
                                    // can send from its handler.
                                    this.endpointInterface._Fire_ConnectionOpened();

                                    _handled = true;

                                    DebPrint("Got SYNACK from server. nearqueue: " + this.myQueue + "; farqueue: " + endpointInterface.TargetQueue, false);
                                }
                            }

                            // Disconnect
                            if (str.StartsWith("RST%"))
                            {
                                // tmp[2] is the sender's internal id and tmp[3] the optional
                                // reason, empty when absent.
                                var tmp = str.Split('%');
                                string errormsg = tmp.Length > 3 ? tmp[3] : "";

                                DebPrint("Got an RST packet: " + this.myQueue + "; farqueue: " + tmp[2], false);
                                // Disconnect stops the timer and sends an RST in return; the
                                // handler is told afterwards, with the far side's reason.
                                Disconnect(endpointInterface);

                                // The handler on this socket wins; otherwise the one on
                                // endpointInterface.Socket is used, which for a server-side
                                // connection is the listener's.
                                if (FarqueueDisconnectedHandler != null)
                                {
                                    FarqueueDisconnectedHandler(errormsg);
                                }
                                else if (endpointInterface != null && endpointInterface.Socket != null && endpointInterface.Socket.FarqueueDisconnectedHandler != null)
                                {
                                    endpointInterface.Socket.FarqueueDisconnectedHandler(errormsg);
                                }

                                _handled = true;
                            }

                            if (_timer_doCheckForPayloadPackets)
                            {
                                // Anything unhandled of at least 10 bytes is taken as a payload
                                // packet, and its arrival also counts as a sign of life.
                                if (_handled == false && packet.Length >= PACKET_HEADER_LENGTH)
                                {
                                    ulong reqnr = GetRequestNumber(packet);
                                    _livecheck_last_far_alive_packet = DateTime.Now.Ticks;

                                    if (GetMeaning(packet) == PACKET_MEANING_REQUEST)
                                    {
                                        // A request has come in!
                                        byte[][] pckt = packetBufferRequests.AddGetPackets(packet);
                                        // Non-null only once the tail and every slice have
                                        // arrived.
                                        if (pckt != null)
                                        {
                                            byte[] packetPayload = GetPayload(pckt);
                                            byte[] response = endpointInterface.ComputeResponse(packetPayload);

                                            // The response is framed under the request's own
                                            // number so the requester can match it.
                                            foreach (byte[] responsePacket in AssemblePackets(reqnr, PACKET_MEANING_RESPONSE, response))
                                            {
                                                // A null target means it goes to farQueue.
                                                SendPacket(responsePacket);
                                            }
                                        }
                                    }
                                    else
                                    {
                                        byte[][] pckt = packetBufferResponses.AddGetPackets(packet);
                                        if (pckt != null)
                                        {
                                            byte[] packetPayload = GetPayload(pckt);
                                            // These numbers were handed out by this side's Send.
                                            endpointInterface.GotResponse(reqnr, packetPayload);
                                        }
                                    }
                                }
                            }
                        }
                    }

                    // Check livecheck
                    if (_timer_doCheckForAlivePackets)
                    {
                        // 600000000 ticks of 100 ns each make 60 seconds without ALIVE or payload
                        // from the far side.
                        if (DateTime.Now.Ticks - _livecheck_last_far_alive_packet > 600000000)
                        {
                            string msg = "Timeout in communication between nearqueue " + this.myQueue + " and farqueue " + this.farQueue;
                            DebPrint(msg, false);

                            if (FarqueueDisconnectedHandler != null)
                            {
                                FarqueueDisconnectedHandler(msg);
                            }
                            else if (endpointInterface != null && endpointInterface.Socket != null && endpointInterface.Socket.FarqueueDisconnectedHandler != null)
                            {
                                endpointInterface.Socket.FarqueueDisconnectedHandler(msg);
                            }
                            // Here the handler is told before Disconnect, whereas the RST path
                            // tells it afterwards.
                            Disconnect(endpointInterface, msg);
                        }
                    }

                    // Check SYNACK timeout
                    if (_timer_doSynackTimeoutCheck)
                    {
                        // Post-decrement: starting at 100, the test is true on the 101st tick.
                        if (_synack_timeout_counter-- == 0)
                        {
                            // timeout
                            string msg = "Timeout in connecting between nearqueue " + this.myQueue + " and farqueue " + this.farQueue;
                            DebPrint(msg, false);

                            if (FarqueueDisconnectedHandler != null)
                            {
                                FarqueueDisconnectedHandler(msg);
                            }
                            else if (endpointInterface != null && endpointInterface.Socket != null && endpointInterface.Socket.FarqueueDisconnectedHandler != null)
                            {
                                endpointInterface.Socket.FarqueueDisconnectedHandler(msg);
                            }
                            Disconnect(endpointInterface, msg);
                        }
                    }

                    // Send alive packets
                    if (_timer_doSendAlivePackets)
                    {
                        try
                        {
                            // Sent on every tick, about every 1.5 s, well inside the far side's 60
                            // s limit.
                            SendPacket(Encoding.UTF8.GetBytes("ALIVE|"));
                        }
                        catch (Exception xyz)
                        {
                            if (FarqueueDisconnectedHandler != null)
                            {
                                FarqueueDisconnectedHandler("error while sending keepalive packet to farqueue " + this.farQueue + ": " + xyz.Message + " " + xyz.StackTrace);
                            }
                            else if (endpointInterface != null && endpointInterface.Socket != null && endpointInterface.Socket.FarqueueDisconnectedHandler != null)
                            {
                                endpointInterface.Socket.FarqueueDisconnectedHandler("error while sending keepalive packet to socket farqueue " + this.farQueue + ": " + xyz.Message + " " + xyz.StackTrace);
                            }
                            Disconnect(endpointInterface, "error while sending keepalive packet");
                        }
                    }
                }

                lock (_timer_skip_semaphore)
                {
                    // Clears the guard so the next tick runs its body.
                    _timer_skip = false;
                }
            }
            catch (Exception ee)
            {
                // Any exception inside a tick disconnects the socket, e.g. a SYN whose id fails
                // int.Parse.
                DebPrint("General exception: " + ee.GetType().Name + " " + ee.StackTrace, false);
                Disconnect(endpointInterface, ee.GetType().Name + " " + ee.StackTrace);
            }
        }

        /// <summary>
        /// Turns off keepalive sending and the 60 s liveness check; payload and control handling
        /// keep their current settings.
        /// </summary>
        public void KeepSilence()
        {
            this._timer_doSendAlivePackets = false;
            this._timer_doCheckForAlivePackets = false;
        }

        /// <summary>
        /// Collects slices per request number, in any arrival order, until the tail and every slice
        /// up to its count are present.
        /// </summary>
        private class PacketBuffer
        {
            private Dictionary<ulong, PacketAssembly> packets = new Dictionary<ulong, PacketAssembly>();

            /// <summary>
            /// Adds packet to the buffer.
            /// If that was a tail packet or just finished a packet set, it returns all the packets in the set.
            /// Otherwise it returns null.
            /// </summary>
            public byte[][] AddGetPackets(byte[] packet)
            {
                // Packets too short to hold a full header are dropped.
                if (packet == null || packet.Length < PACKET_HEADER_LENGTH)
                {
                    return null;
                }

                ulong requestNumber = Socket.GetRequestNumber(packet);
                byte packetNrInSequence = Socket.GetPacketOrderIdx(packet);

                PacketAssembly currentAssembly;
                byte[][] ret = null;

                lock (packets)
                {
                    if (!this.packets.TryGetValue(requestNumber, out currentAssembly))
                    {
                        currentAssembly = new PacketAssembly();
                        this.packets[requestNumber] = currentAssembly;
                    }

                    // The tail's index byte holds the slice count, not a position.
                    if (Socket.IsTail(packet))
                    {
                        currentAssembly.packetCount = packetNrInSequence;
                    }
                    else
                    {
                        currentAssembly.blobs[packetNrInSequence] = packet;
                    }

                    // Before the tail arrives packetCount is 0, so a stored slice keeps the counts
                    // apart. A repeated index overwrites its entry and does not raise the count.
                    if (currentAssembly.packetCount == currentAssembly.blobs.Keys.Count)
                    {
                        bool complete = true;

                        // Equal counts are not enough: count 2 with indices 0 and 5 fails here,
                        // because each index from 0 to count-1 must be present.
                        for (int i = 0; i < currentAssembly.packetCount; i++)
                        {
                            if (!currentAssembly.blobs.ContainsKey((byte)i))
                            {
                                complete = false;
                                break;
                            }
                        }

                        if (complete)
                        {
                            ret = new byte[currentAssembly.packetCount][];

                            for (byte i = 0; i < currentAssembly.packetCount; i++)
                            {
                                ret[i] = currentAssembly.blobs[i];
                            }

                            // A finished set is removed so its number can be reused; unfinished
                            // sets stay.
                            this.packets.Remove(requestNumber);
                        }
                    }
                }

                return ret;
            }

            private class PacketAssembly
            {
                /// <summary>
                /// Data packets keyed by their index byte; packetCount stays 0 until the tail
                /// arrives.
                /// </summary>
                public Dictionary<byte, byte[]> blobs = new Dictionary<byte, byte[]>();

                public int packetCount = 0;
            }
        }
    }
}
