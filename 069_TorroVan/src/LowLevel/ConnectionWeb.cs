/*
 * Sends service calls to a server as HTTP POST requests and decodes the replies, using either an
 * XML body or a JSON body. The login methods call the server through this same connection and then
 * store a SessionInformation; unless that session is anonymous, its fields go out as headers on
 * each later request. A request is framed as a four-byte protocol marker, a zero integer, the body
 * as size-prefixed chunks, each attachment as its key followed by chunks, and a closing zero. A
 * reply uses the same framing, and its status is turned into an exception only after the
 * attachments are read. Each call holds lock(this) around the shared stream fields and chunk
 * buffer, offers failures to OnCallError handlers that may ask for a retry, and on an SSO
 * connection answers a 403 by fetching a ticket and calling again.
 */
namespace TorroVan.LowLevel
{
    using System;
    using System.IO;
    using System.Text;
    using System.Threading;
    using System.Net;
    using System.Net.Security;
    using System.Security.Cryptography.X509Certificates;
    using System.Collections;
    using System.Collections.Generic;
    using System.Xml;

    using Newtonsoft.Json;

    using TorroVan;
    using TorroVan.Messages;
    using TorroVan.Services.API;
    using TorroVan.Types;
    using TorroVan.Tools;

    /// <summary>
    /// This class manages the web connector that is used to build TorroVanConnection objects.
    /// Directly calling the dynamic functions of this class should not be done by regular users rely on the TorroVan.API namespace instead.
    /// </summary>
    public partial class ConnectionWeb : ConnectionBase, Connection
    {

        // Private fields

        private Stream soutput;

        /// <summary>
        /// Response stream of the call in progress, set right after GetResponse and read by
        /// ReceiveHeader, ReceiveInt and the chunk reader. Like soutput, the request stream that
        /// exists only while a body is being written, it is reset to null in a finally block of
        /// each call method, so no stream outlives its call.
        /// </summary>
        private Stream sinput;

        /// <summary>
        /// Chunk buffer of MAX_CHUNK_SIZE bytes, allocated once in the constructor and used both by
        /// SendFileFromStream and by ReceiveFileAndCopyToStream. The call methods only use these
        /// helpers while holding lock(this), so two calls on one connection do not fill it at the
        /// same time.
        /// </summary>
        private byte[] buffer;

        /// <summary>
        /// Full endpoint that every call posts to, derived once in the constructor from
        /// informations.Server.
        /// </summary>
        private string TorroVanAddress = "";

        /// <summary>
        /// Connection settings; besides the endpoint, the SSO recovery in the catch blocks reads
        /// Server, DataBase and Language from here to build the ticket request URL.
        /// </summary>
        private ConnectionInformations informations;

        /// <summary>
        /// Current session, whose fields become the Database, Language, LoginType, User,
        /// Credentials and Delegate request headers unless IsAnonymous reports true. It starts as a
        /// default instance, is replaced by each successful login and is updated through setTicket
        /// on the SSO path.
        /// </summary>
        private SessionInformation sessionInformation;

        /// <summary>
        /// When true, a WebException carrying an HTTP 403 response makes a call ask for a ticket
        /// and retry, before the OnCallError handlers are involved.
        /// </summary>
        private bool SSO;

        /// <summary>
        /// Applied to HttpWebRequest.Timeout on each call, which counts in milliseconds, so the
        /// default of 100000 is 100 seconds. Only the constructors that take newTimeout change it.
        /// </summary>
        public int Timeout
        {
            get
            {
                return _timeout;
            }
        }
        private int _timeout = 100000;


        // Static fields

        static private int MAX_CHUNK_SIZE = 4096;	// bytes

        /// <summary>
        /// Protocol used by every CallList, CallSingle and CallNone overload that takes no protocol
        /// argument, and therefore by all retries started from their catch blocks. As a public
        /// static field, a change here affects every ConnectionWeb in the process.
        /// </summary>
        public static HeaderProtocol DefaultHeaderProtocol = HeaderProtocol.TorroVanJsonProtocol;


        private static RemoteCertificateValidationCallback certificateValidationCallback = null;
        //
        // Constructor
        //


        /// <summary>
        /// Creates a web connection object
        /// </summary>
        public ConnectionWeb(ConnectionInformations informations)
        {
            // The size must stay equal to MAX_CHUNK_SIZE: the chunk reader reads up to a full
            // chunk into this array and the chunk writer fills it completely before sending.
            buffer = new byte[MAX_CHUNK_SIZE];
            this.informations = informations;
            sessionInformation = new SessionInformation();
            // The endpoint gets a single slash before api/sbm whether or not Server ends with one:
            // a Server of srv and a Server of srv/ both give srv/api/sbm.
            TorroVanAddress = ((informations.Server.EndsWith("/")) ? informations.Server + "api/sbm" : informations.Server + "/api/sbm");
        }

        /// <summary>
        /// Creates a web connection object
        /// </summary>
        public ConnectionWeb(ConnectionInformations informations, bool sso)
            : this(informations)
        {
            // Only the flag differs; the chained constructor has already built the buffer, the
            // default session and the endpoint.
            this.SSO = sso;
        }

        /// <summary>
        /// Creates a web connection object
        /// </summary>
        public ConnectionWeb(ConnectionInformations informations, int newTimeout)
            : this(informations)
        {
            // The value is not checked here; it goes unchanged to HttpWebRequest.Timeout when each
            // call builds its request.
            this._timeout = newTimeout;
        }

        /// <summary>
        /// Creates a web connection object
        /// </summary>
        public ConnectionWeb(ConnectionInformations informations, int newTimeout, bool sso)
            : this(informations)
        {
            // Sets both the timeout and the SSO flag after the chained constructor has run.
            this._timeout = newTimeout;
            this.SSO = sso;
        }



        //
        // Login functions
        //


        /// <summary>
        /// This function performs a login using a user and a clear text password
        /// </summary>
        /// <exception cref="TorroVan.UserException">Thrown if the login fails</exception>
        /// <exception cref="TorroVan.SystemException">Thrown if a system error occurs</exception>
        public void LoginWithFullCredentials(string database, string username, string password, string onBehalfOf, string language)
        {
            MLogin login;
            MDatabaseInfo dbInfo;

            // The call methods take this same monitor, and Monitor locks are re-entrant, so the
            // Server and Database calls below can take it again on this thread while other threads
            // wait until the whole login is done.
            lock (this)
            {
                // Call service and create session information

                login = LoginTools.PrepareLoginInf(database, username, onBehalfOf, language);
                // Receives the clear text password and completes the login message; whatever
                // login.Password holds afterwards is what the new session stores.
                LoginTools.CompleteLoginInfWithRSAPassword(login, password);
                // If the server rejects the login this throws, and sessionInformation keeps its
                // previous value.
                Server.LoginWithFullCredentials(login, this);
                // Runs before sessionInformation is replaced, so this request still carries the
                // headers of the previous session, which on a fresh connection is the default
                // instance.
                dbInfo = Services.API.Database.Load(new MCode(database), this);
                // The mode constant stored here decides which login service
                // LoginFromSessionInformation uses to reopen the session later.
                sessionInformation = new SessionInformation(SessionInformation.NORMAL_LOGIN, dbInfo, username, login.Password, onBehalfOf, language);
            }
        }

        /// <summary>
        /// This function performs a login using a user and a shared secret
        /// </summary>
        /// <exception cref="TorroVan.UserException">Thrown if the login fails</exception>
        /// <exception cref="TorroVan.SystemException">Thrown if a system error occurs</exception>
        public void LoginFromTrustee(string database, string username, string sharedPassword, string onBehalfOf, string language)
        {
            MLogin login;
            MDatabaseInfo dbInfo;

            lock (this)
            {
                // Call service and create session information

                login = LoginTools.PrepareLoginInf(database, username, onBehalfOf, language);
                // Same preparation as a normal login, with the shared secret in place of the user
                // password.
                LoginTools.CompleteLoginInfWithRSAPassword(login, sharedPassword);
                Server.LoginFromTrustee(login, this);
                dbInfo = Services.API.Database.Load(new MCode(database), this);
                // Stored with TRUST_LOGIN so that LoginFromSessionInformation replays it through
                // Server.LoginFromTrustee.
                sessionInformation = new SessionInformation(SessionInformation.TRUST_LOGIN, dbInfo, username, login.Password, onBehalfOf, language);
            }
        }

        /// <summary>
        /// This function performs a login using a ticket
        /// </summary>
        /// <exception cref="TorroVan.UserException">Thrown if the login fails</exception>
        /// <exception cref="TorroVan.SystemException">Thrown if a system error occurs</exception>
        public void LoginFromTicket(string database, string username, string ticket, string onBelhalfOf, string language)
        {
            MLogin login;
            MDatabaseInfo dbInfo;

            lock (this)
            {
                // Call service and create session information

                login = LoginTools.PrepareLoginInf(database, username, onBelhalfOf, language);
                // The ticket is placed in Password as given, without the completion step that the
                // two other logins apply.
                login.Password = ticket;
                Server.LoginWithTicket(login, this);
                dbInfo = Services.API.Database.Load(new MCode(database), this);
                // TICKET_LOGIN makes LoginFromSessionInformation replay this session through
                // Server.LoginWithTicket, with the ticket stored in the password position.
                sessionInformation = new SessionInformation(SessionInformation.TICKET_LOGIN, dbInfo, username, login.Password, onBelhalfOf, language);
            }
        }


        /// <summary>
        /// This function opens a session using existing session information.
        /// A login call is still required to inform the server that a valid client is still present.
        /// </summary>
        /// <param name="si">SessionInformation previously obtained using  a normal login call</param>
        /// <exception cref="TorroVan.UserException">Thrown if the login fails</exception>
        /// <exception cref="TorroVan.SystemException">Thrown if a system error occurs</exception>
        public void LoginFromSessionInformation(SessionInformation si)
        {
            lock (this)
            {
                // The message is rebuilt field by field from the stored session instead of through
                // LoginTools, so the stored password value is sent exactly as it was saved, with
                // no new completion step.
                MLogin MLogin = new MLogin();

                MLogin.Database = new MCode();
                MLogin.Database.Code = si.getDatabaseName();
                MLogin.User = new MCode();
                MLogin.User.Code = si.getLogin();

                MLogin.Language = si.getUILanguage();

                MLogin.Password = si.getPasswordRSA();

                MLogin.OnBehalfOf = new MCode();
                MLogin.OnBehalfOf.Code = si.getOnBehalfOf();


                // Trust logins use the trustee service and ticket logins the ticket service. Every
                // other mode goes through the full-credentials service.
                if( si.getMode() == SessionInformation.TRUST_LOGIN )
                {
                    Server.LoginFromTrustee(MLogin, this);
                }
                else if( si.getMode() == SessionInformation.TICKET_LOGIN )
                {
                    Server.LoginWithTicket(MLogin, this);
                }
                else
                {
                    Server.LoginWithFullCredentials(MLogin, this);
                }

                // Assigned only after the server call has returned; if it throws, the previous
                // session stays. Unlike the other logins, no database information is reloaded, so
                // si keeps what it already holds.
                sessionInformation = si;
            }
        }


        //
        // Communication functions
        //


        /// <summary>
        /// This function receives a 32 bit integer
        /// </summary>
        private int ReceiveInt()
        {
            // Reads four bytes as a big-endian integer, the byte order SendInt writes. C#
            // evaluates the operands left to right, so the first byte read is the most
            // significant: bytes 00 00 10 00 give 0x1000, which is 4096.
            return (sinput.ReadByte() << 24) + (sinput.ReadByte() << 16) + (sinput.ReadByte() << 8) + sinput.ReadByte();
        }

        /// <summary>
        /// This function sends a 32 bit integer
        /// </summary>
        private void SendInt(int id)
        {
            // Most significant byte first: 4096 goes out as 00 00 10 00, and 0 as four zero bytes,
            // the value that frames requests and ends attachment lists.
            soutput.WriteByte((byte)((id >> 24) & 0xff));
            soutput.WriteByte((byte)((id >> 16) & 0xff));
            soutput.WriteByte((byte)((id >> 8) & 0xff));
            soutput.WriteByte((byte)(id & 0xff));
        }

        /// <summary>
        /// This function sends a packet header
        /// </summary>
        private void SendHeader()
        {
            // With no argument the XML marker is written, not DefaultHeaderProtocol.
            SendHeader(HeaderProtocol.DocCenterXmlProtocol);
        }

        private void SendHeader(HeaderProtocol ProtocolRef)
        {
            // Each protocol has its own four-byte marker, which ReceiveHeader expects to find in
            // the reply; a protocol value matching neither case writes nothing.
            switch (ProtocolRef)
            {
                case HeaderProtocol.DocCenterXmlProtocol:
                    soutput.WriteByte((byte)'D');
                    soutput.WriteByte((byte)'C');
                    soutput.WriteByte((byte)'X');
                    soutput.WriteByte((byte)'P');
                    break;
                case HeaderProtocol.TorroVanJsonProtocol:
                    soutput.WriteByte((byte)'I');
                    soutput.WriteByte((byte)'N');
                    soutput.WriteByte((byte)'J');
                    soutput.WriteByte((byte)'P');
                    break;
            }
        }


        /// <summary>
        /// This function receives a packet header.
        /// Throws an exception if the header is invalid.
        /// </summary>
        /// <exception cref="System.IO.IOException">Thrown if an invalid header is received</exception>
        private void ReceiveHeader()
        {
            // As with SendHeader, the parameterless form checks for the XML marker.
            ReceiveHeader(HeaderProtocol.DocCenterXmlProtocol);
        }

        /// <summary>
        /// This function receives a packet header.
        /// Throws an exception if the header is invalid.
        /// </summary>
        /// <exception cref="System.IO.IOException">Thrown if an invalid header is received</exception>
        private void ReceiveHeader(HeaderProtocol ProtocolRef)
        {
            // The first byte is read before the switch so both cases compare it. Checking stops at
            // the first wrong byte, and the IOException ends the call through the generic branch
            // of the calling method's catch block.
            int c1 = sinput.ReadByte();
            switch (ProtocolRef)
            {
                case HeaderProtocol.DocCenterXmlProtocol:
                    if (c1 != ((int)'D')) throw new IOException("Invalid header received");
                    if (sinput.ReadByte() != ((int)'C')) throw new IOException("Invalid header received");
                    if (sinput.ReadByte() != ((int)'X')) throw new IOException("Invalid header received");
                    if (sinput.ReadByte() != ((int)'P')) throw new IOException("Invalid header received");
                    break;
                case HeaderProtocol.TorroVanJsonProtocol:
                    if (c1 != ((int)'I')) throw new IOException("Invalid header received");
                    if (sinput.ReadByte() != ((int)'N')) throw new IOException("Invalid header received");
                    if (sinput.ReadByte() != ((int)'J')) throw new IOException("Invalid header received");
                    if (sinput.ReadByte() != ((int)'P')) throw new IOException("Invalid header received");
                    break;
            }
        }

        /// <summary>
        /// This function sends a TorroVan service request
        /// </summary>
        private void SendRequest(bool onInstance, string serviceName, string methodName, string[] argsNames, Type[] argsTypes, IMessage[] args)
        {
            // The parameterless protocol choice here is always XML.
            SendRequest(HeaderProtocol.DocCenterXmlProtocol, onInstance, serviceName, methodName, argsNames, argsTypes, args);
        }

        private void SendRequest(HeaderProtocol ProtocolToUse, bool onInstance, string serviceName, string methodName, string[] argsNames, Type[] argsTypes, IMessage[] args)
        {
            // Request framing: marker, a zero integer, the encoded body followed by its
            // attachments, then a closing zero. The closing zero matches the reply side, where
            // ReceiveAttachments stops at the first key of zero or less.
            SendHeader(ProtocolToUse);
            // Replies carry an integer in the same place, which the call methods read and discard.
            SendInt(0);

            // Both encoders send the body as chunks and then each attachment as its integer key
            // followed by its chunks.
            switch (ProtocolToUse)
            {
                case HeaderProtocol.DocCenterXmlProtocol:
                    SendXmlRequest(onInstance, serviceName, methodName, argsNames, argsTypes, args);
                    break;
                case HeaderProtocol.TorroVanJsonProtocol:
                    SendJsonRequest(onInstance, serviceName, methodName, argsNames, argsTypes, args);
                    break;
            }

            SendInt(0);
        }


        /// <summary>
        /// This function decodes a Json error response
        /// </summary>
        private Error DecodeError(int code, JsonTextReader JReader)
        {
            // A negative code means no status was read before the error, so the reply is rejected.
            if (code < 0)
            {
                throw new ClientError("The TorroVan server returned inconsistant data");
            }

            Error error = new Error();

            // Moves from the error property name to its value, which has to be an object.
            JReader.Read();
            if (JReader.TokenType != JsonToken.StartObject)
            {
                throw new ClientError("The TorroVan server returned inconsistant data");
            }

            // Reads property after property: type is read and dropped, message and details are
            // kept. The loop stops at the first token that is not a property name. Any other
            // property name leaves its value token unread, so the loop stops on that value and the
            // end-of-object check below rejects the reply.
            while (true)
            {
                JReader.Read();

                if (JReader.TokenType == JsonToken.PropertyName)
                {
                    switch (JReader.Value.ToString())
                    {
                        case "type":
                            JReader.Read();
                            break;
                        case "message":
                            JReader.Read();
                            error.Message = JReader.Value.ToString();
                            break;
                        case "details":
                            JReader.Read();
                            error.Details = JReader.Value.ToString();
                            break;

                    }
                }
                else
                {
                    break;
                }
            }

            if (JReader.TokenType != JsonToken.EndObject)
            {
                throw new ClientError("The TorroVan server returned inconsistant data");
            }


            // For {"type":"t","message":"m","details":"d"} the result has Message m and Details d,
            // and the reader is left on the object's end so the caller's loop continues after it.
            return error;
        }

        /// <summary>
        /// This function decodes an XML error response
        /// </summary>
        private Error DecodeError(int code, XmlTextReader reader)
        {
            // As in the JSON form, an error before any status is refused.
            if (code < 0)
            {
                throw new ClientError("The TorroVan server returned inconsistant data");
            }

            Error error = new Error();
            // Message comes from the text directly inside the error element; the detail elements
            // are rendered into stackTrace, which becomes Details.
            StringBuilder stackTrace = new StringBuilder();
            error.Message = DecodeErrorDetails(reader, stackTrace);
            error.Details = stackTrace.ToString();
            return error;
        }


        /// <summary>
        /// This function decodes an XML 'detail' element.
        /// </summary>
        private string DecodeErrorDetails(XmlTextReader reader, StringBuilder sb)
        {
            // Reads the children of the error element until the first end element. Each detail
            // element is consumed whole by DecodeErrorDetail, its end tag included, so when
            // details are the only child elements the loop ends at the error's own end tag.
            string message = string.Empty;
            int i = 1;

            for (; reader.Read(); )
            {
                if (reader.NodeType == XmlNodeType.EndElement)
                {
                    break;
                }

                // Text directly under the error element becomes the returned message.
                if (reader.NodeType == XmlNodeType.Text)
                {
                    if (i == 1)
                    {
                        message = reader.Value;
                    }
                    else
                    {
                        sb.Append(reader.Value);
                    }
                }

                if (reader.NodeType == XmlNodeType.Element)
                {

                    switch (reader.LocalName)
                    {
                        case "detail":
                            // Each detail starts on a new line with an Error label and ends with a
                            // newline, so details appear as separate blocks in the Details string.
                            sb.Append("\nError " + i + ":");
                            DecodeErrorDetail(reader, sb);
                            sb.Append("\n");
                            break;
                    }
                }
            }

            return message;
        }

        /// <summary>
        /// This function decodes an XML 'detail' element.
        /// </summary>
        private void DecodeErrorDetail(XmlTextReader reader, StringBuilder sb)
        {
            // currentDepth counts open elements below the detail element; an end tag that would
            // take it below zero is the detail's own closing tag and ends the method.
            int currentDepth = 0;

            for (; reader.Read(); )
            {
                if (reader.NodeType == XmlNodeType.EndElement)
                {
                    currentDepth--;

                    if (currentDepth < 0)
                    {
                        break;
                    }

                    continue;
                }

                if (reader.NodeType == XmlNodeType.Element)
                {
                    // Each child name starts a new line indented by five spaces per level and is
                    // followed by a colon, with its text appended after it. For a detail holding
                    // code 5 and then info containing text x, the output is code: 5 at 5 spaces,
                    // info: at 5 spaces, then text: x at 10 spaces.
                    currentDepth++;

                    string localname = reader.LocalName;
                    sb.Append("\n");

                    for (int i = 0; i < currentDepth; i++)
                    {
                        sb.Append("     ");
                    }

                    sb.Append(localname);
                    sb.Append(": ");

                    continue;
                }

                if (reader.NodeType == XmlNodeType.Text)
                {
                    sb.Append(reader.Value);
                    continue;
                }
            }
        }

        /// <summary>
        /// This function performs a logout call.
        /// </summary>
        public void Logout()
        {
        }

        /// <summary>
        /// This function closes the connection.
        /// </summary>
        public void Close()
        {
        }

        /// <summary>
        /// This function tests if the connection is still active.
        /// </summary>
        public bool IsActive()
        {
            return true;
        }

        public SessionInformation GetSessionInformation()
        {
            // Returns the field itself, the object the login methods assign and the SSO recovery
            // updates through setTicket.
            return sessionInformation;
        }


        /// <summary>
        /// This function receives the binary attachements returned by the server
        /// </summary>
        private void ReceiveAttachments(DeserializationContext dContext, int code, Error errormessage)
        {
            // -1 is the status the callers start with, so reaching here with it means no return
            // element supplied a status.
            if (code == -1)
            {
                throw new ClientError("The TorroVan server returned inconsistant data");
            }

            // Attachment keys follow the reply body on the raw response stream, each followed by
            // its chunks, and the list ends at the first key of zero or less. Keys are looked up
            // in dContext, the context the body was decoded with, so this has to run after the
            // body has been parsed.
            for (int c = ReceiveInt(); c > 0; c = ReceiveInt())
            {
                // Get or create receiving stream

                BinaryData data = dContext.GetAttachment(c);

                // An attachment with no target in the context is still read in full into a
                // throwaway BinaryData and cleared, so the stream ends up positioned at the next
                // key.
                if (data == null)
                {
                    data = new BinaryData();
                    Stream output = data.GetWritingStream();

                    ReceiveFileAndCopyToStream(output);

                    output.Close();
                    data.Clear();
                }
                else
                {
                    // A known attachment is written into the BinaryData held by the context, and
                    // its writing stream is closed to finish it.
                    Stream output = data.GetWritingStream();

                    ReceiveFileAndCopyToStream(output);

                    output.Close();
                }
            }

            // Throw an exception if needed

            if (code == 2)
            {
                // The status becomes an exception only after all attachments have been read: 2
                // raises UserException and any other non-zero value raises SystemException, both
                // built from the decoded Error, while 0 returns normally.
                throw new UserException(errormessage);
            }
            else if (code != 0)
            {
                throw new SystemException(errormessage);
            }
        }


        /// <summary>
        /// This function receives the binary attachements returned by the server
        /// </summary>
        private void ReceiveAttachmentsFromJSON(DeserializationContext dContext, int code, Error errormessage)
        {
            // Apart from the success value, this follows ReceiveAttachments step for step, reading
            // the same key and chunk framing after the JSON body.
            if (code == -1)
            {
                throw new ClientError("The TorroVan server returned inconsistant data");
            }

            for (int c = ReceiveInt(); c > 0; c = ReceiveInt())
            {
                // Get or create receiving stream

                BinaryData data = dContext.GetAttachment(c);

                if (data == null)
                {
                    data = new BinaryData();
                    Stream output = data.GetWritingStream();

                    ReceiveFileAndCopyToStream(output);

                    output.Close();
                    data.Clear();
                }
                else
                {
                    Stream output = data.GetWritingStream();

                    ReceiveFileAndCopyToStream(output);

                    output.Close();
                }
            }

            // Throw an exception if needed
            if (code == 2)
            {
                // The JSON protocol counts 1 as success: status 1 returns, 2 raises UserException,
                // and any other value, 0 included, raises SystemException.
                throw new UserException(errormessage);
            }
            else if (code != 1)
            {
                throw new SystemException(errormessage);
            }
        }


        /// <summary>
        /// This function receives a series of chunks from the server and puts the result into a stream
        /// </summary>
        private void ReceiveFileAndCopyToStream(Stream output)
        {
            // A payload arrives as size-prefixed chunks. A size of exactly MAX_CHUNK_SIZE means
            // more chunks follow; any other size, zero included, marks the last one. A 10000-byte
            // payload arrives as 4096, 4096 and 1808, and an 8192-byte payload as 4096, 4096 and
            // an empty chunk.
            for (bool lastChunk = false; !lastChunk; )
            {
                int chunkSize = ReceiveInt();
                if (chunkSize != MAX_CHUNK_SIZE) lastChunk = true;

                // Read may return fewer bytes than asked, so each chunk is drained in a loop, and
                // a read of 0 before the chunk is complete means the stream ended early. The
                // buffer holds MAX_CHUNK_SIZE bytes, so a size above that makes Read throw
                // ArgumentException.
                while (chunkSize > 0)
                {
                    int n = sinput.Read(buffer, 0, chunkSize);
                    if (n == 0) throw new IOException("Invalid data received");

                    chunkSize -= n;
                    output.Write(buffer, 0, n);
                }
            }
        }


        /// <summary>
        /// This function sends a series of chunks to the server from a stream
        /// </summary>
        private void SendFileFromStream(Stream input)
        {
            // Produces the framing ReceiveFileAndCopyToStream expects: the buffer is filled
            // completely before a full chunk is sent, so only the final chunk is shorter. A
            // 5000-byte input goes out as 4096 then 904. A 4096-byte input goes out as 4096 then
            // an empty chunk, which is needed because a full-size chunk tells the reader that more
            // follow.
            for (bool lastChunk = false; !lastChunk; )
            {
                int filled = 0;
                int remaining = MAX_CHUNK_SIZE;

                while (remaining != 0)
                {
                    // Input streams may return partial reads, so reading repeats until the buffer
                    // is full or the input returns 0.
                    int n = input.Read(buffer, filled, remaining);

                    if (n == 0)
                    {
                        // EOF reached - send last chunk (may be empty)

                        SendInt(filled);
                        soutput.Write(buffer, 0, filled);
                        return;
                    }

                    filled += n;
                    remaining -= n;
                }

                // Send regular chunk

                SendInt(MAX_CHUNK_SIZE);
                soutput.Write(buffer, 0, MAX_CHUNK_SIZE);
            }
        }


        /// <summary>
        /// This function encodes the call to a dynamic function
        /// </summary>
        private SerializationContext EncodeXmlCall(bool onInstance, string serviceName, string methodName, string[] argsNames, Type[] argsTypes, IMessage[] args)
        {
            // The body is built entirely in memory, starting at 16 KB and growing as needed, so
            // that it can be rewound and sent as chunks.
            MemoryStream memoryStream = new MemoryStream(16 * 1024);
            // UTF8Encoding(false) writes no byte order mark, so the body starts directly with the
            // XML declaration.
            XmlTextWriter xmlWriter = new XmlTextWriter(memoryStream, new UTF8Encoding(false));
            SerializationContext dataContext = new SerializationContext(xmlWriter);

            // The true argument declares the document standalone; the body has the form of a call
            // element with type set to instance or class, class set to the service and name set to
            // the method, with the arguments inside it.
            xmlWriter.WriteStartDocument(true);
            xmlWriter.WriteStartElement("call");

            // Write type

            if (onInstance)
                xmlWriter.WriteAttributeString("type", "instance");
            else
                xmlWriter.WriteAttributeString("type", "class");

            xmlWriter.WriteAttributeString("class", serviceName);
            xmlWriter.WriteAttributeString("name", methodName);


            // Write arguments

            for (int i = 0; i < argsNames.Length; i++)
            {
                // argsNames sets the count, and args and argsTypes are read at the same index, so
                // both need at least as many entries. A null argument is left out of the body
                // entirely. WriteToXML receives dataContext, which collects the attachments that
                // SendXmlRequest sends after the body.
                if (args[i] != null) args[i].WriteToXML(dataContext, argsNames[i], argsTypes[i]);
            }

            xmlWriter.WriteEndElement();
            xmlWriter.WriteEndDocument();
            // Flushing moves buffered output into the memory stream before the caller rewinds it.
            xmlWriter.Flush();

            return dataContext;
        }

        /// <summary>
        /// This function sends an TorroVan service request encoded as XML
        /// </summary>
        private void SendXmlRequest(bool onInstance, string serviceName, string methodName, string[] argsNames, Type[] argsTypes, IMessage[] args)
        {
            SerializationContext dataContext = EncodeXmlCall(onInstance, serviceName, methodName, argsNames, argsTypes, args);
            int key;
            BinaryData data;
            Stream input;

            // The memory stream is at its end after encoding, so it is rewound before being sent
            // as chunks. Closing the writer afterwards also closes that stream, so it has to come
            // after the send.
            dataContext.XmlTextWriter.BaseStream.Seek(0, SeekOrigin.Begin);
            SendFileFromStream(dataContext.XmlTextWriter.BaseStream);
            dataContext.XmlTextWriter.Close();

            // Each attachment collected during encoding follows the body as its integer key and
            // its content chunks, and is cleared once sent. The closing zero written by
            // SendRequest ends this list.
            foreach (DictionaryEntry entry in dataContext.GetAttachments())
            {
                key = (int)entry.Key;
                data = (BinaryData)entry.Value;

                // Send the attachment

                SendInt(key);
                input = data.GetReadingStream();
                SendFileFromStream(input);
                input.Close();

                data.Clear();
            }
        }

        /// <summary>
        /// This function receives a file and decodes it contents as XML
        /// </summary>
        private XmlTextReader ReceiveFileAndDecodeAsXML()
        {
            // Reads one complete chunked payload into memory and returns a reader positioned at
            // its start; the reader and its memory stream belong to the caller.
            MemoryStream memoryStream = new MemoryStream(16 * 1024);

            ReceiveFileAndCopyToStream(memoryStream);
            memoryStream.Seek(0, SeekOrigin.Begin);

            return new XmlTextReader(memoryStream);
        }

        private void SendJsonRequest(bool onInstance, string serviceName, string methodName, string[] argsNames, Type[] argsTypes, IMessage[] args)
        {
            // Builds a body of the form {"service":"S","method":"m","type":"class","args":{...}}
            // in memory. Each non-null argument writes its own property inside args, and the chunk
            // and attachment framing then matches SendXmlRequest.
            MemoryStream memoryStream = new MemoryStream(16 * 1024);
            int key;
            BinaryData data;
            Stream input;


            StreamWriter streamWriter = new StreamWriter(memoryStream, new UTF8Encoding(false));
            JsonTextWriter jsonWriter = new JsonTextWriter(streamWriter);

            SerializationContext dataContext = new SerializationContext(jsonWriter);

            jsonWriter.WriteStartObject();
            jsonWriter.WritePropertyName("service");
            jsonWriter.WriteValue(serviceName);
            jsonWriter.WritePropertyName("method");
            jsonWriter.WriteValue(methodName);
            jsonWriter.WritePropertyName("type");
            if (onInstance)
                jsonWriter.WriteValue("instance");
            else
                jsonWriter.WriteValue("class");

            jsonWriter.WritePropertyName("args");
            jsonWriter.WriteStartObject();
            // As in EncodeXmlCall, argsNames sets the count, args and argsTypes are read at the
            // same index, and null arguments are skipped.
            for (int i = 0; i < argsNames.Length; i++)
            {
                if (args[i] != null) args[i].WriteToJSON(dataContext, argsNames[i], argsTypes[i]);
            }

            jsonWriter.WriteEndObject();
            jsonWriter.WriteEndObject();
            // Both writers are flushed, the JSON writer into the StreamWriter and the StreamWriter
            // into the memory stream; without the second flush, buffered characters would be
            // missing when the stream is rewound.
            jsonWriter.Flush();
            streamWriter.Flush();

            streamWriter.BaseStream.Seek(0, SeekOrigin.Begin);
            SendFileFromStream(streamWriter.BaseStream);
            // Closing the StreamWriter also closes the memory stream, which is why it comes after
            // the body has been sent.
            streamWriter.Close();

            foreach (DictionaryEntry entry in dataContext.GetAttachments())
            {
                key = (int)entry.Key;
                data = (BinaryData)entry.Value;

                // Send the attachment

                SendInt(key);
                input = data.GetReadingStream();
                SendFileFromStream(input);
                input.Close();

                data.Clear();
            }
        }

        private JsonTextReader ReceiveFileAndDecodeAsJSON()
        {
            // Same as ReceiveFileAndDecodeAsXML, with a StreamReader and JsonTextReader over the
            // buffered payload, both left for the caller to close.
            MemoryStream memoryStream = new MemoryStream(16 * 1024);
            StreamReader streamReader;
            JsonTextReader jsonReader;

            ReceiveFileAndCopyToStream(memoryStream);
            memoryStream.Seek(0, SeekOrigin.Begin);

            streamReader = new StreamReader(memoryStream);

            jsonReader = new JsonTextReader(streamReader);

            return jsonReader;
        }

        public void CallList<T>(bool onInstance, string serviceName, string methodName, string[] argsNames, Type[] argsTypes, IMessage[] args, IList<T> res) where T : IMessage, new()
        {
            // Uses DefaultHeaderProtocol, which is JSON unless changed.
            CallList<T>(ConnectionWeb.DefaultHeaderProtocol, onInstance, serviceName, methodName, argsNames, argsTypes, args, res);
        }

        /// <summary>
        /// This function performs a service call.
        /// It returns the output of the service into a typed list.
        /// This function is mainly used to execute search queries.
        /// </summary>
        /// <param name="onInstance">Indicates whether the method should be called on an instance or on the class</param>
        /// <param name="methodName">Name of the method to execute</param>
        /// <param name="argsNames">Array containing the argument names</param>
        /// <param name="argsTypes">Array containing the argument types</param>
        /// <param name="args">Array containing the arguments</param>
        /// <param name="res">List object that will receive the result</param>
        /// <exception cref="TorroVan.ErrorBag">Thrown if the server returns one or several errors.</exception>
        public void CallList<T>(HeaderProtocol ProtocolToUse, bool onInstance, string serviceName, string methodName, string[] argsNames, Type[] argsTypes, IMessage[] args, IList<T> res) where T : IMessage, new()
        {
            int status;
            Error errormessage;
            try
            {

                // Everything from building the request to closing the response runs under this
                // connection's monitor, because soutput, sinput and the chunk buffer are shared
                // fields. The catch block lies outside the lock, so the lock is released before
                // handlers run or a retry starts.
                lock (this)
                {
                    // Send request

                    System.Net.ServicePointManager.Expect100Continue = false;
                    // ServicePointManager settings are process-wide: bodies are posted without
                    // waiting for a 100 Continue reply and small writes are not delayed by Nagle's
                    // algorithm, for all connections in the process and not just this one.
                    System.Net.ServicePointManager.UseNagleAlgorithm = false;

                    // Each call is its own POST to the endpoint; the session travels only in the
                    // headers added below.
                    HttpWebRequest httpRequest = (HttpWebRequest)WebRequest.Create(TorroVanAddress);

                    httpRequest.Timeout = _timeout;
                    httpRequest.Method = "POST";
                    httpRequest.ContentType = "application/TorroVan-protocol";

                    // Session fields are passed through HttpTools.base64Encode before being sent
                    // as headers. An anonymous session sends none of them, and Delegate is added
                    // only when OnBehalfOf is non-empty.
                    if (!sessionInformation.IsAnonymous())
                    {
                        httpRequest.Headers.Add("Database", HttpTools.base64Encode(sessionInformation.getDatabaseName()));
                        httpRequest.Headers.Add("Language", HttpTools.base64Encode(sessionInformation.getDataLanguage()));
                        httpRequest.Headers.Add("LoginType", HttpTools.base64Encode(sessionInformation.getMode().ToString()));
                        httpRequest.Headers.Add("User", HttpTools.base64Encode(sessionInformation.getLogin()));
                        httpRequest.Headers.Add("Credentials", HttpTools.base64Encode(sessionInformation.getPasswordRSA()));

                        if (!string.IsNullOrEmpty(sessionInformation.getOnBehalfOf()))
                        {
                            httpRequest.Headers.Add("Delegate", HttpTools.base64Encode(sessionInformation.getOnBehalfOf()));
                        }
                    }

                    // The request stream is flushed and closed in the finally block even when
                    // encoding throws, and soutput is cleared; the body is therefore complete
                    // before GetResponse asks for the reply.
                    soutput = httpRequest.GetRequestStream();
                    try
                    {
                        SendRequest(ProtocolToUse, onInstance, serviceName, methodName, argsNames, argsTypes, args);
                    }
                    finally
                    {
                        if (soutput != null)
                        {
                            soutput.Flush();
                            soutput.Close();
                            soutput = null;
                        }
                    }

                    // Read answer
                    WebResponse httpResponse = httpRequest.GetResponse();
                    // GetResponse throws WebException for error statuses such as 403, which is how
                    // the SSO branch below gets the response. Reading mirrors the request framing:
                    // marker, an ignored integer, then the chunked body, which is buffered whole
                    // before parsing so that the attachments can then be read from the raw stream.
                    try
                    {
                        sinput = httpResponse.GetResponseStream();

                        ReceiveHeader(ProtocolToUse);

                        ReceiveInt();

                        MemoryStream stStr = new MemoryStream(16 * 1024);
                        ReceiveFileAndCopyToStream(stStr);
                        stStr.Seek(0, SeekOrigin.Begin);

                        ErrorBag errorBag = new ErrorBag();
                        // status starts at -1 so later steps can tell that no status has been
                        // seen; errormessage stays null until a non-zero return type or an error
                        // element sets it.
                        status = -1;
                        errormessage = null;

                        switch (ProtocolToUse)
                        {
                            case HeaderProtocol.DocCenterXmlProtocol:
                                XmlTextReader tReader = new XmlTextReader(stStr);
                                DeserializationContext dContext = new DeserializationContext(tReader, errorBag);
                                // After the whole body has been parsed, ReceiveAttachments reads
                                // the attachments and throws for any status other than 0.
                                while (tReader.Read())
                                {
                                    if (tReader.NodeType == XmlNodeType.Element)
                                    {
                                        switch (tReader.Name)
                                        {
                                            case "return":
                                                // The return element sets status to 0, then to its
                                                // code attribute if present, then to its type
                                                // attribute, which wins when both exist. Only a
                                                // non-zero type creates the empty Error that the
                                                // message and details elements fill.
                                                status = 0;
                                                if (tReader.MoveToAttribute("code"))
                                                {
                                                    tReader.ReadAttributeValue();
                                                    status = XmlConvert.ToInt32(tReader.Value);
                                                }
                                                if (tReader.MoveToAttribute("type"))
                                                {
                                                    tReader.ReadAttributeValue();
                                                    status = XmlConvert.ToInt32(tReader.Value);
                                                    if (status != 0)
                                                    {
                                                        errormessage = new Error();
                                                    }
                                                }
                                                break;
                                            case "result":
                                                // A result is accepted only after a return element
                                                // has set status 0.
                                                if (status != 0)
                                                {
                                                    throw new ClientError("The TorroVan server returned inconsistant data");
                                                }
                                                // Items are read until the reader comes back to the
                                                // result element's depth, so each child element
                                                // becomes a new T filled by ReadFromXML and appended
                                                // to res; a result holding three items adds three
                                                // entries. Entries added before a rejection stay in
                                                // res, and a retry from the catch block appends to
                                                // the same list.
                                                int depth = tReader.Depth;
                                                while (tReader.Read())
                                                {
                                                    if (tReader.Depth <= depth)
                                                    {
                                                        break;
                                                    }

                                                    T u = new T();
                                                    u.ReadFromXML(dContext);
                                                    res.Add(u);
                                                }

                                                if (errorBag.GetNumberOfErrors() > 0)
                                                {
                                                    throw new ClientError("The TorroVan server returned inconsistant data");
                                                }
                                                break;
                                            case "message":
                                                // message and details write into errormessage, which
                                                // exists only after a return element with a non-zero
                                                // type has been read.
                                                tReader.Read();
                                                errormessage.Message = tReader.Value;
                                                break;
                                            case "details":
                                                tReader.Read();
                                                errormessage.Details = tReader.Value;
                                                break;
                                            case "error":
                                                // An error element is accepted only once a return
                                                // element has set a status; DecodeError then
                                                // consumes it up to its end tag.
                                                if (status < 0)
                                                {
                                                    throw new ClientError("The TorroVan server returned inconsistant data");
                                                }
                                                errormessage = DecodeError(status, tReader);
                                                break;
                                        }
                                    }
                                }

                                // Receive attachements

                                ReceiveAttachments(dContext, status, errormessage);
                                break;

                            case HeaderProtocol.TorroVanJsonProtocol:
                                // dContext is the variable declared in the XML case and reused
                                // here, since all sections of one switch share a scope; only one
                                // case runs per call.
                                JsonTextReader JReader = new JsonTextReader(new StreamReader(stStr));
                                dContext = new DeserializationContext(JReader, errorBag);
                                // Property names are matched at any nesting depth not consumed by
                                // ReadFromJSON or DecodeError, and status has to come before
                                // error. For {"status":1,"result":[{...},{...}]} two items are
                                // added and the call returns; {"status":2,"error":{"message":"m"}}
                                // ends in UserException.
                                while (JReader.Read())
                                {
                                    if (JReader.TokenType == JsonToken.PropertyName)
                                    {

                                        switch (JReader.Value.ToString())
                                        {
                                            case "status":
                                                JReader.Read();
                                                // The value is parsed from its text, so both a JSON
                                                // number and a numeric string are accepted; anything
                                                // else rejects the reply.
                                                if (!int.TryParse(JReader.Value.ToString(), out status))
                                                {
                                                    throw new ClientError("The TorroVan server returned inconsistant data");
                                                }
                                                break;
                                            case "result":
                                                JReader.Read();
                                                // result must be an array. Each element is handed to
                                                // a new T through ReadFromJSON with the reader on
                                                // the element's first token, and the loop stops at
                                                // the array end. Items are kept whatever the status
                                                // is, since the status is checked only afterwards in
                                                // ReceiveAttachmentsFromJSON.
                                                if (JReader.TokenType != JsonToken.StartArray)
                                                {
                                                    throw new ClientError("The TorroVan server returned inconsistant data");
                                                }

                                                while (true)
                                                {
                                                    JReader.Read();

                                                    if (JReader.TokenType == JsonToken.EndArray)
                                                    {
                                                        break;
                                                    }
                                                    T u2 = new T();
                                                    u2.ReadFromJSON(dContext);
                                                    res.Add(u2);
                                                }

                                                break;
                                            case "error":
                                                if (status < 0)
                                                {
                                                    throw new ClientError("The TorroVan server returned inconsistant data");
                                                }
                                                errormessage = DecodeError(status, JReader);
                                                break;
                                        }

                                    }
                                }

                                // Receive attachements

                                ReceiveAttachmentsFromJSON(dContext, status, errormessage);
                                break;
                        }
                    }
                    finally
                    {
                        // The response stream and the response are closed whether parsing
                        // succeeded or threw, and both are nulled so the next call starts from
                        // fresh fields.
                        if (sinput != null)
                        {
                            sinput.Close();
                        }

                        if (httpResponse != null)
                        {
                            httpResponse.Close();
                        }

                        sinput = null;
                        httpResponse = null;
                    }
                }
            }
            catch (Exception e)
            {
                // Exceptions are matched by exact runtime type, so a subclass of UserException or
                // SystemException takes the last branch. The two matched types are rethrown as new
                // instances built from the message alone.
                if (e.GetType() == typeof(UserException))
                {
                    throw new UserException(e.Message);
                }
                else if (e.GetType() == typeof(SystemException))
                {
                    throw new SystemException(e.Message);
                }
                else if (e.GetType() == typeof(WebException))
                {
                    // Only a WebException that carries an HTTP response with status 403 on an SSO
                    // connection takes the ticket path; every other web failure goes to the
                    // handlers below.
                    HttpWebResponse response = (HttpWebResponse)((WebException)e).Response;
                    if ((response != null) && (response.StatusCode == HttpStatusCode.Forbidden))
                    {
                        if (SSO)
                        {
                            //We ask Ticket to IDX
                            string serverUrl = ((informations.Server.EndsWith("/")) ? informations.Server.Remove(informations.Server.Length - 1, 1) : informations.Server);
                            // The server has one trailing slash removed before the database and
                            // language are appended: a Server of srv/ with database D and language
                            // L gives srv/idx/D/L/api/url/ticket/create.dcw.
                            string url = String.Format("{0}/idx/{1}/{2}/api/url/ticket/create.dcw", serverUrl, informations.DataBase, informations.Language);
                            Tools.Ticket ti = SSOTools.GetTicketInformation(url);
                            if (ti == null)
                            {
                                // When no ticket can be obtained, the registered handlers decide
                                // through Retry whether the call is attempted again. Otherwise the
                                // failure is wrapped in TorroVanConnectionException.
                                ConnectionErrorEventArgs ev = new ConnectionErrorEventArgs(e);
                                OnCallError(ev);
                                if (ev.Retry)
                                {
                                    CallList<T>(onInstance, serviceName, methodName, argsNames, argsTypes, args, res);
                                    return;
                                }
                                throw new TorroVanConnectionException(e);
                            }
                            else
                            {
                                // The ticket goes into the live session and the call is repeated
                                // through the overload without a protocol, so the retry uses
                                // DefaultHeaderProtocol whatever ProtocolToUse was; a retry that
                                // gets 403 again takes this same path.
                                sessionInformation.setTicket(ti.value);
                                CallList<T>(onInstance, serviceName, methodName, argsNames, argsTypes, args, res);
                                return;
                            }
                        }
                    }
                    // OnCallError, inherited from ConnectionBase, receives the failure; if a
                    // handler sets Retry the whole call runs again, otherwise the WebException is
                    // wrapped in TorroVanConnectionException.
                    ConnectionErrorEventArgs eFail = new ConnectionErrorEventArgs(e);
                    OnCallError(eFail);
                    if (eFail.Retry)
                    {
                        CallList<T>(onInstance, serviceName, methodName, argsNames, argsTypes, args, res);
                        return;
                    }
                    throw new TorroVanConnectionException(e);

                }
                else
                {
                    // Every other failure, including ClientError for an inconsistent reply and
                    // IOException for a wrong marker or a truncated chunk, goes through the same
                    // handler decision.
                    ConnectionErrorEventArgs e_ = new ConnectionErrorEventArgs(e);
                    OnCallError(e_);
                    if (e_.Retry)
                    {
                        CallList<T>(onInstance, serviceName, methodName, argsNames, argsTypes, args, res);
                        return;
                    }
                    throw new TorroVanConnectionException(e);
                }
            }
        }


        public void CallSingle<T>(bool onInstance, string serviceName, string methodName, string[] argsNames, Type[] argsTypes, IMessage[] args, T res) where T : IMessage, new()
        {
            // Uses DefaultHeaderProtocol, which is JSON unless changed.
            CallSingle<T>(ConnectionWeb.DefaultHeaderProtocol, onInstance, serviceName, methodName, argsNames, argsTypes, args, res);
        }

        /// <summary>
        /// This function performs a service call.
        /// It returns the outputof the service into a typed object.
        /// This function is mainly used to execute typed read calls.
        /// </summary>
        /// <param name="onInstance">Indicates whether the method should be called on an instance or on the class</param>
        /// <param name="methodName">Name of the method to execute</param>
        /// <param name="argsNames">Array containing the argument names</param>
        /// <param name="argsTypes">Array containing the argument types</param>
        /// <param name="args">Array containing the arguments</param>
        /// <param name="res">Object that will receive the result</param>
        /// <exception cref="TorroVan.ErrorBag">Thrown if the server returns one or several errors</exception>
        public void CallSingle<T>(HeaderProtocol ProtocolToUse, bool onInstance, string serviceName, string methodName, string[] argsNames, Type[] argsTypes, IMessage[] args, T res) where T : IMessage, new()
        {
            int status;
            Error errormessage;

            try
            {
                // Request building, framing, locking and cleanup are the same as in CallList; only
                // the decoding of the result differs, filling the single object the caller passed
                // instead of appending to a list.
                lock (this)
                {
                    // Send request

                    System.Net.ServicePointManager.UseNagleAlgorithm = false;
                    // Process-wide settings, as in CallList.
                    System.Net.ServicePointManager.Expect100Continue = false;

                    HttpWebRequest httpRequest = (HttpWebRequest)WebRequest.Create(TorroVanAddress);

                    httpRequest.Timeout = _timeout;
                    httpRequest.Method = "POST";
                    httpRequest.ContentType = "application/TorroVan-protocol";

                    // Same session headers as CallList, omitted entirely for an anonymous session.
                    if (!sessionInformation.IsAnonymous())
                    {
                        httpRequest.Headers.Add("Database", HttpTools.base64Encode(sessionInformation.getDatabaseName()));
                        httpRequest.Headers.Add("Language", HttpTools.base64Encode(sessionInformation.getDataLanguage()));
                        httpRequest.Headers.Add("LoginType", HttpTools.base64Encode(sessionInformation.getMode().ToString()));
                        httpRequest.Headers.Add("User", HttpTools.base64Encode(sessionInformation.getLogin()));
                        httpRequest.Headers.Add("Credentials", HttpTools.base64Encode(sessionInformation.getPasswordRSA()));

                        if (!string.IsNullOrEmpty(sessionInformation.getOnBehalfOf()))
                        {
                            httpRequest.Headers.Add("Delegate", HttpTools.base64Encode(sessionInformation.getOnBehalfOf()));
                        }
                    }

                    soutput = httpRequest.GetRequestStream();
                    try
                    {
                        SendRequest(ProtocolToUse, onInstance, serviceName, methodName, argsNames, argsTypes, args);
                    }
                    finally
                    {
                        if (soutput != null)
                        {
                            soutput.Flush();
                            soutput.Close();
                            soutput = null;
                        }
                    }

                    // Read answer

                    WebResponse httpResponse = httpRequest.GetResponse();
                    try
                    {
                        sinput = httpResponse.GetResponseStream();

                        ReceiveHeader(ProtocolToUse);

                        ReceiveInt();

                        MemoryStream mStream = new MemoryStream(16 * 1024);
                        ReceiveFileAndCopyToStream(mStream);
                        mStream.Seek(0, SeekOrigin.Begin);

                        // Decode result

                        ErrorBag errorbag = new ErrorBag();
                        errormessage = null;
                        // Same starting values as in CallList: -1 until a return element or status
                        // property is read, and no error until one is decoded.
                        status = -1;

                        switch (ProtocolToUse)
                        {
                            case HeaderProtocol.DocCenterXmlProtocol:
                                XmlTextReader xmlReader = new XmlTextReader(mStream);
                                DeserializationContext dContext = new DeserializationContext(xmlReader, errorbag);
                                while (xmlReader.Read())
                                {
                                    if (xmlReader.NodeType == XmlNodeType.Element)
                                    {
                                        switch (xmlReader.Name)
                                        {
                                            case "return":
                                                // Same status rules as in CallList: code first, then
                                                // type, which wins, with a non-zero type creating
                                                // the Error.
                                                status = 0;

                                                if (xmlReader.MoveToAttribute("code"))
                                                {
                                                    xmlReader.ReadAttributeValue();
                                                    status = XmlConvert.ToInt32(xmlReader.Value);
                                                }

                                                if (xmlReader.MoveToAttribute("type"))
                                                {
                                                    xmlReader.ReadAttributeValue();
                                                    status = XmlConvert.ToInt32(xmlReader.Value);

                                                    if (status != 0)
                                                    {
                                                        errormessage = new Error();
                                                    }
                                                }
                                                break;

                                            case "result":

                                                if (status != 0)
                                                {
                                                    throw new ClientError("The TorroVan server returned inconsistant data");
                                                }

                                                // The result element is decoded once into res after
                                                // a return element has set status 0; any error
                                                // collected in errorbag during decoding rejects the
                                                // reply.
                                                res.ReadFromXML(dContext);
                                                if (errorbag.GetNumberOfErrors() > 0)
                                                {
                                                    throw new ClientError("The TorroVan server returned inconsistant data");
                                                }

                                                break;

                                            case "message":
                                                xmlReader.Read();
                                                errormessage.Message = xmlReader.Value;
                                                break;

                                            case "details":
                                                xmlReader.Read();
                                                errormessage.Details = xmlReader.Value;
                                                break;

                                            case "error":
                                                if (status < 0)
                                                {
                                                    throw new ClientError("The TorroVan server returned inconsistant data");
                                                }
                                                errormessage = DecodeError(status, xmlReader);
                                                break;
                                        }
                                    }
                                }
                                // Attachments go into the BinaryData targets registered in
                                // dContext while res was decoded; status 0 then returns and any
                                // other value throws.
                                ReceiveAttachments(dContext, status, errormessage);
                                break;
                            case HeaderProtocol.TorroVanJsonProtocol:

                                JsonTextReader JReader = new JsonTextReader(new StreamReader(mStream));
                                dContext = new DeserializationContext(JReader, errorbag);
                                while (JReader.Read())
                                {
                                    if (JReader.TokenType == JsonToken.PropertyName)
                                    {

                                        switch (JReader.Value.ToString())
                                        {
                                            case "status":
                                                JReader.Read();
                                                if (!int.TryParse(JReader.Value.ToString(), out status))
                                                {
                                                    throw new ClientError("The TorroVan server returned inconsistant data");
                                                }
                                                break;
                                            case "result":
                                                JReader.Read();
                                                // In JSON the result must be an object, and res
                                                // reads it starting on that StartObject token; as in
                                                // CallList, the status is only checked after
                                                // parsing.
                                                if (JReader.TokenType != JsonToken.StartObject)
                                                {
                                                    throw new ClientError("The TorroVan server returned inconsistant data");
                                                }

                                                res.ReadFromJSON(dContext);

                                                break;
                                            case "error":
                                                if (status < 0)
                                                {
                                                    throw new ClientError("The TorroVan server returned inconsistant data");
                                                }
                                                errormessage = DecodeError(status, JReader);
                                                break;
                                        }

                                    }
                                }
                                // Status 1 returns normally here, 2 raises UserException and
                                // anything else raises SystemException.
                                ReceiveAttachmentsFromJSON(dContext, status, errormessage);
                                break;
                        }
                    }
                    finally
                    {
                        if (sinput != null)
                        {
                            sinput.Close();
                        }

                        if (httpResponse != null)
                        {
                            httpResponse.Close();
                        }

                        sinput = null;
                        httpResponse = null;
                    }
                }
            }
            catch (Exception e)
            {
                // Same exception mapping as CallList; each retry goes through the overload without
                // a protocol and decodes into the same res object.
                if (e.GetType() == typeof(UserException))
                {
                    throw new UserException(e.Message);
                }
                else if (e.GetType() == typeof(SystemException))
                {
                    throw new SystemException(e.Message);
                }
                else if (e.GetType() == typeof(WebException))
                {
                    HttpWebResponse response = (HttpWebResponse)((WebException)e).Response;
                    if ((response != null) && (response.StatusCode == HttpStatusCode.Forbidden))
                    {
                        if (SSO)
                        {
                            //We ask Ticket to IDX
                            string serverUrl = ((informations.Server.EndsWith("/")) ? informations.Server.Remove(informations.Server.Length - 1, 1) : informations.Server);
                            string url = String.Format("{0}/idx/{1}/{2}/api/url/ticket/create.dcw", serverUrl, informations.DataBase, informations.Language);
                            Tools.Ticket ti = SSOTools.GetTicketInformation(url);
                            if (ti == null)
                            {
                                ConnectionErrorEventArgs ev = new ConnectionErrorEventArgs(e);
                                OnCallError(ev);
                                if (ev.Retry)
                                {
                                    CallSingle<T>(onInstance, serviceName, methodName, argsNames, argsTypes, args, res);
                                    return;
                                }
                                throw new TorroVanConnectionException(e);
                            }
                            else
                            {
                                // The session is updated with the new ticket before the repeated
                                // call, so the retry sends headers from the updated session.
                                sessionInformation.setTicket(ti.value);
                                CallSingle<T>(onInstance, serviceName, methodName, argsNames, argsTypes, args, res);
                                return;
                            }
                        }
                    }
                    ConnectionErrorEventArgs eFail = new ConnectionErrorEventArgs(e);
                    OnCallError(eFail);
                    if (eFail.Retry)
                    {
                        CallSingle<T>(onInstance, serviceName, methodName, argsNames, argsTypes, args, res);
                        return;
                    }
                    throw new TorroVanConnectionException(e);

                }
                else
                {
                    ConnectionErrorEventArgs e_ = new ConnectionErrorEventArgs(e);
                    OnCallError(e_);
                    if (e_.Retry)
                    {
                        CallSingle<T>(onInstance, serviceName, methodName, argsNames, argsTypes, args, res);
                        return;
                    }
                    throw new TorroVanConnectionException(e);
                }
            }
        }


        public void CallNone(bool onInstance, string serviceName, string methodName, string[] argsNames, Type[] argsTypes, IMessage[] args)
        {
            // Uses DefaultHeaderProtocol, which is JSON unless changed.
            CallNone(ConnectionWeb.DefaultHeaderProtocol, onInstance, serviceName, methodName, argsNames, argsTypes, args);
        }

        /// <summary>
        /// This function performs a service call when no result is expected.
        /// </summary>
        /// <param name="onInstance">Indicates whether the method should be called on an instance or on the class</param>
        /// <param name="methodName">Name of the method to execute</param>
        /// <param name="argsNames">Array containing the argument names</param>
        /// <param name="argsTypes">Array containing the argument types</param>
        /// <param name="args">Array containing the arguments</param>
        /// <exception cref="TorroVan.ErrorBag">Thrown if the server returns one or several errors</exception>
        public void CallNone(HeaderProtocol ProtocolToUse, bool onInstance, string serviceName, string methodName, string[] argsNames, Type[] argsTypes, IMessage[] args)
        {
            int status;
            Error errormessage;
            try
            {
                // Request and reply handling match CallList, but no result is decoded: neither
                // parser has a result case, so only the status, the error and the attachments
                // decide the outcome.
                lock (this)
                {
                    // Send request

                    System.Net.ServicePointManager.UseNagleAlgorithm = false;
                    System.Net.ServicePointManager.Expect100Continue = false;

                    HttpWebRequest httpRequest = (HttpWebRequest)WebRequest.Create(TorroVanAddress);

                    httpRequest.Timeout = _timeout;
                    httpRequest.Method = "POST";
                    httpRequest.ContentType = "application/TorroVan-protocol";

                    if (!sessionInformation.IsAnonymous())
                    {
                        httpRequest.Headers.Add("Database", HttpTools.base64Encode(sessionInformation.getDatabaseName()));
                        httpRequest.Headers.Add("Language", HttpTools.base64Encode(sessionInformation.getDataLanguage()));
                        httpRequest.Headers.Add("LoginType", HttpTools.base64Encode(sessionInformation.getMode().ToString()));
                        httpRequest.Headers.Add("User", HttpTools.base64Encode(sessionInformation.getLogin()));
                        httpRequest.Headers.Add("Credentials", HttpTools.base64Encode(sessionInformation.getPasswordRSA()));

                        if (!string.IsNullOrEmpty(sessionInformation.getOnBehalfOf()))
                        {
                            httpRequest.Headers.Add("Delegate", HttpTools.base64Encode(sessionInformation.getOnBehalfOf()));
                        }
                    }

                    soutput = httpRequest.GetRequestStream();
                    try
                    {
                        SendRequest(ProtocolToUse, onInstance, serviceName, methodName, argsNames, argsTypes, args);
                    }
                    finally
                    {
                        if (soutput != null)
                        {
                            soutput.Flush();
                            soutput.Close();
                            soutput = null;
                        }
                    }

                    // Read answer

                    WebResponse httpResponse = httpRequest.GetResponse();
                    try
                    {
                        sinput = httpResponse.GetResponseStream();

                        ReceiveHeader(ProtocolToUse);

                        ReceiveInt();

                        MemoryStream mStream = new MemoryStream(16 * 1024);
                        ReceiveFileAndCopyToStream(mStream);
                        mStream.Seek(0, SeekOrigin.Begin);

                        // Decode result

                        ErrorBag errorbag = new ErrorBag();
                        errormessage = null;
                        status = -1;

                        switch (ProtocolToUse)
                        {
                            case HeaderProtocol.DocCenterXmlProtocol:
                                XmlTextReader xmlReader = new XmlTextReader(mStream);
                                DeserializationContext dContext = new DeserializationContext(xmlReader, errorbag);

                                while (xmlReader.Read())
                                {
                                    if (xmlReader.NodeType == XmlNodeType.Element)
                                    {
                                        switch (xmlReader.Name)
                                        {
                                            case "return":
                                                // Same status rules as in CallList: code first, then
                                                // type, which wins, with a non-zero type creating
                                                // the Error.
                                                status = 0;

                                                if (xmlReader.MoveToAttribute("code"))
                                                {
                                                    xmlReader.ReadAttributeValue();
                                                    status = XmlConvert.ToInt32(xmlReader.Value);
                                                }

                                                if (xmlReader.MoveToAttribute("type"))
                                                {
                                                    xmlReader.ReadAttributeValue();
                                                    status = XmlConvert.ToInt32(xmlReader.Value);

                                                    if (status != 0)
                                                    {
                                                        errormessage = new Error();
                                                    }
                                                }
                                                break;

                                            case "message":
                                                xmlReader.Read();
                                                errormessage.Message = xmlReader.Value;
                                                break;

                                            case "details":
                                                xmlReader.Read();
                                                errormessage.Details = xmlReader.Value;
                                                break;

                                            case "error":
                                                if (status < 0)
                                                {
                                                    throw new ClientError("The TorroVan server returned inconsistant data");
                                                }
                                                errormessage = DecodeError(status, xmlReader);
                                                break;
                                        }
                                    }
                                }

                                // With no result to decode, the context only serves to drain the
                                // attachments before the status is turned into an exception.
                                ReceiveAttachments(dContext, status, errormessage);
                                break;

                            case HeaderProtocol.TorroVanJsonProtocol:

                                JsonTextReader JReader = new JsonTextReader(new StreamReader(mStream));
                                dContext = new DeserializationContext(JReader, errorbag);
                                // Only status and error properties are acted on, and status must
                                // come before error.
                                while (JReader.Read())
                                {
                                    if (JReader.TokenType == JsonToken.PropertyName)
                                    {

                                        switch (JReader.Value.ToString())
                                        {
                                            case "status":
                                                JReader.Read();
                                                if (!int.TryParse(JReader.Value.ToString(), out status))
                                                {
                                                    throw new ClientError("The TorroVan server returned inconsistant data");
                                                }
                                                break;

                                            case "error":
                                                if (status < 0)
                                                {
                                                    throw new ClientError("The TorroVan server returned inconsistant data");
                                                }
                                                errormessage = DecodeError(status, JReader);
                                                break;
                                        }

                                    }
                                }

                                // A reply with status 1 and no error returns normally; status 2
                                // raises UserException built from the decoded error.
                                ReceiveAttachmentsFromJSON(dContext, status, errormessage);
                                break;
                        }
                    }
                    finally
                    {
                        if (sinput != null)
                        {
                            sinput.Close();
                        }

                        if (httpResponse != null)
                        {
                            httpResponse.Close();
                        }

                        sinput = null;
                        httpResponse = null;
                    }
                }
            }
            catch (Exception e)
            {
                if (e.GetType() == typeof(UserException))
                {
                    throw new UserException(e.Message);
                }
                else if (e.GetType() == typeof(SystemException))
                {
                    throw new SystemException(e.Message);
                }
                else if (e.GetType() == typeof(WebException))
                {
                    // Without an HTTP response there is no status to test, so such failures go
                    // straight to the handlers below.
                    if ((HttpWebResponse)((WebException)e).Response != null)
                    {
                        HttpWebResponse response = (HttpWebResponse)((WebException)e).Response;
                        if ((response != null) && (response.StatusCode == HttpStatusCode.Forbidden))
                        {
                            if (SSO)
                            {
                                //We ask Ticket to IDX
                                string serverUrl = ((informations.Server.EndsWith("/")) ? informations.Server.Remove(informations.Server.Length - 1, 1) : informations.Server);
                                string url = String.Format("{0}/idx/{1}/{2}/api/url/ticket/create.dcw", serverUrl, informations.DataBase, informations.Language);
                                Tools.Ticket ti = SSOTools.GetTicketInformation(url);
                                if (ti == null)
                                {
                                    ConnectionErrorEventArgs ev = new ConnectionErrorEventArgs(e);
                                    OnCallError(ev);
                                    if (ev.Retry)
                                    {
                                        CallNone(onInstance, serviceName, methodName, argsNames, argsTypes, args);
                                        return;
                                    }
                                    throw new TorroVanConnectionException(e);
                                }
                                else
                                {
                                    // The session is updated with the new ticket and the call is
                                    // repeated with DefaultHeaderProtocol, as in CallList.
                                    sessionInformation.setTicket(ti.value);
                                    CallNone(onInstance, serviceName, methodName, argsNames, argsTypes, args);
                                    return;
                                }
                            }
                        }
                    }
                    ConnectionErrorEventArgs eFail = new ConnectionErrorEventArgs(e);
                    OnCallError(eFail);
                    if (eFail.Retry)
                    {
                        CallNone(onInstance, serviceName, methodName, argsNames, argsTypes, args);
                        return;
                    }
                    throw new TorroVanConnectionException(e);

                }
                else
                {
                    // Every non-web failure, ClientError and IOException included, is offered to
                    // the handlers, which may ask for the call to run again.
                    ConnectionErrorEventArgs e_ = new ConnectionErrorEventArgs(e);
                    OnCallError(e_);
                    if (e_.Retry)
                    {
                        CallNone(onInstance, serviceName, methodName, argsNames, argsTypes, args);
                        return;
                    }
                    throw new TorroVanConnectionException(e);
                }
            }
        }
    }
}
