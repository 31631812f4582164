/*
 * Entry point of the import control library, tied either to a DCore controller or to a WomComm
 * connection id. Register creates a client controller for a named import instance. Listen serves
 * an ImportInstanceController over a new socket. Static helpers build and parse the ImportControl
 * XML envelope and carry the protocol version. Each instance also forwards the static Socket log
 * event to its own subscribers.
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
	public class Controller
	{
		public enum BatchImportSuccessState
		{
			// The worker's spellings, by meaning (its Unknown is the state a batch is cleared to after its import), listed
			// before the own names so that a state prints under its own name (Success, PermanentError, TemporaryError).
			Succeeded = Success, Failed = PermanentError, Unknown = Success,
			Success = 0,
			PermanentError = 1,
			TemporaryError = 2
		}
		/// <summary>
		/// Written into the Version attribute of every envelope built by CreateXmlDocumentSkeleton.
		/// </summary>
		internal static int GetLocalVersion()
		{
			return 2;
		}

		internal static int GetRemoteVersion(XmlNode importControlNode)
		{
			int ret = 1;
			XmlNode protoVersion = importControlNode.Attributes.GetNamedItem("Version");
			if (protoVersion != null)
			{
				ret = Int32.Parse(protoVersion.InnerText);
			}
			return ret;
		}
		event EventHandler<Socket.LogMessageEventArgs> _WomCommLogMessageArrived;
		/// <summary>
		/// Add and remove are lock-free. Each reads the current delegate, builds the combined or
		/// reduced one, and stores it only if no other thread changed the field meanwhile, retrying
		/// otherwise.
		/// </summary>
		public event EventHandler<Socket.LogMessageEventArgs> WomCommLogMessageArrived
		{
			add
			{
				EventHandler<Socket.LogMessageEventArgs> oldEventHandler, newEventHandler;
				do
				{
					oldEventHandler = _WomCommLogMessageArrived;
					newEventHandler = (EventHandler<Socket.LogMessageEventArgs>)System.Delegate.Combine(oldEventHandler, value);
				} while (Interlocked.CompareExchange(ref _WomCommLogMessageArrived, newEventHandler, oldEventHandler) != oldEventHandler);
			}
			remove
			{
				EventHandler<Socket.LogMessageEventArgs> oldEventHandler, newEventHandler;
				do
				{
					oldEventHandler = _WomCommLogMessageArrived;
					newEventHandler = (EventHandler<Socket.LogMessageEventArgs>)System.Delegate.Remove(oldEventHandler, value);
				} while (Interlocked.CompareExchange(ref _WomCommLogMessageArrived, newEventHandler, oldEventHandler) != oldEventHandler);
			}
		}

		Zendelor.DCore.Interop.Controller dcore = null;
		int womConnid = -1;

        public Controller(Zendelor.DCore.Interop.Controller dcore)
		{
			this.dcore = dcore;
            // Every Controller adds its own handler to the static Socket event and forwards each
            // log message with itself as sender.
            Socket.WomCommLogMessageArrived += new EventHandler<Socket.LogMessageEventArgs>((object sender, Socket.LogMessageEventArgs e) => 
			{
				if (_WomCommLogMessageArrived != null)
					_WomCommLogMessageArrived(this, e);
			});
		}

		public Controller(int womConnid)
		{
			this.womConnid = womConnid;
			Socket.WomCommLogMessageArrived += new EventHandler<Socket.LogMessageEventArgs>((object sender, Socket.LogMessageEventArgs e) =>
			{
				if (_WomCommLogMessageArrived != null)
					_WomCommLogMessageArrived(this, e);
			});
		}

		/// <summary>
		/// Passes womConnid, which stays -1 when this Controller was built from a DCore controller.
		/// </summary>
		public ClientInstanceController Register(string importInstance)
		{
			return new ClientInstanceController(importInstance, womConnid);
		}

		public void Listen(ImportInstanceController ImportApp, string instanceName)
		{
			// Uses the DCore controller when one was given, otherwise the connection id.
			SocketFactory sf = dcore != null ? new SocketFactory(dcore) : new SocketFactory(womConnid);
			socket = sf.CreateSocket();
			socket.Listen("Import", instanceName, ImportApp.GetServerInterface(), false);
			// The lambda reads the socket field when it runs, so it reports whichever socket the
			// last Listen call on this Controller stored.
			socket.FarqueueDisconnectedHandler = socket.FarqueueDisconnectedHandler + ((string msg) =>
				{
					ImportApp._ConnectionLost(socket);
				});
		}

        /// <summary>
        /// Produces an XML declaration, an ImportControl root with xmlns and Version attributes,
        /// and under it a child named elementName, which is returned as node for the caller to
        /// fill.
        /// </summary>
        internal static void CreateXmlDocumentSkeleton(string elementName, out XmlDocument doc, out XmlNode node)
        {
            doc = new XmlDocument();
            doc.AppendChild(doc.CreateXmlDeclaration("1.0", "utf-8", null));

            XmlNode root = doc.CreateElement("ImportControl");
            root.Attributes.Append(doc.CreateAttribute("xmlns")).InnerText = "urn:irisxtract:importcontrol.1.0";
            root.Attributes.Append(doc.CreateAttribute("Version")).InnerText = GetLocalVersion().ToString();

            node = doc.CreateElement(elementName);
            doc.AppendChild(root);
            root.AppendChild(node);
        }

		/// <summary>
		/// Returns the first ImportControl element anywhere in the parsed blob, or null if there is
		/// none.
		/// </summary>
		internal static XmlNode GetImportControlXmlNode(byte[] xmlblob)
		{
			XmlDocument doc = new XmlDocument();
			MemoryStream memstream = new MemoryStream(xmlblob);
			doc.Load(memstream);

			return doc.GetElementsByTagName("ImportControl")[0];

		}


        private Socket socket;
        /// <summary>
        /// Serializes and sends the document, discarding the request id that Send returns.
        /// </summary>
        internal static void SendXml(XmlDocument d, EndpointInterface endp)
        {
            MemoryStream ms = new MemoryStream();
            d.Save(ms);

            endp.Send(ms.ToArray());
            ms.Close();
        }
    }
}
