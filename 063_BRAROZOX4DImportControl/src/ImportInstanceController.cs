/*
 * Connects an importer to remote clients over WomComm by exchanging XML messages.
 * MyServerInterface creates one MyEndpointInterface per accepted connection; each endpoint parses
 * incoming ImportControl requests, checks attach state and calls the abstract ImportBatch,
 * GetListOfBatches, Attached and Detached members that a derived importer supplies. In the other
 * direction, the constructor subscribes handlers to the controller's own Progress, LogMessage and
 * Disconnect events, and these broadcast matching XML messages to every known endpoint. Attach
 * state is held twice, once on the controller and once on each endpoint, and both must be updated
 * together. Clients must send Attach before ImportBatch or GetBatchList.
 */
using System;
using System.Collections.Generic;
using System.Xml;

using BRAROZO.X4D.Import.Common;
using BRAROZO.X4D.Import.Configuration.Configurations;
using BRAROZO.X4D.WomComm;

using Zendelor.DCore.Interop;
using System.ComponentModel;
using System.IO;


namespace BRAROZO.X4D.Import.Control
{
    /// <summary>
    /// BRAROZO X4D Import Control Instance Controller
    /// </summary>
    public abstract class ImportInstanceController : InstanceController
    {
        /// <summary>
        /// Handler that forwards WomComm socket log output into the global controller log; it is
        /// created and subscribed in the constructor.
        /// </summary>
        System.EventHandler<BRAROZO.X4D.WomComm.Socket.LogMessageEventArgs> logHandler = null;

        public ImportInstanceController()
        {
            serverInterface = new MyServerInterface(this);

            // Progress, Disconnect and LogMessage are abstract, so these subscriptions go through
            // the derived class's add accessors before the derived constructor body has run; those
            // accessors must work on a freshly initialised object. The Disconnect event is routed
            // to ImportInstanceController_Detach, which notifies clients, not to
            // ImportInstanceController_Disconnect.
            Progress += new EventHandler<ImportProgressEventArgs>(ImportInstanceController_Progress);
            Disconnect += new EventHandler<ImportReverseControlEventArgs>(ImportInstanceController_Detach);
            LogMessage += new EventHandler<ImportLogMessageEventArgs>(ImportInstanceController_LogMessage);

            if (logHandler == null)
            {
                logHandler = (sender, e) =>
                    {
                        // Debug-flagged WomComm messages are logged as DEBUG and all others as
                        // INFORMATION, under source LOGSOURCE_DCORE.
                        Globals.mController.LogMessage(ELogMsgSource.LOGSOURCE_DCORE,
                            e.IsForDebug ? ELogMsgCategory.DEBUG : ELogMsgCategory.INFORMATION, 
                            "Import", "WomComm", e.Message, null);
                    };
                // The event is reached through the Socket type name, so the handler receives
                // WomComm log messages that are not tied to this controller instance.
                BRAROZO.X4D.WomComm.Socket.WomCommLogMessageArrived += logHandler;
            }
        }

        /// <summary>
        /// Controller-wide attach flag; the Attach branch checks it so a second endpoint cannot
        /// attach while another client holds the controller.
        /// </summary>
        private bool _isAttached = false;
        /// <summary>
        /// -1 means no remote version is known yet; the first request that reaches ComputeResponse
        /// fills it in.
        /// </summary>
        private int _remoteProtocolVersion = -1;

        /// <summary>
        /// Occurs during import, when making progress. Registered instance controllers get this event.
        /// </summary>
        public abstract event EventHandler<ImportProgressEventArgs> Progress;

        /// <summary>
        /// Occurs during import, when important events happen that should be displayed to the user.
        /// Registered instance controllers get this event.
        /// </summary>
        public abstract event EventHandler<ImportLogMessageEventArgs> LogMessage;

        /// <summary>
        /// Occurs when the import control instance should be closed. This can happen for example
        /// when something fatal happens during import. Registered instance controllers get this event.
        /// </summary>
        public abstract event EventHandler<ImportReverseControlEventArgs> Disconnect;

        /// <summary>
        /// Receive a request for the controller to start importing a specific batch.
        /// </summary>
        /// <param name="batchId">Id of the batch to import</param>
        public abstract void ImportBatch(string batchId);

        /// <summary>
        /// Called to return a list of batches. Must be implemented by an importer.
        /// </summary>
        /// <returns>Synchronous return containing the list of batches.</returns>
        public abstract BatchList GetListOfBatches();

        /// <summary>
        /// Handles one client connection: turns each request byte array into an XML response byte
        /// array and keeps this connection's own attach flag.
        /// </summary>
        internal class MyEndpointInterface : BRAROZO.X4D.WomComm.EndpointInterface
        {
            ImportInstanceController _importInstance;
            /// <summary>
            /// Only this endpoint's flag gates commands. The controller flag also blocks a second
            /// connection from attaching.
            /// </summary>
            internal bool _isAttached = false;

            public MyEndpointInterface(ImportInstanceController importInstance)
            {
                _importInstance = importInstance;
            }

            /// <summary>
            /// Builds an ImportResponse document, tracks the outcome in the supported, unattached
            /// and inputError locals while dispatching the single command, and then replaces the
            /// response body with an Error element if any error was recorded.
            /// </summary>
            public override byte[] ComputeResponse(byte[] request)
            {
                string inputError = "";
                string inputErrorMessage = "";
                string inputErrorStacktrace = "";

                XmlDocument request_doc = new XmlDocument();
                // Clearing the resolver stops the parser from fetching external resources that a
                // request refers to.
                request_doc.XmlResolver = null;
                MemoryStream ms_request = new MemoryStream(request);
                request_doc.Load(ms_request);

                XmlDocument xml;
                XmlNode node;
                Controller.CreateXmlDocumentSkeleton("ImportResponse",
                    out xml, out node);

                bool supported = false;
                bool unattached = false;

                XmlNode importControlNode = request_doc.GetElementsByTagName("ImportControl")[0];

                // The remote version is read only once per controller, from whichever endpoint
                // sends the first request; later requests do not change it.
                if (_importInstance._remoteProtocolVersion == -1)
                    _importInstance._remoteProtocolVersion = Controller.GetRemoteVersion(importControlNode);

                if (importControlNode.Name == "ImportControl" ||
                    importControlNode.NamespaceURI == "urn:irisxtract:importcontrol.1.0")
                {
                    XmlNode cmd = importControlNode.FirstChild;
                    // The request is accepted only when ImportControl has exactly one child, that
                    // child is ImportRequest, and ImportRequest holds exactly one command element.
                    // Any other shape leaves supported false.
                    if (cmd.Name == "ImportRequest" &&
                        importControlNode.ChildNodes.Count == 1)
                    {
                        if (cmd.ChildNodes.Count == 1)
                        {
                            XmlNode c = cmd.FirstChild;
                            if (c.Name == "ImportBatch")
                            {
                                if (_isAttached)
                                {
                                    try
                                    {
                                        // The BatchId attribute is required. Without it supported
                                        // stays false and nothing is imported.
                                        XmlAttribute importBatch_id = c.Attributes.GetNamedItem("BatchId") as XmlAttribute;
                                        if (importBatch_id != null)
                                        {
                                            supported = true;
                                            string batchId = importBatch_id.Value;
                                            // Exceptions thrown by the importer are caught below
                                            // and turned into an Error element of type Exception,
                                            // so they do not escape ComputeResponse.
                                            _importInstance.ImportBatch(batchId);
                                        }
                                    }
                                    catch (Exception e)
                                    {
                                        inputError = "Exception";
                                        inputErrorMessage = e.GetType().Name + ": " + e.Message;
                                        inputErrorStacktrace = e.StackTrace;
                                    }
                                }
                                else
                                {
                                    unattached = true;
                                }
                            }
                            else if (c.Name == "GetBatchList")
                            {
                                // supported is set before the attach check, so an unattached
                                // GetBatchList gets UnattachedError instead of NotUnderstood.
                                supported = true;

                                if (_isAttached)
                                {
                                    try
                                    {
                                        BatchList val = new BatchList();
                                        val = _importInstance.GetListOfBatches();

                                        // The BatchList element is appended to the response body
                                        // before the list is fully built; if an exception occurs,
                                        // node.RemoveAll below discards this partial content.
                                        XmlNode batchListNode = xml.CreateElement("BatchList");
                                        node.AppendChild(batchListNode);

                                        foreach (BRAROZO.X4D.Import.Common.BatchListItem tmp_item in val)
                                        {
                                            XmlNode batchListItemNode = xml.CreateElement("BatchListItem");
                                            batchListItemNode.Attributes.Append(xml.CreateAttribute("Id")).InnerText = tmp_item.Id;
                                            batchListItemNode.Attributes.Append(xml.CreateAttribute("DisplayName")).InnerText = tmp_item.DisplayName;
                                            // State is sent as the numeric value of the enum, not
                                            // its name.
                                            batchListItemNode.Attributes.Append(xml.CreateAttribute("State")).InnerText = ((int)(tmp_item.State)).ToString();

                                            batchListNode.AppendChild(batchListItemNode);
                                        }
                                    }
                                    catch (Exception e)
                                    {
                                        inputError = "Exception";
                                        inputErrorMessage = e.GetType().Name + ": " + e.Message;
                                        inputErrorStacktrace = e.StackTrace;
                                    }
                                }
                                else
                                {
                                    unattached = true;
                                }
                            }
                            else if (c.Name == "Attach")
                            {
                                // A second Attach on the same endpoint is an AttachError. Attach
                                // from a different endpoint is also rejected while the controller
                                // is attached.
                                supported = true;
                                // Both flags must be clear. An endpoint that is already attached,
                                // or any endpoint while another one holds the controller, receives
                                // AttachError.
                                if (!_isAttached && !_importInstance._isAttached)
                                {
                                    // Both flags are set before Attached runs, so code in the
                                    // derived Attached already sees the controller as attached.
                                    _importInstance._isAttached = true;
                                    _isAttached = true;
                                    _importInstance.Attached();

                                    XmlNode attachedNode = xml.CreateElement("Attached");
                                    node.AppendChild(attachedNode);
                                }
                                else
                                {
                                    inputError = "AttachError";
                                    inputErrorMessage = "A client tried to attach to the import control, but " + "there is already an attached client.";
                                }
                            }
                            else if (c.Name == "Detach")
                            {
                                supported = true;
                                // Only the attached endpoint can detach. It clears both its own
                                // flag and the controller flag, which lets another client attach
                                // afterwards.
                                if (_isAttached)
                                {
                                    _importInstance._isAttached = false;
                                    _isAttached = false;
                                    _importInstance.Detached();

                                    XmlNode detachedNode = xml.CreateElement("Detached");
                                    node.AppendChild(detachedNode);
                                }
                                else
                                {
                                    inputError = "DetachError";
                                    inputErrorMessage = "A client tried to detach from the import control, but " + "it was not attached.";
                                }
                            }
                            else if (c.Name == "RequestDetach")
                            {
                                // Works like Detach, but the reply element is named Detach, and a
                                // request from an endpoint that is not attached produces no error
                                // and an empty response body.
                                supported = true;
                                if (_isAttached)
                                {
                                    _importInstance._isAttached = false;
                                    _isAttached = false;
                                    _importInstance.Detached();

                                    XmlNode detachNode = xml.CreateElement("Detach");
                                    node.AppendChild(detachNode);
                                }
                            }
                        }
                    }
                }

                if (unattached)
                {
                    inputError = "UnattachedError";
                    inputErrorMessage = "You must attach before giving a command.";
                }

                // This check runs after the other error assignments, so NotUnderstood takes
                // precedence over any error type set earlier in the method.
                if (!supported)
                {
                    inputError = "NotUnderstood";
                }

                // For example, if GetListOfBatches throws InvalidOperationException("busy"), the
                // body becomes an Error element with ErrorType="Exception", the text
                // "InvalidOperationException: busy", and a Stacktrace child element.
                if (inputError != "")
                {
                    // RemoveAll drops both child nodes and attributes of the response body, so an
                    // error response carries only the Error element.
                    node.RemoveAll();
                    var errorNode = xml.CreateElement("Error");
                    errorNode.Attributes.Append(xml.CreateAttribute("ErrorType")).InnerText = inputError;

                    if (inputErrorMessage != "")
                    {
                        errorNode.InnerText = inputErrorMessage;
                    }
                    if (inputErrorStacktrace != "")
                    {
                        var stacktraceNode = xml.CreateElement("Stacktrace");
                        stacktraceNode.InnerText = inputErrorStacktrace;
                        errorNode.AppendChild(stacktraceNode);
                    }

                    node.AppendChild(errorNode);
                }

                // The serialized document is returned to WomComm as the reply to this request.
                MemoryStream ms = new MemoryStream();
                xml.Save(ms);
                return ms.ToArray();
            }

            public override void GotResponse(ulong req, byte[] response)
            {
                // Quite useless to do anything with responses since
                // this is the client interface end-point part.
            }
        }

        /// <summary>
        /// Creates the per-connection endpoints and keeps them in a list that the broadcast
        /// handlers and _ConnectionLost walk through.
        /// </summary>
        internal class MyServerInterface : BRAROZO.X4D.WomComm.ServerInterface
        {
            ImportInstanceController _importInstance;
            /// <summary>
            /// GetEndpoints returns this list object itself, so callers iterate and see the live
            /// list.
            /// </summary>
            List<MyEndpointInterface> endpoints = new List<MyEndpointInterface>();

            public MyServerInterface(ImportInstanceController importInstance)
            {
                _importInstance = importInstance;
            }

            public EndpointInterface ConnectionAccepted()
            {
                MyEndpointInterface result = new MyEndpointInterface(_importInstance);
                // Each endpoint starts unattached; it must send Attach before it can issue
                // commands.
                endpoints.Add(result);
                return result;
            }

            internal List<MyEndpointInterface> GetEndpoints()
            {
                return endpoints;
            }

            public void ConnectionEstablished(EndpointInterface ei)
            {
                // Not important since this is a client/server connection
            }
        }

        MyServerInterface serverInterface;

        /// <summary>
        /// Gets the Server Interface for the instance controller class, for use by WomComm.
        /// </summary>
        /// <returns>WomComm ServerInterface</returns>
        internal MyServerInterface GetServerInterface()
        {
            return serverInterface;
        }

        /// <summary>
        /// Override (derived) method, called when a client has attached to the instance controller.
        /// </summary>
        protected abstract void Attached();

        /// <summary>
        /// Override (derived) method, called when the client has detached or the connection was lost.
        /// </summary>
        /// <remarks>
        /// See also Attached, a paired method.
        /// </remarks>
        protected abstract void Detached();

        /// <summary>
        /// Runs when the connection is lost. It clears the controller flag and every endpoint's
        /// flag so that a new client can attach, then calls Detached once.
        /// </summary>
        internal void _ConnectionLost(BRAROZO.X4D.WomComm.Socket socket)
        {
            _isAttached = false;
            foreach (var ei in serverInterface.GetEndpoints())
                ei._isAttached = false;

            Detached();
        }

        /// <summary>
        /// Sends the log text as a LogMessage document to every endpoint. Each send is wrapped in
        /// its own try block, so a failure on one endpoint does not stop delivery to the rest.
        /// </summary>
        internal void ImportInstanceController_LogMessage(object sender, ImportLogMessageEventArgs e)
        {
            foreach (var ei in serverInterface.GetEndpoints())
            {
                try
                {
                    XmlDocument xml;
                    XmlNode node;
                    Controller.CreateXmlDocumentSkeleton("LogMessage",
                        out xml, out node);
                    node.InnerText = e.Message;
                    Controller.SendXml(xml, ei);
                }
                catch (Exception exc)
                {
                    string excep = exc.Message;

                }
            }
        }

        /// <summary>
        /// Asks every endpoint to disconnect with the reason "Requested by Import"; a failure on
        /// one endpoint is swallowed so the loop continues.
        /// </summary>
        internal void ImportInstanceController_Disconnect(object sender, EventArgs e)
        {
            List<MyEndpointInterface> eps = serverInterface.GetEndpoints();

            foreach (var ei in eps)
            {
                try
                {
                    ei.Disconnect("Requested by Import");
                }
                catch (Exception exc)
                {
                    string excep = exc.Message;
                }

            }
        }

        /// <summary>
        /// Sends each endpoint an ImportControlEvent document whose ControlMsg and DisplayMsg
        /// attributes carry the event's two strings.
        /// </summary>
        internal void ImportInstanceController_Detach(object sender, ImportReverseControlEventArgs e)
        {
            foreach (var ei in serverInterface.GetEndpoints())
            {
                try
                {
                    XmlDocument xml;
                    XmlNode node;
                    Controller.CreateXmlDocumentSkeleton("ImportControlEvent",
                        out xml, out node);
                    node.Attributes.Append(xml.CreateAttribute("ControlMsg")).Value = e.ControlMsg;
                    node.Attributes.Append(xml.CreateAttribute("DisplayMsg")).Value = e.DisplayMsg;
                    Controller.SendXml(xml, ei);
                }
                catch (Exception exc)
                {
                    string excep = exc.Message;
                }
            }
        }

        /// <summary>
        /// For example, ImportProgressEventArgs("b7", 40) is sent as batch="b7" finished="0"
        /// percentdone="40", with successstate set to the numeric value of Success. A finished
        /// event always carries percentdone="100".
        /// </summary>
        internal void ImportInstanceController_Progress(object sender, ImportProgressEventArgs e)
        {
            foreach (var ei in serverInterface.GetEndpoints())
            {
                try
                {
                    XmlDocument xml;
                    XmlNode node;
                    Controller.CreateXmlDocumentSkeleton("ImportEvent",
                        out xml, out node);
                    node.Attributes.Append(xml.CreateAttribute("batch")).Value = e.BatchId;
                    node.Attributes.Append(xml.CreateAttribute("finished")).Value = e.IsFinished ? "1" : "0";
                    node.Attributes.Append(xml.CreateAttribute("percentdone")).Value = e.PercentDone.ToString();
                    node.Attributes.Append(xml.CreateAttribute("successstate")).Value = ((int)e.SuccessState).ToString();
                    Controller.SendXml(xml, ei);
                }
                catch (Exception exc)
                {
                    string excep = exc.Message;
                }
            }
        }

        /// <summary>
        /// Called to provide a list of batches for import. Calls the abstract method to obtain them.
        /// </summary>
        /// <param name="conf">Configuration</param>
        /// <returns>List of the available batches</returns>
        public BatchList GetListOfBatches(BasicConfiguration conf)
        {
            // The configuration argument is not used; the result comes straight from the derived
            // GetListOfBatches.
            return GetListOfBatches();
        }

        /// <summary>
        /// Gets whether or not the instance controller is attached.
        /// </summary>
        /// <returns></returns>
        internal bool IsAttached()
        {
            // Returns the controller-wide flag, which is true whenever any endpoint is attached.
            return _isAttached;
        }

        /// <summary>
        /// Protocol version that this binary implements
        /// </summary>
        public int LocalProtocolVersion
        {
            get
            {
                // The value comes from Controller on each read and is not stored on this instance.
                return Controller.GetLocalVersion();
            }
        }

        /// <summary>
        /// Protocol version that this instance understands as the remote version
        /// </summary>
        public int RemoteProtocolVersion
        {
            get
            {
                // Stays -1 until the first request has been processed by any endpoint.
                return _remoteProtocolVersion;
            }
        }
    }
}
