/*
 * Runs remote service calls over a pair of byte streams. Each request is a four-byte header, a
 * zero int, the call encoded as an XML document in length-prefixed chunks, and then numbered
 * binary attachments ending with a zero id; each reply is read back in the same shape. The login
 * methods send credentials through API.Server using this connection, then load the database info
 * and keep a SessionInformation that LoginFromSessionInformation can replay later. The public
 * methods lock the instance, so one request and its reply are never interleaved with another
 * thread's. The private helpers take no lock and share one chunk buffer.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;

using System.Text;
using System.Xml;
using TorroVan.Messages;

using TorroVan.Services;
using API = TorroVan.Services.API;


namespace TorroVan.LowLevel
{
    public class ConnectionStream : Connection
    {
        /// <summary>
        /// The buffer holds exactly one chunk, and both sending and receiving use it. The default
        /// SessionInformation stays in place until a login succeeds and replaces it.
        /// </summary>
        public ConnectionStream(Stream input, Stream output)
        {
            buffer = new byte[MAX_CHUNK_SIZE];
            sinput = input;
            soutput = output;
            sessionInformation = new SessionInformation();
        }

        public SessionInformation GetSessionInformation()
        {
            return sessionInformation;
        }

        /// <summary>
        /// This always returns true, so the check in SendRequest never fails for this class.
        /// </summary>
        public bool IsActive()
        {
            return true;
        }

        /// <summary>
        /// The ticket goes in the password slot as is. If the login or the database load throws,
        /// the assignment at the end is never reached and the earlier session information is kept.
        /// The raw ticket is stored with TICKET_LOGIN so that a replay resends it through the
        /// ticket call.
        /// </summary>
        public void LoginFromTicket(string database, string username, string ticket, string onBelhalfOf, string language)
        {
            MLogin li;
            MDatabaseInfo dbi;
            lock (this)
            {
                li = LoginTools.PrepareLoginInf(database, username, onBelhalfOf, language);
                li.Password = ticket;
                API.Server.LoginWithTicket(li, this);
                dbi = API.Database.Load(new MCode(database), this);
                sessionInformation = new SessionInformation(SessionInformation.TICKET_LOGIN, dbi, username, ticket, onBelhalfOf, language);
            }
        }

        /// <summary>
        /// Unlike the ticket login, the stored password is li.Password as filled in by
        /// CompleteLoginInfWithRSAPassword, not the plain password argument.
        /// LoginFromSessionInformation later sends that stored value back without completing it
        /// again.
        /// </summary>
        public void LoginWithFullCredentials(string database, string username, string password, string onBelhalfOf, string language)
        {
            MLogin li;
            MDatabaseInfo dbi;
            lock (this)
            {
                li = LoginTools.PrepareLoginInf(database, username, onBelhalfOf, language);
                LoginTools.CompleteLoginInfWithRSAPassword(li, password);
                API.Server.LoginWithFullCredentials(li, this);
                dbi = API.Database.Load(new MCode(database), this);
                sessionInformation = new SessionInformation(SessionInformation.NORMAL_LOGIN, dbi, username, li.Password, onBelhalfOf, language);
            }
        }

        /// <summary>
        /// This follows the same steps as the full-credentials login, but uses the trustee server
        /// call and records TRUST_LOGIN, so a replay goes back through LoginFromTrustee.
        /// </summary>
        public void LoginFromTrustee(string database, string username, string sharedPassword, string onBelhalfOf, string language)
        {
            MLogin li;
            MDatabaseInfo dbi;
            lock (this)
            {
                li = LoginTools.PrepareLoginInf(database, username, onBelhalfOf, language);
                LoginTools.CompleteLoginInfWithRSAPassword(li, sharedPassword);
                API.Server.LoginFromTrustee(li, this);
                dbi = API.Database.Load(new MCode(database), this);
                sessionInformation = new SessionInformation(SessionInformation.TRUST_LOGIN, dbi, username, li.Password, onBelhalfOf, language);
            }

        }

        /// <summary>
        /// The MLogin is rebuilt from the stored fields. The stored password is sent as it was
        /// saved. Unlike the other logins, this one does not reload the database info; the given
        /// SessionInformation object is kept as is.
        /// </summary>
        public void LoginFromSessionInformation(SessionInformation si)
        {
            lock (this)
            {
                MLogin li;
                li = new MLogin();
                li.Database = new MCode();
                li.Database.Code = si.getDatabaseName();
                li.User = new MCode();
                li.User.Code = si.getLogin();
                li.Language = si.getUILanguage();
                li.Password = si.getPasswordRSA();
                li.OnBehalfOf = new MCode();
                li.OnBehalfOf.Code = si.getOnBehalfOf();

                // TRUST_LOGIN is replayed through the trustee call and TICKET_LOGIN through the
                // ticket call. Every other mode is replayed as a full-credentials login.
                if (si.getMode() == SessionInformation.TRUST_LOGIN)
                {
                    API.Server.LoginFromTrustee(li, this);
                }
                else if (si.getMode() == SessionInformation.TICKET_LOGIN)
                {
                    API.Server.LoginWithTicket(li, this);
                }
                else
                {
                    API.Server.LoginWithFullCredentials(li, this);
                }
                sessionInformation = si;
            }
        }

        /// <summary>
        /// Only the server is told. The stored sessionInformation is left in place, so
        /// LoginFromSessionInformation can still use it afterwards.
        /// </summary>
        public void Logout()
        {
            lock (this)
            {
                API.Server.Logout(this);
            }
        }

        /// <summary>
        /// Both streams are closed without taking the lock.
        /// </summary>
        public void Close()
        {
            sinput.Close();
            soutput.Close();
        }

        /// <summary>
        /// This is for calls whose reply carries no result value; any "result" element is skipped.
        /// The int read after the header matches the zero written in SendRequest and is discarded.
        /// </summary>
        public void CallNone(bool onInstance, string serviceName, string methodName, string[] argsNames,
                              Type[] argsTypes, IMessage[] args)
        {
            lock (this)
            {
                SendRequest(onInstance, serviceName, methodName, argsNames, argsTypes, args);
                ReceiveHeader();
                ReceiveInt();
                XmlTextReader xmlReader = ReceiveFileAndDecodeAsXML();

                ErrorBag errors = new ErrorBag();
                DeserializationContext decContext = new DeserializationContext(xmlReader, errors);
                Error errormessage = null;
                // A value of -1 means no "return" element has been seen yet. If it is still -1
                // when the reply ends, ReceiveAttachments throws a ClientError.
                int errorCode = -1;
                while (xmlReader.Read())
                {
                    if (xmlReader.NodeType == XmlNodeType.Element)
                    {
                        switch (xmlReader.Name)
                        {
                            case "return":
                                // A "return" with no code attribute counts as success (0). For
                                // example, a code attribute of "2" makes ReceiveAttachments throw
                                // a UserException once the attachments are read.
                                errorCode = 0;
                                if (xmlReader.MoveToAttribute("code"))
                                {
                                    xmlReader.ReadAttributeValue();
                                    errorCode = XmlConvert.ToInt32(xmlReader.Value);
                                }
                                break;
                            case "error":
                                // An "error" element only makes sense after "return" has set the
                                // code.
                                if (errorCode < 0) throw new ClientError("The TorroVan server returned inconsistant data");
                                errormessage = DecodeError(errorCode, xmlReader);
                                break;
                        }
                    }
                }
                // Attachments are read even when the reply carries an error. This consumes the
                // rest of the reply before any exception is thrown.
                ReceiveAttachments(decContext, errorCode, errormessage);
            }
        }

        /// <summary>
        /// The caller passes in res and it is filled in place. The reply is parsed the same way as
        /// in CallNone, plus handling for the "result" element.
        /// </summary>
        public void CallSingle<T>(bool onInstance, string serviceName, string methodName, string[] argsNames,
                                     Type[] argsTypes, IMessage[] args,
                                     T res) where T : IMessage, new()
        {
            lock (this)
            {
                SendRequest(onInstance, serviceName, methodName, argsNames, argsTypes, args);
                ReceiveHeader();
                ReceiveInt();
                XmlTextReader xmlReader = ReceiveFileAndDecodeAsXML();

                ErrorBag errors = new ErrorBag();
                DeserializationContext decContext = new DeserializationContext(xmlReader, errors);
                Error errormessage = null;
                int errorCode = -1;
                while (xmlReader.Read())
                {
                    if (xmlReader.NodeType == XmlNodeType.Element)
                    {
                        switch (xmlReader.Name)
                        {
                            case "return":
                                errorCode = 0;
                                if (xmlReader.MoveToAttribute("code"))
                                {
                                    xmlReader.ReadAttributeValue();
                                    errorCode = XmlConvert.ToInt32(xmlReader.Value);
                                }
                                break;
                            case "result":
                                // A result is accepted only after a "return" whose code was 0.
                                // ReadFromXML records problems in the error bag instead of
                                // throwing, so the bag is checked right after it.
                                if (errorCode != 0) throw new ClientError("The TorroVan server returned inconsistant data");
                                res.ReadFromXML(decContext);
                                if (errors.GetNumberOfErrors() > 0) throw new ClientError("The TorroVan server returned inconsistant data");
                                break;
                            case "error":
                                if (errorCode < 0) throw new ClientError("The TorroVan server returned inconsistant data");
                                errormessage = DecodeError(errorCode, xmlReader);
                                break;
                        }
                    }
                }
                ReceiveAttachments(decContext, errorCode, errormessage);
            }
        }

        /// <summary>
        /// Items are appended to res; existing entries are not cleared. Each element read inside
        /// "result" becomes one new T.
        /// </summary>
        public void CallList<T>(bool onInstance, string serviceName, string methodName, string[] argsNames,
                                     Type[] argsTypes, IMessage[] args,
                                     IList<T> res) where T : IMessage, new()
        {
            lock (this)
            {
                SendRequest(onInstance, serviceName, methodName, argsNames, argsTypes, args);
                ReceiveHeader();
                ReceiveInt();
                XmlTextReader xmlReader = ReceiveFileAndDecodeAsXML();

                ErrorBag errors = new ErrorBag();
                DeserializationContext decContext = new DeserializationContext(xmlReader, errors);
                Error errormessage = null;
                int errorCode = -1;
                while (xmlReader.Read())
                {
                    if (xmlReader.NodeType == XmlNodeType.Element)
                    {
                        switch (xmlReader.Name)
                        {
                            case "return":
                                errorCode = 0;
                                if (xmlReader.MoveToAttribute("code"))
                                {
                                    xmlReader.ReadAttributeValue();
                                    errorCode = XmlConvert.ToInt32(xmlReader.Value);
                                }
                                break;
                            case "result":
                                if (errorCode != 0) throw new ClientError("The TorroVan server returned inconsistant data");

                                // This is the depth of the "result" element. Any node deeper than
                                // it belongs to the list.
                                int depth = xmlReader.Depth; ;

                                while (xmlReader.Read())
                                {
                                    // The first node at or above the result's depth, such as its
                                    // end tag, ends the list. Each deeper node starts a new T, so
                                    // ReadFromXML must consume its whole element. Otherwise a
                                    // leftover child node would become an extra item.
                                    if (xmlReader.Depth <= depth) break;
                                    T msg = new T();
                                    msg.ReadFromXML(decContext);
                                    res.Add(msg);
                                }
                                if (errors.GetNumberOfErrors() > 0) throw new ClientError("The TorroVan server returned inconsistant data");
                                break;
                            case "error":
                                if (errorCode < 0) throw new ClientError("The TorroVan server returned inconsistant data");
                                errormessage = DecodeError(errorCode, xmlReader);
                                break;
                        }
                    }
                }
                ReceiveAttachments(decContext, errorCode, errormessage);
            }
        }

        // Sending requests

        void SendRequest(bool onInstance, String serviceName, String methodName, string[] argsNames,
                                    Type[] argsTypes, IMessage[] args)
        {
            // The XML body is built in memory before anything is written after the header, so the
            // whole document can be sent as chunks.
            if (!IsActive()) throw new SystemException("The TorroVan connection is not active.");

            SendHeader();

            // This zero int is the counterpart of the int that each Call method reads and discards
            // after ReceiveHeader.
            SendInt(0);

            SerializationContext enc = EncodeCall(onInstance, serviceName, methodName, argsNames, argsTypes, args);

            // The writer leaves the memory stream's position at the end, so it is rewound before
            // the bytes are read back out.
            enc.XmlTextWriter.BaseStream.Seek(0, SeekOrigin.Begin);

            SendFileFromStream(enc.XmlTextWriter.BaseStream);
            enc.XmlTextWriter.Close();

            // Attachments collected while the arguments were serialized follow the document. Each
            // one is its id as an int, then its bytes framed as chunks. The data is cleared once
            // sent, and a zero id ends the list.
            foreach (DictionaryEntry entry in enc.GetAttachments())
            {
                int id = (int)entry.Key;
                TorroVan.Types.BinaryData data = (TorroVan.Types.BinaryData)entry.Value;
                SendInt(id);
                Stream input = data.GetReadingStream();
                SendFileFromStream(input);
                input.Close();
                data.Clear();
            }
            SendInt(0);

            // The flush pushes the whole request out before the caller blocks in ReceiveHeader
            // waiting for the reply.
            soutput.Flush();
        }

        // Receiving answers

        void ReceiveAttachments(DeserializationContext dContext, int code, Error errormessage)
        {
            // Ids greater than zero announce another attachment, and zero ends the list. An id
            // registered during deserialization receives its bytes. An unknown id is still read
            // fully, into a throwaway BinaryData that is then cleared, so the stream stays aligned
            // with the sender.
            if (code == -1) throw new ClientError("The TorroVan server returned inconsistant data");
            int id = ReceiveInt();
            while (id > 0)
            {
                TorroVan.Types.BinaryData data = (TorroVan.Types.BinaryData)dContext.GetAttachment(id);
                if (data == null)
                {
                    data = new TorroVan.Types.BinaryData();
                    Stream strm = data.GetWritingStream();
                    ReceiveFileAndCopyToStream(strm);
                    strm.Close();
                    data.Clear();
                }
                else
                {
                    Stream strm = data.GetWritingStream();
                    ReceiveFileAndCopyToStream(strm);
                    strm.Close();
                }
                id = ReceiveInt();
            }
            // Code 2 is raised as a UserException and any other non-zero code as a
            // SystemException. errormessage is null if the reply had no "error" element.
            if (code == 2) throw new UserException(errormessage);
            if (code != 0) throw new SystemException(errormessage);
        }

        /// <summary>
        /// Called with the reader on the "error" start tag. The message comes from the return value
        /// of DecodeErrorDetails and the details from the text it appends to sb.
        /// </summary>
        Error DecodeError(int code, XmlTextReader reader)
        {
            if (code < 0) throw new ClientError("The TorroVan server returned inconsistant data");

            Error errormessage = new Error();

            StringBuilder sb = new StringBuilder();
            errormessage.Message = DecodeErrorDetails(reader, sb);
            errormessage.Details = sb.ToString();

            return errormessage;
        }

        /// <summary>
        /// Reading stops at the first end tag. Nested "detail" elements are consumed by
        /// DecodeErrorDetail, so that end tag is normally the error's own. Text before the first
        /// detail becomes the message, and a later text node replaces an earlier one. Example: an
        /// error containing "Failed", then a detail holding a field element with text "x", gives
        /// message "Failed" and details "\nError 1:\n     field: x\n".
        /// </summary>
        String DecodeErrorDetails(XmlTextReader reader, StringBuilder sb)
        {
            string prefix = String.Empty;
            int counter = 1;
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.EndElement)
                {
                    break;
                }
                if (reader.NodeType == XmlNodeType.Text)
                {
                    if (counter == 1) // The basic error message
                    {
                        prefix = reader.Value;
                    }
                    else
                    {
                        sb.Append(reader.Value);
                    }
                }
                if (reader.NodeType == XmlNodeType.Element)
                {
                    String id = reader.LocalName;
                    if (id == "detail")
                    {
                        // counter numbers the details from 1. Once it passes 1, any plain text
                        // inside the error is appended to the details instead of replacing the
                        // message.
                        sb.Append("\nError " + counter + ":");
                        DecodeErrorDetail(reader, sb);
                        sb.Append("\n");
                        counter++;
                    }
                }
            }
            return prefix;
        }

        /// <summary>
        /// Reading starts just after a "detail" start tag and returns on the end tag that takes
        /// depth below zero, which is the detail's own. Each nested element starts a new line
        /// indented five spaces per level and labelled "name: ". Its text follows that label.
        /// </summary>
        void DecodeErrorDetail(XmlTextReader reader, StringBuilder sb)
        {
            int depth = 0;
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.EndElement)
                {
                    depth--;
                    if (depth < 0)
                    {
                        return;
                    }
                    continue;
                }
                if (reader.NodeType == XmlNodeType.Element)
                {
                    depth++;
                    String id = reader.LocalName;
                    sb.Append("\n");
                    for (int i = 0; i < depth; i++)
                    {
                        sb.Append("     ");
                    }
                    sb.Append(id);
                    sb.Append(": ");
                    continue;
                }
                if (reader.NodeType == XmlNodeType.Text)
                {
                    sb.Append(reader.Value);
                }
            }
        }

        // Helper functions for encoding call procedure

        SerializationContext EncodeCall(bool onInstance, String serviceName, String methodName, string[] argsNames,
                                        Type[] argsTypes, IMessage[] args)
        {
            // Each non-null argument writes itself under its given name, and null arguments are
            // left out of the document entirely. The UTF-8 encoding writes no byte-order mark, and
            // the document is declared standalone. The returned context carries the writer and any
            // attachments registered while the arguments were written.
            MemoryStream encoded = new MemoryStream(16384);
            XmlTextWriter writer = new XmlTextWriter(encoded, new UTF8Encoding(false));
            SerializationContext context = new SerializationContext(writer);

            writer.WriteStartDocument(true);
            writer.WriteStartElement("call");
            if (onInstance)
                writer.WriteAttributeString("type", "instance");
            else
                writer.WriteAttributeString("type", "class");
            writer.WriteAttributeString("class", serviceName);
            writer.WriteAttributeString("name", methodName);
            for (int i = 0; i < argsNames.Length; i++)
            {
                if (args[i] != null)
                    args[i].WriteToXML(context, argsNames[i], argsTypes[i]);
            }
            writer.WriteEndElement();
            writer.WriteEndDocument();
            writer.Flush();
            return context;
        }

        /// <summary>
        /// The whole document is copied into memory before parsing, so the XML reader never reads
        /// from sinput itself. The resolver is set to null so the reader does not fetch outside
        /// resources.
        /// </summary>
        XmlTextReader ReceiveFileAndDecodeAsXML()
        {
            MemoryStream encoded = new MemoryStream(16384);
            ReceiveFileAndCopyToStream(encoded);
            encoded.Seek(0, SeekOrigin.Begin);
            XmlTextReader result = new XmlTextReader(encoded);
            result.XmlResolver = null;
            return result;
        }

        // File protocol functions

        void ReceiveFileAndStoreInPath(String path)
        {
            FileStream output = new FileStream(path, FileMode.Create);
            ReceiveFileAndCopyToStream(output);
            output.Close();
        }

        /// <summary>
        /// The buffer is filled completely before a chunk goes out, because a length equal to
        /// MAX_CHUNK_SIZE tells the receiver that more chunks follow. Example: 10000 bytes go out
        /// as 4096, 4096 and 1808. 8192 bytes go out as 4096, 4096 and then an empty chunk of
        /// length 0, since a full chunk can never be the last one.
        /// </summary>
        void SendFileFromStream(Stream input)
        {
            while (true)
            {
                int received = 0;
                int toReceive = MAX_CHUNK_SIZE;
                while (toReceive != 0)
                {
                    int len = input.Read(buffer, received, toReceive);
                    if (len == 0)
                    {
                        // End
                        SendInt(received);
                        soutput.Write(buffer, 0, received);
                        return;
                    }
                    received += len;
                    toReceive -= len;
                }
                SendInt(MAX_CHUNK_SIZE);
                soutput.Write(buffer, 0, MAX_CHUNK_SIZE);
            }
        }

        /// <summary>
        /// Any length other than MAX_CHUNK_SIZE, including 0, marks the final chunk. Read can
        /// return fewer bytes than asked for, so each chunk is read in a loop. Getting zero bytes
        /// before the chunk is complete means the stream ended early.
        /// </summary>
        void ReceiveFileAndCopyToStream(Stream output)
        {
            bool lastChunk = false;
            while (!lastChunk)
            {
                int toReceive = ReceiveInt();
                if (toReceive != MAX_CHUNK_SIZE)
                {
                    lastChunk = true;
                }
                while (toReceive > 0)
                {
                    int len = sinput.Read(buffer, 0, toReceive);
                    if (len == 0)
                    {
                        // End
                        throw new IOException("Invalid data received");
                    }
                    toReceive -= len;
                    output.Write(buffer, 0, len);
                }
            }
        }

        //Communication protocol

        void SendHeader()
        {
            soutput.WriteByte((Byte)'D');
            soutput.WriteByte((Byte)'C');
            soutput.WriteByte((Byte)'X');
            soutput.WriteByte((Byte)'P');
        }

        /// <summary>
        /// These are the same four bytes SendHeader writes. ReadByte returns -1 at the end of the
        /// stream, so a closed stream also fails this check.
        /// </summary>
        void ReceiveHeader()
        {
            int b = sinput.ReadByte();
            if (b != 'D') throw new IOException("Invalid header received");
            b = sinput.ReadByte();
            if (b != 'C') throw new IOException("Invalid header received");
            b = sinput.ReadByte();
            if (b != 'X') throw new IOException("Invalid header received");
            b = sinput.ReadByte();
            if (b != 'P') throw new IOException("Invalid header received");
        }

        /// <summary>
        /// The int is written big-endian, most significant byte first; for example, 4096 is sent as
        /// 00 00 10 00.
        /// </summary>
        void SendInt(int id)
        {
            soutput.WriteByte((Byte)((id >> 24) & 0xff));
            soutput.WriteByte((Byte)((id >> 16) & 0xff));
            soutput.WriteByte((Byte)((id >> 8) & 0xff));
            soutput.WriteByte((Byte)(id & 0xff));
        }

        /// <summary>
        /// C# evaluates the operands left to right, so the four reads rebuild the value in the
        /// order SendInt wrote the bytes.
        /// </summary>
        int ReceiveInt()
        {
            return (sinput.ReadByte() << 24) + (sinput.ReadByte() << 16) + (sinput.ReadByte() << 8) + sinput.ReadByte();
        }

        /// <summary>
        /// Both sides have to use the same value, because a chunk of exactly this length means
        /// another chunk follows.
        /// </summary>
        static int MAX_CHUNK_SIZE = 4096;
        /// <summary>
        /// One array serves both directions. Sending and receiving share it, so they must not
        /// overlap on one connection.
        /// </summary>
        private byte[] buffer;
        private Stream sinput;
        private Stream soutput;
        private SessionInformation sessionInformation;
    
    }
}
