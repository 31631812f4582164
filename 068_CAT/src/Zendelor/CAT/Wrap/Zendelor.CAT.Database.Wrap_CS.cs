/*
 * Turns native strings into exceptions, debug output and managed text, and wraps a native
 * key-match iterator in a disposable object.
 */
using System;
using System.Diagnostics;
using System.Runtime.InteropServices;
using cat;

namespace Zendelor.CAT.Wrap
{
	public partial class Util
	{
		private unsafe static CatException CreateException(Str* sMsg, string sMethodName)
		{
			// The managed message is the method name, ": ", then the native text; "Open" with "bad
			// file" gives "Open: bad file".
			string newString = sMethodName + ": " + new string(Module1.StrToAnsi(sMsg));
			DebugString(Module1.StrToAnsiForDebug(sMsg));
			return new CatException(newString);
		}

		public static void SetMsgOutput([MarshalAs(UnmanagedType.U1)] bool bConsole)
		{
			// The flag is inverted: true for console output passes 0 to SetNoConsole.
			Module1.SetNoConsole(Convert.ToUInt32(!bConsole));
		}

		public unsafe static void DebugString(sbyte* sMessage)
		{
			Module1.OutputDebugStringA(sMessage);
		}

		public unsafe static void Trace(sbyte* sMessage)
		{
		}

		public unsafe static string CvtToString(Mem.Str* str)
		{
			return CvtToString(Module1.MemStrToStr(str));
		}

		public unsafe static string CvtToString(Str* str)
		{
			return CvtToString(Module1.StrToAnsi(str));
		}

		public static double MillisecSince(ValueType oStartTime)
		{
			// oStartTime must box a DateTime or the cast throws. The difference is taken from
			// local time DateTime.Now.
			TimeSpan timeSpan = DateTime.Now - (DateTime)oStartTime;
			return timeSpan.TotalMilliseconds;
		}
	}
}
namespace Zendelor.CAT.Wrap
{
	public sealed partial class DbKeyMatchIt : SealedDisposer
	{
		private unsafe Db.KeyMatchItOld* _pDbKeyMatchIt;

		protected sealed override unsafe void DeleteObjects()
		{
			Db.KeyMatchItOld* pDbKeyMatchIt = _pDbKeyMatchIt;
			if (pDbKeyMatchIt != null)
			{
				// Flag 1 also frees the storage; then the pointer is nulled so disposal runs once.
				Module1.DeleteKeyMatchIt(pDbKeyMatchIt, 1u);
			}
			_pDbKeyMatchIt = null;
		}

		internal unsafe Db.KeyMatchItOld* Ptr()
		{
			CheckDisposed("Zendelor.CAT.Wrap.DbKeyMatchIt.Ptr");
			Db.KeyMatchItOld* pDbKeyMatchIt = _pDbKeyMatchIt;
			return pDbKeyMatchIt;
		}
	}
}
