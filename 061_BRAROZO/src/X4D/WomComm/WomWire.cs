/*
 * Implements Wire on the WOM interop layer. A configuration repository creates and finds queues,
 * and a system object sends and receives control messages, both addressed by the connection id
 * given at construction. The two interop objects are [ThreadStatic] and created lazily, so each
 * thread gets its own; this matters because MultiThreadCapable returns true and Socket then ticks
 * on thread-pool threads. Lookups throw when the queue list cannot be fetched and return null when
 * nothing matches.
 */
using System;
using System.Threading;

using Timer = System.Threading.Timer;
using Encoding = System.Text.Encoding;
using System.Diagnostics;

namespace BRAROZO.X4D.WomComm {

	using ConfigurationRepository = Zendelor.WOM.Interop.ConfigurationRepository;
	using ConfigurationRepositoryClass = Zendelor.WOM.Interop.ConfigurationRepositoryClass;
	using System = Zendelor.WOM.Interop.System;
	using SystemClass = Zendelor.WOM.Interop.SystemClass;
	using TACTION = Zendelor.WOM.Interop.TACTION;
	using TCONFIGMESSAGE = Zendelor.WOM.Interop.TCONFIGMESSAGE;
	using TCONTROLMESSAGE = Zendelor.WOM.Interop.TCONTROLMESSAGE;
	using TDOMAININFO = Zendelor.WOM.Interop.TDOMAININFO;
	using TDOMAININFOC = Zendelor.WOM.Interop.TDOMAININFOC;
	using TPROGRAMINFO = Zendelor.WOM.Interop.TPROGRAMINFO;
	using TPROGRAMINFOC = Zendelor.WOM.Interop.TPROGRAMINFOC;
	using TQUEUEINFO = Zendelor.WOM.Interop.TQUEUEINFO;
	using TQUEUEINFOC = Zendelor.WOM.Interop.TQUEUEINFOC;

	using Trace = System.Diagnostics.Debug;

	internal class WomWire : Wire
	{
		/// <summary>
		/// A [ThreadStatic] field starts null on every thread, so WomConfigRep creates one
		/// repository per thread on first use.
		/// </summary>
		[ThreadStatic]
		private static ConfigurationRepository _womConfig;
		[ThreadStatic]
		private static System _womSystem;

		private int womConnId;

		public WomWire(int womConnectionId)
		{
			womConnId = womConnectionId;
		}

		/// <summary>
		/// The id and result of CreateQueue are not used; the queue is found again by name, giving
		/// null if none matches and an exception if several do.
		/// </summary>
		public Queue CreatePrivateQueue(String name)
		{
			int queueId = -1;
			WomConfigRep.CreateQueue(womConnId,
									 Zendelor.WOM.Interop.EQUEUETYPE.EQ_TYPE_PRIVATE,
									 /* unknown signal */ -1,
									 /* unknown signal resulting mode */ 0,
									 name,
									 name,
									 null,
									 ref queueId);

			return GetQueueByName(name);
		}

		public Queue GetQueueById(int id)
		{
			TQUEUEINFO[] ar = null;
			Queue ret = null;

			if (WomConfigRep.GetQueueList(womConnId, ref ar) == false)
			{
				throw new ApplicationException("Unable to fetch queue list from WOM server");
			}

			try
			{
				// First throws when no queue has that id, and the empty catch turns this into a
				// null result.
				TQUEUEINFO queue = global::System.Linq.Enumerable.First(ar, q => q.lId == id);

				ret = new Queue(queue.lId, queue.sInternalId);
			}
			catch (Exception)
			{
			}

			return ret;
		}

		public Queue GetQueueByName(String name)
		{
			TQUEUEINFO[] queues = null;
			Queue ret = null;

			if (WomConfigRep.GetQueueList(womConnId, ref queues) == false)
			{
				throw new ApplicationException("Unable to fetch queue list from WOM server");
			}

			foreach (TQUEUEINFO queue in queues)
			{

				// Matches the exact name or a longer name that embeds it between underscores, e.g.
				// "x_WomComm|svc|a_y" for "WomComm|svc|a".
				if (queue.sName.Contains("_" + name + "_") || queue.sName == name)
				{
					// A second match throws instead of picking one.
					if (ret != null)
					{
						Socket.DebPrint("ERROR There is more than one queue with name '" + name + "'");
						throw new InvalidOperationException("There is more than one queue with name '" + name + "'");
					}

					ret = new Queue(queue.lId, queue.sInternalId);
				}
			}

			return ret;
		}

		public bool ReceiveControlMessage(int queueId, ref object data)
		{

			TCONTROLMESSAGE message = new TCONTROLMESSAGE();

			// ProgIds currently not evaluated. use 0.
			bool ret = WomSystem.ReceiveControlMessage(womConnId, queueId, 0, ref message);

			// data is assigned even when ret is false; Socket reads it only while this returns
			// true.
			data = message.vBody;
			return ret;
		}

		public void SendControlMessage(Object data, Queue srcqueue, Queue dstqueue)
		{
			// Both queues need an internal id because the message addresses queues by it; the
			// source becomes the response queue.
			if (string.IsNullOrEmpty(srcqueue.InternalId))
			{
				throw new InvalidOperationException("Internal bug: Source queue's internal id must not be empty.");
			}
			if (string.IsNullOrEmpty(dstqueue.InternalId))
			{
				throw new InvalidOperationException("Internal bug: Destination queue's internal id must not be empty.");
			}

			TCONTROLMESSAGE cntlMsg = new TCONTROLMESSAGE
			{
				vBody = data,
				sResponseQueue = srcqueue.InternalId,
				sTargetQueue = dstqueue.InternalId

				// ProgId currently not evaluated, do not set (internally 0 is used)
			};

			// Send message
			WomSystem.SendControlMessage(womConnId, ref cntlMsg);
		}

		private ConfigurationRepository WomConfigRep
		{
			get
			{
				if (_womConfig == null)
				{
					_womConfig = new ConfigurationRepositoryClass();
				}

				return _womConfig;
			}
		}

		private System WomSystem
		{
			get
			{
				if (_womSystem == null)
				{
					_womSystem = new SystemClass();
				}

				return _womSystem;
			}
		}

		/// <summary>
		/// True makes Socket use a System.Timers.Timer, whose ticks run on pool threads.
		/// </summary>
		public bool MultiThreadCapable
		{
			get
			{
				return true;
			}
		}
	}
}
