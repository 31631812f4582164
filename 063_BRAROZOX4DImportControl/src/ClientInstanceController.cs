/*
 * Client side of the import control protocol: a caller connects to a named import instance over a
 * WomComm socket, sends it XML requests and learns the results through events. Attach opens the
 * socket. When the endpoint reports that the connection is open, an Attach request is sent, and
 * the remote Attached reply records the remote protocol version and raises Attached. ImportBatch,
 * GetListOfBatches and Detach each wrap one element in the shared ImportControl envelope and send
 * it. The nested endpoint interface decodes incoming requests and responses and turns them into
 * events or field updates on the owning controller.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Threading;
using System.IO;

using BRAROZO.X4D.WomComm;
using BRAROZO.X4D.Import.Common;

namespace BRAROZO.X4D.Import.Control
{
	public class ClientInstanceController : InstanceController
	{
		internal class MyEndpointInterface : EndpointInterface
		{
			private ClientInstanceController _ctrl;

			public MyEndpointInterface(ClientInstanceController ctrl)
			{
				_ctrl = ctrl;
			}

			/// <summary>
			/// Handles messages that the remote side sends on its own. Only a request with exactly
			/// one child element is inspected, and an empty byte array is always returned as the
			/// reply, whatever the content.
			/// </summary>
			public override byte[] ComputeResponse(byte[] request)
			{
				XmlNode reqNode = Controller.GetImportControlXmlNode(request);

				if (reqNode.ChildNodes.Count == 1)
				{
					XmlNode c = reqNode.FirstChild;

					if (c.Name == "ImportEvent")
					{
						// All three attributes are parsed before the branch, so percentdone and
						// successstate must be present and numeric even on a finished event, or
						// this throws. A finished event reports the final state; any other value
						// of finished reports the percentage.
						bool finished = c.Attributes["finished"].Value == "1";

						int percentDone = Int32.Parse(c.Attributes["percentdone"].Value);
						string batch = c.Attributes["batch"].Value;
						Controller.BatchImportSuccessState state = (Controller.BatchImportSuccessState)Int32.Parse(c.Attributes["successstate"].Value);
						if (finished)
							_ctrl._FireProgressEvent(batch, state);
						else
							_ctrl._FireProgressEvent(batch, percentDone);
					}
                    else if (c.Name == "ImportControlEvent")
                    {
                        string cmd = c.Attributes["ControlMsg"].Value;
                        string msg = c.Attributes["DisplayMsg"].Value;
                        // Only the Disconnect command is acted on, and KeepSilence is called on
                        // the socket before Detached is raised with the display text. Other
                        // control messages are ignored.
                        if (cmd == "Disconnect")
                        {
                            _ctrl.socket.KeepSilence();
                            _ctrl._FireDetachedEvent(msg);
                        }
                    }


					else if (c.Name == "LogMessage")
					{
						string msg = c.InnerText;
						_ctrl._FireLogMessageEvent(msg);
					}
				}

				return new byte[0];
			}

			/// <summary>
			/// Handles replies to requests this client sent, and req is the id that Send returned.
			/// Only an ImportResponse element is examined, and only its first child decides the
			/// case.
			/// </summary>
			public override void GotResponse(ulong req, byte[] response)
			{

				XmlNode respNode = Controller.GetImportControlXmlNode(response);

				XmlNode c = respNode.FirstChild;

				if (c.Name == "ImportResponse")
				{
					c = c.FirstChild;
					if (c == null)
						return;

					if (c.Name == "BatchList")
					{
						BatchList batchlist = new BatchList();
						foreach (XmlNode batch in c.ChildNodes)
						{
							if (batch.Name == "BatchListItem")
							{
								String batchid = batch.Attributes.GetNamedItem("Id").Value;
								String batchDisplayname = batch.Attributes.GetNamedItem("DisplayName").Value;
								ESTATE batchstate = (ESTATE)Int32.Parse(batch.Attributes.GetNamedItem("State").Value);
								batchlist.AddNewItem(batchid, batchDisplayname, batchstate);
							}
						}
						// Assigning a list here is what ends the polling loop in GetListOfBatches.
						_ctrl.batchlist = batchlist;


					}
					else if (c.Name == "Error")
					{
						string errortype = null;
						string msg = null;
						string stacktrace = null;

						XmlNode errorTypeNode = c.Attributes.GetNamedItem("ErrorType");
						XmlNode stacktraceNode = c["Stacktrace"];

						if (errorTypeNode != null)
							errortype = errorTypeNode.InnerText;

						if (stacktraceNode != null)
							stacktrace = stacktraceNode.InnerText;

						// The Error element's InnerText is its own text followed by the Stacktrace
						// text, so the trace length is cut off the end. For example, "Boom" plus
						// trace "at A" gives InnerText "Boomat A" (8 chars), and Substring(0, 4)
						// yields "Boom". This relies on Stacktrace being the last text inside
						// Error.
						msg = stacktraceNode != null ? c.InnerText.Substring(0, c.InnerText.Length - stacktraceNode.InnerText.Length) : c.InnerText;

						_ctrl._FireErrorEvent(errortype, msg, stacktrace);

						// An error that answers the pending batch list request still sets an empty
						// list, so GetListOfBatches returns instead of waiting forever.
						if (req == _ctrl._batchListRequestId)
						{
							_ctrl.batchlist = new BatchList();
						}
					}
					else if (c.Name == "Attached")
					{
						// The version is taken only from the first Attached reply.
						// GetRemoteVersion yields 1 when the envelope has no Version attribute.
						if (_ctrl._remoteProtocolVersion == -1)
						{
							_ctrl._remoteProtocolVersion = Controller.GetRemoteVersion(respNode);
						}
						_ctrl._FireAttachedEvent();
					}
                    else if (c.Name == "Detached")
                    {
                        _ctrl._FireDetachedEvent("Detached by remote site");
						Disconnect("Detached by remote site");
                    }
					else if (c.Name == "Detach")
					{
                        _ctrl._FireDetachedEvent("Detached requested by remote site");
						Thread.Sleep(300);	// give receiver threads and user code enough time to notify their messages on available
						try
						{
							Disconnect("Detached by remote site");

						}
						catch (Exception e)
						{
							// connection might be closed already
							string s = e.Message;
						}
					}


				}
			}


		}

		MyEndpointInterface endpo;
		/// <summary>
		/// Maps each ImportBatch request id to the batch id it named.
		/// </summary>
		private Dictionary<ulong, String> req2batch = new Dictionary<ulong, String>();
		private BatchList batchlist = null;
		private ulong? _attachRequest = null;
		private ulong? _detachRequest = null;
		/// <summary>
		/// Id of the most recent GetBatchList request, compared in GotResponse to recognise an
		/// error that answers it.
		/// </summary>
		private ulong? _batchListRequestId;
		private Socket socket;

		// The protocol version of the remote site, will be set afte ATTACH transaction

		private int _remoteProtocolVersion = -1;


		private String inst;

		/// <summary>
		/// Builds the socket from the WomComm connection id but does not connect; Attach does that.
		/// The ConnectionOpened subscription is what later sends the Attach request, and a
		/// far-queue disconnect raises Detached with the socket's message.
		/// </summary>
		internal ClientInstanceController(String inst, int womConnId)
		{
			this.inst = inst;

			_batchListRequestId = null;

			SocketFactory sf = new SocketFactory(womConnId);
			socket = sf.CreateSocket();
			
			endpo = new MyEndpointInterface(this);
			socket.FarqueueDisconnectedHandler = socket.FarqueueDisconnectedHandler + ((string msg) => 
				{
					_FireDetachedEvent(msg);
				});
			endpo.ConnectionOpened += new EventHandler<EventArgs>(endpo_ConnectionOpened);
		}

		/// <summary>
		/// Runs when the endpoint reports the connection open. It sends an ImportRequest containing
		/// an empty Attach element and keeps the request id.
		/// </summary>
		void endpo_ConnectionOpened(object sender, EventArgs e)
		{
			XmlDocument doc; XmlNode root;
			Controller.CreateXmlDocumentSkeleton("ImportRequest", out doc, out root);
			XmlNode import_attach = doc.CreateElement("Attach");
			root.AppendChild(import_attach);

			MemoryStream memstream = new MemoryStream();
			doc.Save(memstream);

			_attachRequest = endpo.Send(memstream.ToArray());
		}


		/// <summary>
		/// The two overloads cover the two kinds of ImportEvent: this one carries the final success
		/// state, and the one below carries a running percentage. Each event is raised only when it
		/// has subscribers.
		/// </summary>
		internal void _FireProgressEvent(String batchId, Controller.BatchImportSuccessState successState)
		{
			if (Progress != null)
				Progress(this, new ImportProgressEventArgs(batchId, successState));
		}
		internal void _FireProgressEvent(String batchId, int percentDone)
		{
			if (Progress != null)
				Progress(this, new ImportProgressEventArgs(batchId, percentDone));
		}
		internal void _FireErrorEvent(string type, string msg, string stacktrace)
		{
			if (Error != null)
				Error(this, new ImportErrorEventArgs(type, msg, stacktrace));
		}
		internal void _FireLogMessageEvent(string message)
		{
			if (LogMessage != null)
				LogMessage(this, new ImportLogMessageEventArgs(message));
		}
		internal void _FireAttachedEvent()
		{
			if (Attached != null)
				Attached(this, new EventArgs());
		}
		internal void _FireDetachedEvent(string message)
		{
			if (Detached != null)
				Detached(this, new DetachedEventArgs(message));
		}

		public event EventHandler<ImportProgressEventArgs> Progress;
		public event EventHandler<ImportErrorEventArgs> Error;
		public event EventHandler<ImportLogMessageEventArgs> LogMessage;
		public event EventHandler<ImportReverseControlEventArgs> Disconnect;
		public event EventHandler<EventArgs> Attached;
		public class DetachedEventArgs : EventArgs
		{
			private string _message;
            public DetachedEventArgs(string msg) { this.Message = msg; }
			public string Message { get { return _message; } private set { _message = value; } }
		}
		public event EventHandler<DetachedEventArgs> Detached;

		/// <summary>
		/// Sends an ImportRequest with an ImportBatch element whose BatchId attribute holds
		/// batchId. It returns at once; results arrive as Progress or Error events.
		/// </summary>
		public void ImportBatch(String batchId)
		{
			XmlDocument doc; XmlNode root; 
			Controller.CreateXmlDocumentSkeleton("ImportRequest", out doc, out root);
			
			XmlNode import_batch = doc.CreateElement("ImportBatch");
			root.AppendChild(import_batch);
			import_batch.Attributes.Append(doc.CreateAttribute("BatchId")).InnerText = batchId;

			MemoryStream memstream = new MemoryStream();
			doc.Save(memstream);

			ulong id = endpo.Send(memstream.ToArray());

			req2batch[id] = batchId;
		}

		/// <summary>
		/// Blocks the caller. It clears the field, sends GetBatchList, then checks every 500 ms
		/// until GotResponse stores either the parsed list or, on an error for this request, an
		/// empty list.
		/// </summary>
		public BatchList GetListOfBatches()
		{
			batchlist = null;

			XmlDocument doc; XmlNode root; 
			Controller.CreateXmlDocumentSkeleton("ImportRequest", out doc, out root);

			XmlNode getlist = doc.CreateElement("GetBatchList");
			root.AppendChild(getlist);

			MemoryStream memstream = new MemoryStream();
			doc.Save(memstream);

			_batchListRequestId = endpo.Send(memstream.ToArray());

			while (batchlist == null)
			{
				Thread.Sleep(500);
			}

			return batchlist;
		}


		public void Attach()
		{
			socket.Connect("Import", inst, endpo);
		}



		/// <summary>
		/// Only sends the Detach request and stores its id. The Detached event comes later from the
		/// remote reply or a socket disconnect.
		/// </summary>
		public void Detach()
		{
			XmlDocument doc; XmlNode root; 
			Controller.CreateXmlDocumentSkeleton("ImportRequest", out doc, out root);

			XmlNode evt = doc.CreateElement("Detach");
			root.AppendChild(evt);

			MemoryStream memstream = new MemoryStream();
			doc.Save(memstream);

			_detachRequest = endpo.Send(memstream.ToArray());
		}

		public int LocalProtocolVersion { get { return Controller.GetLocalVersion(); } }
		/// <summary>
		/// Stays -1 until the first Attached reply has been handled.
		/// </summary>
		public int RemoteProtocolVersion { get { return _remoteProtocolVersion; } }

    }
}
