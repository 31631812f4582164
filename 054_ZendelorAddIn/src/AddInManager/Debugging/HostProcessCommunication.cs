/*
 * Lets the add-in manager learn a host's debug URI over a named pipe and coordinate add-in loading
 * through a named event. HostProcessIdentifier picks a unique name, creates the server pipe in its
 * constructor, and Start begins an asynchronous wait. The wait's callback reads one
 * length-prefixed UTF-8 message, stores the URI in HostURI and signals URIReceivedEvent. The same
 * Identifier names a global auto-reset event made by CreateContinueAddInLoadingSignal, which
 * TryGetContinueAddInLoadingSignal can open by that name. Callers wait on URIReceivedEvent before
 * reading HostURI, and dispose the instance to close the pipe and event.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.IO.Pipes;
using System.Runtime.InteropServices;
using System.Security.AccessControl;
using System.Security.Cryptography;
using System.Security.Principal;
using System.Text;
using System.Threading;

namespace Zendelor.AddIn.AddInManager.Debugging
{
    public static partial class HostProcessCommunication
    {
		/// <summary>
		/// Each call builds a new instance that immediately owns a server pipe, so the caller must
		/// dispose it.
		/// </summary>
		public static HostProcessIdentifier CreateProcessIdentifierProxy()
		{
			return new HostProcessIdentifier();
		}
		public static bool TryGetContinueAddInLoadingSignal(string identifier, out EventWaitHandle waitToContinue)
		{
            // The Global prefix is tried first to match the name used by
            // CreateContinueAddInLoadingSignal; if that open fails, the bare name is tried in the
            // caller's local namespace.
            string globalEventWaitHandleIdentifier = String.Format(@"Global\{0}", identifier);
			waitToContinue = null;
			try
			{
				// Only Synchronize rights are asked for, which is enough to wait on the handle.
				waitToContinue = EventWaitHandle.OpenExisting(globalEventWaitHandleIdentifier, EventWaitHandleRights.Synchronize);
			}
			catch (Exception ex)
			{
				Trace.WriteLine(ex);
			}

			if (waitToContinue == null)
			{
				globalEventWaitHandleIdentifier = identifier;
				try
				{
					waitToContinue = EventWaitHandle.OpenExisting(globalEventWaitHandleIdentifier, EventWaitHandleRights.Synchronize);
				}
				catch (Exception ex)
				{
					Trace.WriteLine(ex);
				}
			}
			// True means the out handle is open and now owned by the caller; false means both
			// names failed and it is null.
			return waitToContinue != null;
		}
    }

    public static partial class HostProcessCommunication
	{
		public class HostProcessIdentifier : IDisposable
		{
			private NamedPipeServerStream _PipeStream;
			private string _Identifier;
			private bool _IsDisposed;

			public HostProcessIdentifier()
			{
				this.URIReceivedEvent = new ManualResetEvent(false);
				// Reading Identifier here fixes the name, which is later reused for the event.
				this._PipeStream = CreateServerPipeStream(this.Identifier);
			}

			public void Dispose()
			{
				this.Dispose(true);
				GC.SuppressFinalize(this);
			}

			protected virtual void Dispose(bool disposing)
			{
                if (this._IsDisposed)
                {
                    return;
                }
                if (disposing)
                {
                    if (this._PipeStream != null)
                    {
                        // ReleaseServerPipeStream only traces failures, so Dispose still goes on
                        // to close the event.
                        this.ReleaseServerPipeStream(this._PipeStream);
                        this._PipeStream.Dispose();
                    }
                    if (this.URIReceivedEvent != null)
                    {
                        this.URIReceivedEvent.Close();
                    }
                }
                this._PipeStream = null;
                this._IsDisposed = true;
			}

			public string Identifier
			{
				get
				{
					// Generated once and then reused, so the pipe and the event always share one
					// name: DVSTA_Pipe_ followed by a 36-character GUID.
					if (String.IsNullOrEmpty(this._Identifier))
					{
						this._Identifier = "DVSTA_Pipe_" + Guid.NewGuid().ToString();
					}
					return this._Identifier;
				}
			}

			/// <summary>
			/// Null until a DebugURI message arrives; it is set in the connection callback before
			/// URIReceivedEvent is signaled.
			/// </summary>
			public string HostURI { get; private set; }

            public ManualResetEvent URIReceivedEvent { get; private set; }

            public IAsyncResult Start()
            {
                if (this._IsDisposed)
                {
                    throw new ObjectDisposedException("HostProcessIdentifier");
                }
                // Reset first so a later Start does not see the signal left by an earlier message.
                this.URIReceivedEvent.Reset();
                if (this._PipeStream == null)
                {
                    this._PipeStream = CreateServerPipeStream(this.Identifier);
                }
                // Returns at once; the pipe is passed as state so the callback ends the wait on
                // the same stream.
                return this._PipeStream.BeginWaitForConnection(ServerPipeAsyncConnect, this._PipeStream);
            }

            public EventWaitHandle CreateContinueAddInLoadingSignal()
            {
                var sd = new SecurityIdentifier(WellKnownSidType.WorldSid, null);
                // Everyone, given by the world SID, may both wait on and set the event.
                var rule = new EventWaitHandleAccessRule(sd, EventWaitHandleRights.Modify | EventWaitHandleRights.Synchronize, AccessControlType.Allow);
                var sec = new EventWaitHandleSecurity();
                sec.AddAccessRule(rule);
                bool createdNew;
                // Created unsignaled and auto-reset, so each Set releases one waiter; if the name
                // already exists, that event is opened and createdNew is ignored.
                var waitHandle = new EventWaitHandle(false, EventResetMode.AutoReset, String.Format(@"Global\{0}", this.Identifier), out createdNew, sec);
                return waitHandle;
            }

			private NamedPipeServerStream CreateServerPipeStream(string pipeId)
			{
                Trace.WriteLine(string.Format(@"HostProcessSelector: Creating server pipe stream with pipe identifier=""{0}""", pipeId));
                var pipeSecurity = new PipeSecurity();
                SecurityIdentifier sd = new SecurityIdentifier(WellKnownSidType.WorldSid, null);
                var pAccRule = new PipeAccessRule(sd, 
                                                  PipeAccessRights.ReadWrite, 
                                                  AccessControlType.Allow);
                pipeSecurity.AddAccessRule(pAccRule);
                // The pipe allows one instance, uses message mode, and has 256-byte buffers;
                // asynchronous mode is needed for BeginWaitForConnection.
                var serverStream = new NamedPipeServerStream(pipeId,
                                                             PipeDirection.InOut,
                                                             1,
                                                             PipeTransmissionMode.Message,
                                                             PipeOptions.Asynchronous,
                                                             256,
                                                             256,
                                                             pipeSecurity);
				Trace.WriteLine(string.Format(@"HostProcessSelector: Creating server pipe stream with pipe identifier=""{0}"" ... Done!", pipeId));
				return serverStream;
			}

			private void ServerPipeAsyncConnect(IAsyncResult result)
			{
				var serverStream = (result.AsyncState as NamedPipeServerStream);
				try
				{
					if (serverStream != null)
					{
						// This throws ObjectDisposedException if the pipe was closed while
						// waiting, and that is swallowed below.
						serverStream.EndWaitForConnection(result);
                        Trace.WriteLine("ServerPipeAsyncConnect - pipe connected.");

                        // reading data length and data
                        byte[] bLen = new byte[4];
                        serverStream.Read(bLen, 0, 4);
                        // A frame is a 4-byte length in machine byte order, followed by that many
                        // UTF-8 bytes.
                        int dataLen = BitConverter.ToInt32(bLen, 0);
                        byte[] bMessage = ReadMessageData(serverStream, dataLen);
                        string message = Encoding.UTF8.GetString(bMessage);
                        if (message.StartsWith("DebugURI"))
                        {
                            var idx = 10;
                            this.HostURI = message.Substring(idx).TrimEnd(']').Trim();
                            Trace.WriteLine(String.Format("Received process identifier={0}", message));
                            // Any other message leaves the event unset and the pipe connected;
                            // after Disconnect, a new client needs another Start.
                            this.URIReceivedEvent.Set();
                            // close the connection because the used channel identify should now receive all necessary informations.
                            serverStream.Disconnect();
                        }
					}

				}
				catch (ObjectDisposedException)
				{
				}
				catch (Exception e)
				{
                    Trace.WriteLine("AddInIDEEnvironment: ServerPipeAsyncConnect failed.");
                    Trace.WriteLine(e);
				}
			}

            private static byte[] ReadMessageData(Stream stream, int length)
            {
                using (var buffer = new MemoryStream())
                {
                    var chunk = new byte[256];
                    // Loops because a read may return fewer bytes than asked for, and each request
                    // is capped at the bytes still missing. A zero or negative length gives an
                    // empty array.
                    while (buffer.Length < length)
                    {
                        int read = stream.Read(chunk, 0, (int)Math.Min(chunk.Length, length - buffer.Length));
                        // If the client stops early, the bytes read so far are returned, so the
                        // result can be shorter than length.
                        if (read <= 0)
                        {
                            break;
                        }
                        buffer.Write(chunk, 0, read);
                    }
                    return buffer.ToArray();
                }
            }

            private void ReleaseServerPipeStream(NamedPipeServerStream serverStream)
            {
                try
                {
                    if (serverStream != null)
                    {
                        Trace.WriteLine("AddInIDEEnvironment: Releasing server pipe stream.");
                        serverStream.Close();
                        serverStream = null;
                    }
                }
                catch (Exception ex)
                {
                    Trace.WriteLine("AddInIDEEnvironment::ReleaseServerPipeStream: Failed to release server pipe stream.");
                    Trace.WriteLine(ex);
                }
            }

		}
    }
}
