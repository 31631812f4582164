/*
 * Talks to a dictionary server over TCP with a binary request/reply protocol, written with
 * BinaryWriter and read with BinaryReader. Every request starts with the header built by
 * Connector.Command and is followed by its arguments. Every reply starts with one status byte,
 * which CheckErrorCode turns into a CatException unless it is EOk. The public query methods share
 * one main Connector, wrapped in a using Connection. KeyMatchIt and RowMatchIt each take a
 * connector from a pool, so a long match stream gets its own socket. Each Connector runs a
 * background thread that closes its socket once it has been idle for about five seconds.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Runtime.Serialization.Formatters.Binary;

namespace Zendelor.CAT.Database
{
	public class Client : IDisposable
	{
		/// <summary>
		/// Each command travels as a two-byte short, so every value must fit a short; EDummy at
		/// 32767 is the largest value a short can hold.
		/// </summary>
		public enum ECommand : int // OPCODES: !match DictionaryServer, must be ascending
		{
			/* Generic Commands */

			EState = 0,
			EShutdown = 1,
			ESpeedTest = 2,

			/* Lexicon / DataManager */

			EDataVersion = 100,
			ESoftwareVersion = 101,
			ECompileTime = 102,
			ETables = 103,

			ETabDataVersion = 200,
			ETabSoftwareVersion = 201,
			ETabCompileTime = 202,
			ETabSrcTime = 203,
			EColCount = 204,
			ERowCount = 205,
			EKeyCount = 206,
			EKey = 207,
			EKeyValue = 208,

			/* Matching */

			EKeyMatch = 300,
			ERowMatch = 400,

			/* Signals for match cache */

			ESigReset = 1000,
			ESigBreak = 1001,

			ESigFilterCol = 1002,
			ESigSortCol = 1003,
			ESigMatchInit = 1004,
			ESigNext = 1005,

			ESigClose = 1006,
			ESigCommand = 1007,

			EDummy = 32767
		}

		/// <summary>
		/// Arrives from the server as a single status byte; CheckErrorCode handles EOk through
		/// EException and treats any other byte, EDummy included, as an error.
		/// </summary>
		public enum EErrorCode : int
		{
			EOk = 0,
			EMsg = 1,
			ECatException = 2,
			EException = 3,
			EDummy = 0x7F,
		}

		/// <summary>
		/// Written as a four-byte int right after ESigCommand in every command header built by
		/// Connector.Command.
		/// </summary>
		public const int Magic = 19326604;

		private System.Net.IPEndPoint _oIPEndPoint;
		/// <summary>
		/// The main connector, used by the one-shot public queries and by Writer and Reader; match
		/// iterators never use it.
		/// </summary>
		private Connector _oConnector;
		/// <summary>
		/// Connectors handed out to match iterators; GetPoolConnector prunes disconnected ones and
		/// reuses idle ones.
		/// </summary>
		private List<Connector> _oConnectorPool;

		#region KeyCacheIt

		/// <summary>
		/// Streams the keys matching one key configuration over a pool connector. The constructor
		/// sends EKeyMatch and the configuration but reads no status byte; Next reads the first
		/// one. Each Next sends ESigNext and reads one key, and a key of -1 ends the stream.
		/// </summary>
		internal sealed class KeyMatchIt : SealedDisposer
		{
			private Connector _oConnector;
			private bool _bFinished;
			private long _iLastKey;
			private string _sLastKey;
			private Wrap.MatchInfo[] _oMatchInfoArr;

			public KeyMatchIt(Client oClient, Wrap.DbKeyMatchCfg oDbKeyMatchCfg)
			{
				// _ClearData sets _bFinished to true, so the flag is set back to false right after
				// to leave the iterator open.
				_ClearData();
				_bFinished = false;

				_oConnector = oClient.GetPoolConnector();
				_oConnector.Open();
				_oConnector.Command(ECommand.EKeyMatch);

				Client.SendMatchCfg(Writer, oDbKeyMatchCfg);
			}

			public void Reset()
			{
				CheckDisposed("Zendelor.CAT.Database.Client.KeyMatchIt.Reset");

				if (_bFinished)
				{
					return;
				}

				// Asks the server to restart the stream; the local state is cleared, so LastKey
				// reads -1 until the next Next.
				Writer.Write((short)ECommand.ESigReset);
				_ClearData();
				_bFinished = false;
			}

			public bool Next()
			{
				CheckDisposed("Zendelor.CAT.Database.Client.KeyMatchIt.Next");

				if (_bFinished)
				{
					return false;
				}

				Writer.Write((short)ECommand.ESigNext);
				Client.CheckErrorCode(Reader);

				// The reply is an Int64 key and, for a real key, an Int32 count followed by that
				// many (Int32 Beg, Int32 End, Double Err) triples of 16 bytes each; a count of 2
				// carries 32 bytes.
				_iLastKey = Reader.ReadInt64();

				if (_iLastKey == -1)
				{
					// At the end of the stream _ClearData marks the iterator finished, so later
					// Next calls return false without touching the socket and DeleteObjects skips
					// ESigBreak.
					_ClearData();
					return false;
				}

				_oMatchInfoArr = new Wrap.MatchInfo[Reader.ReadInt32()];

				for (int i = 0; i < _oMatchInfoArr.Length; i++)
				{
					Wrap.MatchInfo oMatchInfo = new Wrap.MatchInfo();

					oMatchInfo.Beg = Reader.ReadInt32();
					oMatchInfo.End = Reader.ReadInt32();
					oMatchInfo.Err = Reader.ReadDouble();

					_oMatchInfoArr[i] = oMatchInfo;
				}

				return true;
			}

			public string LastVal()
			{
				CheckDisposed("Zendelor.CAT.Database.Client.KeyMatchIt.LastVal");

				if (_bFinished)
				{
					return null;
				}

				// On the first call the value is fetched with EKeyValue and kept in _sLastKey;
				// later calls return the cached string until _ClearData empties it.
				if (_sLastKey == null)
				{
					Writer.Write((short)ECommand.EKeyValue);
					Client.CheckErrorCode(Reader);

					_sLastKey = Reader.ReadString();
				}

				return _sLastKey;
			}

			/// <summary>
			/// Returns -1 before the first Next, after the stream has ended and after Reset.
			/// </summary>
			public long LastKey()
			{
				return _iLastKey;
			}

			public Wrap.MatchInfo[] LastMatchInfo()
			{
				// for compatibility always return array even it is empty

				if (_oMatchInfoArr == null)
				{
					return new Wrap.MatchInfo[0];
				}
				else
				{
					return _oMatchInfoArr;
				}
			}

			private void _ClearData()
			{
				_bFinished = true;
				_iLastKey = -1;
				_sLastKey = null;
				_oMatchInfoArr = null;
			}

			/// <summary>
			/// Read through the pool connector on each access, so they are null while that
			/// connector is disconnected.
			/// </summary>
			private BinaryWriter Writer { get { return _oConnector.Writer; } }
			private BinaryReader Reader { get { return _oConnector.Reader; } }

			/// <summary>
			/// An unfinished stream is interrupted with ESigBreak before release. Close only marks
			/// the connector idle and leaves the socket open for the next iterator, or for the idle
			/// thread to close.
			/// </summary>
			protected override void DeleteObjects()
			{
				if (!_bFinished)
				{
					Writer.Write((short)ECommand.ESigBreak);
				}

				_oConnector.Close();
				_ClearData();
			}

		}

		#endregion KeyCacheIt

		#region RowCacheIt

		/// <summary>
		/// Streams row numbers that match several key filters. The caller adds filters with
		/// AddKeyQuery and sort columns with AddSortColumn, then calls SetGlobalSorting; each of
		/// these waits for a status byte. Next reads a status byte and an Int64 row, and -1 ends
		/// the stream.
		/// </summary>
		internal sealed class RowMatchIt : SealedDisposer
		{
			private Connector _oConnector;
			private bool _bFinished;

			public RowMatchIt(Client oClient)
			{
				_bFinished = false;

				_oConnector = oClient.GetPoolConnector();
				_oConnector.Open();
				_oConnector.Command(ECommand.ERowMatch);
				// Unlike KeyMatchIt, the status of the opening command is read right here, so a
				// server refusal throws from the constructor.
				Client.CheckErrorCode(Reader);
			}

			public void AddKeyQuery(Wrap.DbKeyMatchCfg oDbKeyMatchCfg)
			{
				CheckDisposed("Zendelor.CAT.Database.Client.RowMatchIt.AddKeyQuery");

				Writer.Write((short)ECommand.ESigFilterCol);

				Client.SendMatchCfg(Writer, oDbKeyMatchCfg);
				Client.CheckErrorCode(Reader);
			}

			public void AddSortColumn(int iTab, int iCol, int iSortingMode)
			{
				CheckDisposed("Zendelor.CAT.Database.Client.RowMatchIt.AddSortColumn");

				Writer.Write((short)ECommand.ESigSortCol);
				Writer.Write((int)iTab);
				Writer.Write((int)iCol);
				Writer.Write((int)iSortingMode);

				Client.CheckErrorCode(Reader);
			}

			public void SetGlobalSorting(bool bUnique, bool bSortByQuality, long iMaxMatches)
			{
				CheckDisposed("Zendelor.CAT.Database.Client.RowMatchIt.SetGlobalSorting");

				// After the signal come a bool, a bool and an Int64, so iMaxMatches takes eight
				// bytes on the wire.
				Writer.Write((short)ECommand.ESigMatchInit);
				Writer.Write(bUnique);
				Writer.Write(bSortByQuality);
				Writer.Write(iMaxMatches);

				Client.CheckErrorCode(Reader);
			}

			public void Reset()
			{
				CheckDisposed("Zendelor.CAT.Database.Client.RowMatchIt.Reset");

				if (_bFinished)
				{
					return;
				}

				// Unlike KeyMatchIt.Reset, no local state changes here and _bFinished keeps its
				// value.
				Writer.Write((short)ECommand.ESigReset);
			}

			public long Next()
			{
				CheckDisposed("Zendelor.CAT.Database.Client.RowMatchIt.Next");

				if (_bFinished)
				{
					return -1;
				}

				// No request is written for each row; the client only reads. A row of -1 sets
				// _bFinished, and later calls then return -1 at once.
				Client.CheckErrorCode(Reader);

				long iRow = Reader.ReadInt64();

				if (iRow == -1)
				{
					_bFinished = true;
				}

				return iRow;
			}

			/// <summary>
			/// Reads and discards rows up to the -1 terminator, so no rows still in flight are left
			/// on the socket for the connector's next user; if the stream has already ended, the
			/// loop does nothing.
			/// </summary>
			private void _ClearStream()
			{
				while (!_bFinished)
				{
					Client.CheckErrorCode(Reader);

					if (Reader.ReadInt64() == -1)
					{
						_bFinished = true;
					}
				}
			}

			private BinaryWriter Writer { get { return _oConnector.Writer; } }
			private BinaryReader Reader { get { return _oConnector.Reader; } }

			protected override void DeleteObjects()
			{
				Writer.Write((short)ECommand.ESigBreak);
				_ClearStream();
				_oConnector.Close();
			}
		}

		#endregion RowCacheIt

		#region KeyCache / RowCache / Client Connections

		// releases the connector when disposed
		internal class Connection : IDisposable
		{
			protected Connector _oConnector;

			internal Connection(Connector oConnector)
			{
				_oConnector = oConnector;
			}

			public void Dispose()
			{
				// Close only marks the connector idle and stamps the time; the socket stays open
				// until WaitForDisconnect or Disconnect closes it.
				_oConnector.Close();
			}
		}

		// Connector holds one socket, which is closed after it has been idle for a while
		public class Connector : IDisposable
		{
			/// <summary>
			/// The idle timeout and also the polling period, in milliseconds: a socket released at
			/// time t is closed between t+5000 and about t+10000 ms, because the check runs every
			/// 5000 ms.
			/// </summary>
			const int _iWaitTime = 5000;

			private object _oSync; // for open/close

			private DateTime _oSocketLastUsed;
			/// <summary>
			/// Set by Open and cleared by Close and Disconnect; the close thread reads it without
			/// the lock and skips the idle check while it is true.
			/// </summary>
			private bool _bSocketInUse;
			private System.Threading.Thread _oCloseThread;

			private System.Net.IPEndPoint _oIPEndPoint;
			private System.Net.Sockets.Socket _oSocket;
			private System.IO.Stream _oNetworkStreamW;
			private System.IO.Stream _oNetworkStreamR;
			private BinaryWriter _oBinaryWriter;
			private BinaryReader _oBinaryReader;

			public Connector(System.Net.IPEndPoint oIPEndPoint)
			{
				_oSync = new object();

				// Each Connector starts its own background thread, pooled ones included, and
				// Dispose aborts it.
				_oCloseThread = new System.Threading.Thread(new System.Threading.ThreadStart(this.WaitForDisconnect));
				_oCloseThread.Name = "CloseThread";
				_oCloseThread.IsBackground = true;
				_oCloseThread.Priority = System.Threading.ThreadPriority.Lowest;
				_oCloseThread.Start();

				_oIPEndPoint = oIPEndPoint;
			}

			public void Dispose()
			{
				_oCloseThread.Abort();
				Disconnect();
			}


			internal Client.Connection Open(bool bSilent)
			{
				_bSocketInUse = true;

				lock (_oSync)
				{
					// A socket is created only when none is open; otherwise Open just marks the
					// connector in use and refreshes the timestamp, reusing the existing streams.
					if (_oSocket == null)
					{
						System.Net.Sockets.Socket oSocket = new System.Net.Sockets.Socket
						(System.Net.Sockets.AddressFamily.InterNetwork,
						 System.Net.Sockets.SocketType.Stream,
						 System.Net.Sockets.ProtocolType.Tcp);

						int iTry = 0;

						while (true)
						{
							try
							{
								oSocket.Connect(_oIPEndPoint);

								// Ends the line of retry dots printed in the catch block.
								if (iTry > 0)
								{
									Console.WriteLine();
								}

								break;
							}
							catch (System.Net.Sockets.SocketException e)
							{
								// A silent open gives up at the first failure; KillServer uses
								// this for its second connection.
								if (bSilent)
								{
									throw;
								}

								if (iTry == 0)
								{
									Msg.WriteLine("Connection failed {0}\nReason: {1}", iTry, e.SocketErrorCode);
								}

								// Only AddressAlreadyInUse is retried; every other socket error is
								// rethrown at once.
								if (e.SocketErrorCode != System.Net.Sockets.SocketError.AddressAlreadyInUse)
								{
									throw;
								}

								Console.Write(".");

								// This check runs before the sleep, so the 22nd failure (iTry 21)
								// throws. The sleep is 2000*iTry ms: 0 ms after the first failure,
								// 2 s after the second, up to 40 s after the 21st, about 420 s in
								// all.
								if (iTry > 20)
								{
									throw;
								}

								if (iTry < 30)
								{	// wait 2 sec longer after each failed try
									System.Threading.Thread.Sleep(iTry < 30 ? 2000 * iTry : 60000);
								}
							}

							iTry++;
						}

						_oSocket = oSocket;
						// NoDelay makes TCP send each small request at once instead of holding it
						// back to combine it with later data.
						_oSocket.NoDelay = true;
						// The writer and the reader get separate NetworkStream objects on the same
						// socket; Disconnect closes both.
						_oNetworkStreamW = new System.Net.Sockets.NetworkStream(_oSocket);
						_oNetworkStreamR = new System.Net.Sockets.NetworkStream(_oSocket);
						_oBinaryReader = new BinaryReader(_oNetworkStreamR);
						_oBinaryWriter = new BinaryWriter(_oNetworkStreamW);
					}

					// Refreshed on every Open, so an idle check that takes the lock afterwards
					// sees a recent time and leaves the socket alone.
					_oSocketLastUsed = DateTime.Now;
				}

				return new Client.Connection(this);
			}

			internal Client.Connection Open()
			{
				return Open(false);
			}

			internal void Close()
			{
				lock (_oSync)
				{
					_oSocketLastUsed = DateTime.Now;
					_bSocketInUse = false;
				}
			}

			// tries to disconnect after _iWaitTime milliseconds
			private void WaitForDisconnect()
			{
				while (true)
				{
					System.Threading.Thread.Sleep(_iWaitTime);

					if (!_bSocketInUse)
					{
						lock (_oSync)
						{
							if ((DateTime.Now - _oSocketLastUsed).TotalMilliseconds >= _iWaitTime)
							{
								Disconnect();
							}
						}
					}
				}
			}

			/// <summary>
			/// Takes no lock itself: WaitForDisconnect calls it under _oSync, while KillServer and
			/// Dispose call it directly.
			/// </summary>
			internal void Disconnect()
			{
				if (_oSocket == null)
				{
					return;
				}

				try
				{
					// ESigClose tells the server the session is ending; any write error is
					// swallowed so that the streams and the socket still get closed.
					if (_oSocket.Connected)
					{
						_oBinaryWriter.Write((short)ECommand.ESigClose);
					}
				}
				catch
				{
				}

				if (_oNetworkStreamW != null)
				{
					_oNetworkStreamW.Close();
				}

				if (_oNetworkStreamR != null)
				{
					_oNetworkStreamR.Close();
				}

				_oSocket.Close();

				_oBinaryReader = null;
				_oBinaryWriter = null;
				_oNetworkStreamW = null;
				_oNetworkStreamR = null;
				// Nulling _oSocket makes Connected false, which lets GetPoolConnector prune this
				// connector and makes the next Open reconnect.
				_oSocket = null;

				_bSocketInUse = false;
			}

			/// <summary>
			/// Every request starts with this header: short ESigCommand, Int32 Magic, short command
			/// id, eight bytes in all, little-endian as BinaryWriter writes them.
			/// </summary>
			internal void Command(ECommand iCommand)
			{
				Writer.Write((short)ECommand.ESigCommand);
				Writer.Write(Client.Magic);
				Writer.Write((short)iCommand);
			}

			/// <summary>
			/// Null while disconnected, so the connector must be opened before these are used.
			/// </summary>
			internal BinaryWriter Writer { get { return _oBinaryWriter; } }
			internal BinaryReader Reader { get { return _oBinaryReader; } }
			internal bool InUse { get { return _bSocketInUse; } }
			internal bool Connected { get { return _oSocket != null; } }
		}

		#endregion KeyCache / RowCache / Client Connections

		#region Client Public Interface

		/// <summary>
		/// Constructor capable of waiting for dictionary
		/// </summary>
		public Client(System.Net.IPEndPoint oIPEndPoint)
		{
			Init(oIPEndPoint, true);
		}

		public Client(System.Net.IPEndPoint oIPEndPoint, bool bWait)
		{
			Init(oIPEndPoint, bWait);
		}

		private void Init(System.Net.IPEndPoint oIPEndPoint, bool bWait)
		{
			_oIPEndPoint = oIPEndPoint;
			_oConnector = new Connector(oIPEndPoint);
			_oConnectorPool = new List<Connector>();

			// With bWait the constructor blocks, polling the server state until it is 1 or more; a
			// connection error that Open does not retry leaves the constructor as an exception.
			if (bWait)
			{
				int iTry = 1;
				while (true)
				{
					if (GetServerState() >= 1)
					{
						break;
					}

					// The back-off is 1000<<iTry ms for tries 1 to 4 (2, 4, 8 and 16 s), then 15 s
					// per poll, with no limit on the number of tries.
					System.Threading.Thread.Sleep(iTry < 5 ? (1000 << iTry) : 15000);
					iTry++;
				}
			}
		}

		/// <summary>
		/// Writes a key match configuration in the order the server reads it: Int32 table, Int32
		/// column, Double quality, Int32 char mode, Int32 key bound start and stop, Boolean sort
		/// flag, Int32 string mode, then the Int32 length of Buf() and its bytes.
		/// </summary>
		private static void SendMatchCfg(BinaryWriter oBinaryWriter, Wrap.DbKeyMatchCfg oDbKeyMatchCfg)
		{
			object oFreeText = oDbKeyMatchCfg.FreeText();

			// When free text is set, its dump goes into the configuration through InitBlob before
			// any field is written.
			if (oFreeText != null)
			{
				// need to serialize specific derived type, to access specialized methods
				FreeText oFuzzyText = oFreeText as FreeText;
				oDbKeyMatchCfg.InitBlob((oFuzzyText).DumpFuzzyText());
			}

			oBinaryWriter.Write((int)oDbKeyMatchCfg.Table());
			oBinaryWriter.Write((int)oDbKeyMatchCfg.Column());
			oBinaryWriter.Write((double)oDbKeyMatchCfg.MatchQuality());
			oBinaryWriter.Write((int)oDbKeyMatchCfg.CharMode());
			oBinaryWriter.Write((int)oDbKeyMatchCfg.KeyBoundStart());
			oBinaryWriter.Write((int)oDbKeyMatchCfg.KeyBoundStop());
			oBinaryWriter.Write((bool)oDbKeyMatchCfg.SortByQuality());
			oBinaryWriter.Write((int)oDbKeyMatchCfg.StringMode());
			oBinaryWriter.Write((int)oDbKeyMatchCfg.Buf().Length);
			oBinaryWriter.Write(oDbKeyMatchCfg.Buf(), 0, oDbKeyMatchCfg.Buf().Length);
		}


		/// <summary>
		/// Sends EShutdown twice, each time on a fresh connection, and reads no reply. Every
		/// exception is swallowed, so a second connection that fails quietly ends the call.
		/// </summary>
		public void KillServer()
		{
			try
			{
				using (_oConnector.Open())
				{
					QueryVoid(ECommand.EShutdown); // ignore returned result
					_oConnector.Disconnect();
				}

				System.Threading.Thread.Sleep(1000); // wait to make sure socket is closed

				// connect without waiting to notify that server has exited
				using (_oConnector.Open(true))
				{
					QueryVoid(ECommand.EShutdown);
					_oConnector.Disconnect();
				}
			}
			catch
			{
			}
		}

		/// <summary>
		/// Init treats a state of 1 or more as ready.
		/// </summary>
		public int GetServerState()
		{
			using (_oConnector.Open())
			{
				return QueryInt(ECommand.EState);
			}
		}

		// test the network speed and latency
		public double SpeedTest(long iCnt)
		{
			// Sends ESpeedTest without reading a reply, then makes iCnt round trips of EDummy,
			// each expecting EOk and the Int32 0x12345678; ESigBreak ends the test. The timing
			// covers the loop and the break write, and an iCnt of 0 or less skips the loop.
			using (_oConnector.Open())
			{
				QueryVoid(ECommand.ESpeedTest);

				System.DateTime oBegin = System.DateTime.Now;

				for (Int64 i = 0; i < iCnt; i++)
				{
					Writer.Write((short)ECommand.EDummy);
					CheckErrorCode(Reader);

					if (Reader.ReadInt32() != 0x12345678)
					{
						throw new CatException("invalid value: 0x12345678 expected");
					}
				}

				Writer.Write((short)ECommand.ESigBreak);

				return Wrap.Util.MillisecSince(oBegin);
			}
		}

		public long DataVersion()
		{
			using (_oConnector.Open())
			{
				return QueryLong(ECommand.EDataVersion);
			}
		}

		public int SoftwareVersion()
		{
			using (_oConnector.Open())
			{
				return QueryInt(ECommand.ESoftwareVersion);
			}
		}

		public string CompileTime()
		{
			using (_oConnector.Open())
			{
				return QueryString(ECommand.ECompileTime);
			}
		}

		public string[] Tables()
		{
			using (_oConnector.Open())
			{
				return QueryStringArr(ECommand.ETables);
			}
		}

		public long RowCount(int iTab)
		{
			using (_oConnector.Open())
			{
				return QueryLong(ECommand.ERowCount, iTab);
			}
		}

		public long TabDataVersion(int iTab)
		{
			using (_oConnector.Open())
			{
				return QueryLong(ECommand.ETabDataVersion, iTab);
			}
		}

		public int TabSoftwareVersion(int iTab)
		{
			using (_oConnector.Open())
			{
				return QueryInt(ECommand.ETabSoftwareVersion, iTab);
			}
		}

		public string TabCompileTime(int iTab)
		{
			using (_oConnector.Open())
			{
				return QueryString(ECommand.ETabCompileTime, iTab);
			}
		}

		public string TabSrcTime(int iTab)
		{
			using (_oConnector.Open())
			{
				return QueryString(ECommand.ETabSrcTime, iTab);
			}
		}

		public string[] Columns(int iTab)
		{
			using (_oConnector.Open())
			{
				return QueryStringArr(ECommand.EColCount, iTab);
			}
		}

		public Int64 Key(int iTab, int iCol, Int64 iRow, out string sValue)
		{
			using (_oConnector.Open())
			{
				// QueryVoid writes only the header; the table, column and row follow it. The reply
				// is a status byte, the Int64 key and the string returned through sValue.
				QueryVoid(ECommand.EKey);

				Writer.Write((int)iTab);
				Writer.Write((int)iCol);
				Writer.Write((long)iRow);

				CheckErrorCode(Reader);
				Int64 iKey = Reader.ReadInt64();
				sValue = Reader.ReadString();

				return iKey;
			}
		}

		public long KeyCount(int iTab, int iCol)
		{
			using (_oConnector.Open())
			{
				return QueryLong(ECommand.EKeyCount, iTab, iCol);
			}
		}

		public string KeyValue(int iTab, int iCol, long iKey)
		{
			using (_oConnector.Open())
			{
				return QueryString(ECommand.EKeyValue, iTab, iCol, iKey);
			}
		}

		#endregion Client Public Interface

		#region Client Query Interface

		// admits only what a server's exception reply holds: exceptions and their Data dictionary
		private sealed class ExceptionBinder : System.Runtime.Serialization.SerializationBinder
		{
			/// <summary>
			/// Resolves the named type and admits it only if it derives from Exception or is the
			/// internal list dictionary behind Exception.Data; any other type, or a name that does
			/// not resolve, makes deserialization throw.
			/// </summary>
			public override Type BindToType(string sAssemblyName, string sTypeName)
			{
				Type oType = Type.GetType(sTypeName + ", " + sAssemblyName);

				if (oType != null && (typeof(Exception).IsAssignableFrom(oType) || oType.FullName.StartsWith("System.Collections.ListDictionaryInternal")))
				{
					return oType;
				}

				throw new System.Runtime.Serialization.SerializationException("type not allowed in a server exception: " + sTypeName);
			}
		}

		/// <summary>
		/// Reads the status byte that starts every reply. On EOk it returns with the stream
		/// positioned on the payload. EMsg reads a string and throws. ECatException and EException
		/// deserialize an exception from the underlying stream and throw it as the inner exception.
		/// Any other byte throws a CatException carrying a VerificationException's HRESULT.
		/// </summary>
		private static void CheckErrorCode(BinaryReader oBinaryReader)
		{
			int iErrorCode = (int)oBinaryReader.ReadByte();
			EErrorCode iValid;

			try
			{
				iValid = (EErrorCode)iErrorCode;
			}
			catch
			{
				string sMsg = string.Format("undefined EErrorCode {0}", iErrorCode);
				Exception e = new System.Security.VerificationException();
				int iHRESULT = Marshal.GetHRForException(e);
				throw new CatException(sMsg, iHRESULT);
			}

			switch (iValid)
			{
				case EErrorCode.EOk:
					return;
				case EErrorCode.EMsg:
					string sMsg = oBinaryReader.ReadString();
					throw new CatException("Exception on server:" + sMsg);
				case EErrorCode.ECatException:
					BinaryFormatter oCatFormatter = new BinaryFormatter();
					oCatFormatter.Binder = new ExceptionBinder();
					CatException oCatException = oCatFormatter.Deserialize(oBinaryReader.BaseStream) as CatException;
					throw new CatException("CatException on server:", oCatException);
				case EErrorCode.EException:
					BinaryFormatter oExFormatter = new BinaryFormatter();
					oExFormatter.Binder = new ExceptionBinder();
					Exception oServerException = oExFormatter.Deserialize(oBinaryReader.BaseStream) as Exception;
					throw new CatException("Unexpected exception on server:", oServerException);
				default:
					string sDesc;

					try
					{
						sDesc = string.Format("invalid EErrorCode {0}", iValid);
					}
					catch
					{
						sDesc = string.Format("undefined EErrorCode {0}", iErrorCode);
					}

					Exception oEx = new System.Security.VerificationException();
					int iRes = Marshal.GetHRForException(oEx);
					throw new CatException(sDesc, iRes);
			}
		}

		/*
		 * Query Interface Needed by Lexicon
		 */
		private void QueryVoid(ECommand iCommand)
		{
			// Writes only the command header and reads nothing; the caller writes any arguments
			// and reads the reply, or ignores it as KillServer does.
			Command(iCommand);
		}

		/// <summary>
		/// Each Query helper writes the header, then its arguments in order, then reads a status
		/// byte and the value, all on the main connector, which the caller must already have
		/// opened.
		/// </summary>
		private int QueryInt(ECommand iCommand)
		{
			Command(iCommand);
			CheckErrorCode(Reader);
			return Reader.ReadInt32();
		}

		private int QueryInt(ECommand iCommand, int x)
		{
			Command(iCommand);
			Writer.Write(x);
			CheckErrorCode(Reader);
			return Reader.ReadInt32();
		}

		private long QueryLong(ECommand iCommand)
		{
			Command(iCommand);
			CheckErrorCode(Reader);
			return Reader.ReadInt64();
		}

		private long QueryLong(ECommand iCommand, int x)
		{
			Command(iCommand);
			Writer.Write(x);
			CheckErrorCode(Reader);
			return Reader.ReadInt64();
		}

		private long QueryLong(ECommand iCommand, int x, int y)
		{
			Command(iCommand);
			Writer.Write(x);
			Writer.Write(y);
			CheckErrorCode(Reader);
			return Reader.ReadInt64();
		}

		private string QueryString(ECommand iCommand)
		{
			Command(iCommand);
			CheckErrorCode(Reader);
			return Reader.ReadString();
		}

		private string QueryString(ECommand iCommand, int x)
		{
			Command(iCommand);
			Writer.Write(x);
			CheckErrorCode(Reader);
			return Reader.ReadString();
		}

		private string QueryString(ECommand iCommand, int x, int y, long z)
		{
			Command(iCommand);
			Writer.Write(x);
			Writer.Write(y);
			Writer.Write(z);
			CheckErrorCode(Reader);
			return Reader.ReadString();
		}

		private string[] QueryStringArr(ECommand iCommand)
		{
			Command(iCommand);
			CheckErrorCode(Reader);
			// A count of 0 gives an empty array; a negative count makes the allocation throw an
			// OverflowException.
			int iSize = Reader.ReadInt32();
			string[] sStrings = new string[iSize];

			for (int i = 0; i < iSize; i++)
			{
				sStrings[i] = Reader.ReadString();
			}

			return sStrings;
		}

		private string[] QueryStringArr(ECommand iCommand, int x)
		{
			Command(iCommand);
			Writer.Write(x);
			CheckErrorCode(Reader);
			int iSize = Reader.ReadInt32();
			string[] sStrings = new string[iSize];

			for (int i = 0; i < iSize; i++)
			{
				sStrings[i] = Reader.ReadString();
			}

			return sStrings;
		}

		#endregion Query Interface Needed by Lexicon

		/// <summary>
		/// First disposes and removes each pooled connector whose socket is null, then returns the
		/// first remaining one that is not in use, or adds a new one. With A busy, B disconnected
		/// and C idle, B is removed and C returned. The result is marked in use only when the
		/// caller opens it.
		/// </summary>
		internal Client.Connector GetPoolConnector()
		{
			int i = 0;

			while (i < _oConnectorPool.Count)
			{
				if (_oConnectorPool[i].Connected)
				{
					i++;
				}
				else // remove connector with null socket
				{
					_oConnectorPool[i].Dispose();
					_oConnectorPool.RemoveAt(i);
				}
			}

			for (i = 0; i < _oConnectorPool.Count; i++)
			{
				if (!_oConnectorPool[i].InUse)
				{
					return _oConnectorPool[i];
				}
			}

			Connector oNewConnector = new Connector(_oIPEndPoint);
			_oConnectorPool.Add(oNewConnector);

			return oNewConnector;
		}

		/// <summary>
		/// These use the main connector, never a pooled one, so the Query helpers always talk over
		/// _oConnector.
		/// </summary>
		internal BinaryWriter Writer { get { return _oConnector.Writer; } }
		internal BinaryReader Reader { get { return _oConnector.Reader; } }
		internal System.Net.IPEndPoint IPEndPoint { get { return _oIPEndPoint; } }

		private void Command(ECommand iCommand)
		{
			_oConnector.Command(iCommand);
		}

		/// <summary>
		/// Disposes every pooled connector, then the main one; each Connector.Dispose stops its
		/// close thread and disconnects, sending ESigClose if connected.
		/// </summary>
		public void Dispose()
		{
			if (_oConnectorPool == null) { return; }

			for (int i = 0; i < _oConnectorPool.Count; i++)
			{
				if (_oConnectorPool[i] != null)
				{
					_oConnectorPool[i].Dispose();
				}
			}

			if (_oConnector == null) { return; }

			_oConnector.Dispose();
		}

	}
}
