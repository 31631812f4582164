// Stand-in for the named-pipe helper library (Zendelor.NamedPipes / Zendelor.InterProcessComm) that the add-in manager
// (054) and the IDE plug-in (004) use: one text message per connection, sent as a 4-byte length and UTF-8 bytes.
using System;
using System.IO;
using System.IO.Pipes;
using System.Text;
using System.Threading;

namespace Zendelor.InterProcessComm
{
    public enum InterProcessConnectionState { NotSet, Error, Creating, Created, WaitingForClient, ConnectedToClient, ConnectingToServer, ConnectedToServer, Reading, ReadData, Writing, WroteData, Flushing, FlushedData, Disconnecting, Disconnected, Closing, Closed }

    public interface IInterProcessConnection : IDisposable
    {
        int NativeHandle { get; }
        void Connect();
        void Close();
        string Read();
        void Write(string text);
        InterProcessConnectionState GetState();
    }
}

namespace Zendelor.NamedPipes
{
    using Zendelor.InterProcessComm;

    public abstract class APipeConnection : IInterProcessConnection
    {
        static int s_NextHandle;
        protected PipeStream m_Stream;
        protected InterProcessConnectionState m_State = InterProcessConnectionState.NotSet;
        protected readonly string m_Name;
        readonly int m_Handle = Interlocked.Increment(ref s_NextHandle);

        protected APipeConnection(string name) { m_Name = name; }

        public int NativeHandle { get { return m_Handle; } }
        public InterProcessConnectionState GetState() { return m_State; }
        public abstract void Connect();

        public string Read()
        {
            m_State = InterProcessConnectionState.Reading;
            byte[] len = ReadExactly(4);
            if (len == null) { m_State = InterProcessConnectionState.ReadData; return null; }
            byte[] data = ReadExactly(BitConverter.ToInt32(len, 0));
            m_State = InterProcessConnectionState.ReadData;
            return data == null ? null : Encoding.UTF8.GetString(data);
        }

        public void Write(string text)
        {
            m_State = InterProcessConnectionState.Writing;
            byte[] data = Encoding.UTF8.GetBytes(text ?? "");
            m_Stream.Write(BitConverter.GetBytes(data.Length), 0, 4);
            m_Stream.Write(data, 0, data.Length);
            m_Stream.Flush();
            m_State = InterProcessConnectionState.WroteData;
        }

        byte[] ReadExactly(int count)
        {
            byte[] buf = new byte[count];
            int got = 0;
            while (got < count)
            {
                int n = m_Stream.Read(buf, got, count - got);
                if (n <= 0) return null;
                got += n;
            }
            return buf;
        }

        public virtual void Close()
        {
            if (m_Stream != null) m_Stream.Dispose();
            m_Stream = null;
            m_State = InterProcessConnectionState.Closed;
        }

        public void Dispose() { Close(); }
    }

    /// <summary>Server end: Connect waits for one client, Disconnect lets the next one in.</summary>
    public class ServerPipeConnection : APipeConnection
    {
        readonly int m_OutBuffer, m_InBuffer;

        public ServerPipeConnection(string name, uint outBuffer, uint inBuffer, int maxReadBytes, bool secure) : base(name)
        {
            m_OutBuffer = (int)outBuffer; m_InBuffer = (int)inBuffer;
            Create();
        }

        void Create()
        {
            m_State = InterProcessConnectionState.Creating;
            m_Stream = new NamedPipeServerStream(m_Name, PipeDirection.InOut, NamedPipeServerStream.MaxAllowedServerInstances, PipeTransmissionMode.Byte, PipeOptions.None, m_InBuffer, m_OutBuffer);
            m_State = InterProcessConnectionState.Created;
        }

        public override void Connect()
        {
            if (m_Stream == null) Create();
            m_State = InterProcessConnectionState.WaitingForClient;
            ((NamedPipeServerStream)m_Stream).WaitForConnection();
            m_State = InterProcessConnectionState.ConnectedToClient;
        }

        public void Disconnect()
        {
            m_State = InterProcessConnectionState.Disconnecting;
            // a fresh server end for the next client
            base.Close();
            Create();
            m_State = InterProcessConnectionState.Disconnected;
        }
    }

    /// <summary>Client end on the machine named by server ("." for this one).</summary>
    public class ClientPipeConnection : APipeConnection
    {
        readonly string m_Server;

        public ClientPipeConnection(string name, string server) : base(name) { m_Server = server; }

        public override void Connect()
        {
            m_State = InterProcessConnectionState.ConnectingToServer;
            NamedPipeClientStream client = new NamedPipeClientStream(m_Server, m_Name, PipeDirection.InOut);
            client.Connect(5000);
            m_Stream = client;
            m_State = InterProcessConnectionState.ConnectedToServer;
        }
    }
}
