/*
 * Converts loosely typed values that may arrive wrapped in single-element arrays into strings,
 * ints and arrays, and raises prefixed exceptions for missing or mistyped parameters. The Unpack
 * methods strip array wrapping first, then pass each element to Obj2Str or Obj2Int, and return
 * null on a failed conversion so callers can hand the result to CheckPar. Messages go either
 * through Trace or straight to the debugger output.
 */
using System;
using System.Diagnostics;
using System.Runtime.InteropServices;

namespace Zendelor.DCat2
{
	internal static class Aux
	{

		#region constants

		/// <summary>
		/// csLib prefixes exception texts and Trace messages, giving "Zendelor.DCat2::Method:
		/// text".
		/// </summary>
		const string csTitle = "Zendelor.DCat2";
		const string csLib = csTitle + "::";

		#endregion

		#region external functions

		[DllImport("kernel32.dll")]
		private static extern void OutputDebugString(string lpOutputString);

		#endregion

		#region conversion

		// unpack single element arrays back to object
		internal static object UnpackObj(object o) {
			// Wrappers are peeled recursively, so an object[] holding an object[] holding 5 yields
			// 5. An array with zero or several elements yields null, as does any array that is not
			// an object[], such as int[].
			if (o == null) return null;
			if (o.GetType().IsArray) {
				object[] oArr = o as object[];
				if (oArr == null) return null;
				if (oArr.Length != 1) return null;
				return UnpackObj(oArr[0]);
			}
			return o;
		}

		// convert object to string if possible
		internal static string Obj2Str(object o) {
			if (o == null) return null;
			// Only string and the six numeric types below convert, with float and double using the
			// current culture; anything else, such as long or bool, returns null.
			if (o is string) return o as string;
			if (o is int) return o.ToString();
			if (o is short) return o.ToString();
			if (o is uint) return o.ToString();
			if (o is ushort) return o.ToString();
			if (o is float) return o.ToString();
			if (o is double) return o.ToString();
			return null;
		}
		internal static string UnpackStr(object o) { return Obj2Str(UnpackObj(o)); }

		// convert object to int if possible
		internal static bool Obj2Int(object o, out int iRes) {
			iRes = 0;
			// Boxed integral types are checked first, and any other value is parsed only if it is
			// a string, so null or non-string input returns false with iRes 0.
			if (o as int? != null) {
				iRes = (int)o;
				return true;
			}
			if (o as uint? != null) {
				iRes = (int)(uint)o;
				return true;
			}
			if (o as short? != null) {
				// The mask keeps the low 16 bits, so a short of -1 yields 65535.
				iRes = (int)((short)o & 0x0000ffff);
				return true;
			}
			if (o as ushort? != null) {
				iRes = (int)(ushort)o;
				return true;
			}
			{
				if (int.TryParse(o as string, out iRes)) return true;
			}
			return false;
		}
		internal static int UnpackInt(object o) {
			o = UnpackObj(o);
			int i;
			if (Obj2Int(o, out i)) return i;
			// This line runs only after Obj2Int failed, so this unboxing throws rather than
			// returning a value.
			return (int)o;
		}

		// Unpack object to array of objects
		internal static object[] UnpackArr(object o) {
			// Null becomes an empty array and a non-array value a one-element array, so the result
			// is never null.
			if (o == null) return new object[0];
			if (o.GetType().IsArray) {
				{
					object[] oArr = o as object[];
					if (oArr != null) {
						// it was an object[]
						object[] aRes = new object[oArr.Length];
						for (int i = 0; i < oArr.Length; i++) {
							aRes[i] = UnpackObj(oArr[i]);
						}
						return aRes;
					}
				}
				{
					int[] intArr = o as int[];
					if (intArr != null) {
						// it was an int[]
						object[] aRes = new object[intArr.Length];
						for (int i = 0; i < intArr.Length; i++) {
							aRes[i] = UnpackObj(intArr[i]);
						}
						return aRes;
					}
				}
				{
					string[] strArr = o as string[];
					if (strArr != null) {
						// it was a string[]
						object[] aRes = new object[strArr.Length];
						for (int i = 0; i < strArr.Length; i++) {
							aRes[i] = UnpackObj(strArr[i]);
						}
						return aRes;
					}
				}
				// it was an empty array
				return new object[0];
			}
			// convert single element to array
			return new object[1] { o };
		}

		// unpack array of objects to strings
		internal static string[] UnpackStrArr(object o) {
			object[] aRes = UnpackArr(o);
			string[] aStr = new string[aRes.Length];
			for (int i = 0; i < aStr.Length; i++) {
				string s = Obj2Str(aRes[i]);
				// One unconvertible element makes the whole result null, not a partial array.
				if (s == null) return null;
				aStr[i] = s;
			}
			return aStr;
		}

		// convert object to int[] if possible
		internal static int[] UnpackIntArr(object o) {
			object[] aRes = UnpackArr(o);
			int[] aIdx = new int[aRes.Length];
			for (int i = 0; i < aIdx.Length; i++) {
				o = aRes[i];
				// Each slot is filled in place through out; on the first failure the partly filled
				// array is discarded.
				if (!Obj2Int(o, out aIdx[i])) return null;
			}
			return aIdx;
		}

		// convert Int to Alpha (4digit)
		internal static string I2A(int i) { return string.Format("{0,0:0000}", (uint)i); }

		#endregion

		#region tracing

		/// <summary>
		/// Uses Trace listeners with the csLib prefix, whereas the overload below writes raw text
		/// to the debugger and skips null.
		/// </summary>
		internal static void Msg(string sSource, string sMsg) { Trace.WriteLine( csLib + sSource + ": " + sMsg); }
		internal static void Msg(string sMsg) { if (sMsg != null) OutputDebugString(sMsg); }

		internal static void trace(string csSource)
		{
		}

		internal static void trace(string csSource, string message)
		{
		}

		private static void trace(string source, string format, params object[] args)
		{
		}

		internal static void traceException(string csSource, Exception exc)
		{
		}

		internal static void traceException(string csSource, Exception exc, string message)
		{
		}
		#endregion

		#region error handling

		// building exception
		internal static Exception buildException(string methodName, string message) {
			if (message == null) {
				message = "";
			}
			trace("buildException", "exception occurs in {0}", methodName);
			return new Exception(csLib + methodName + ": " + message);
		}

		// building or throwing exceptions
		internal static void throwException(string methodName, string message) {
			throw buildException(methodName, message);
		}

		// wrap an exception according to the COM rules
		private static Exception buildComException(string methodName, Exception ex) {
			trace("buildComException", "exception occurs in {0}", methodName);
			trace("buildComException", "exception message {0}", ex.Message);
			if (ex as COMException != null) {
				string tmp = ex.ToString();
				trace(methodName, "ERROR - exception occurs: {0}", tmp);
				return new COMException(methodName + ": " + tmp);
			} else {
				string tmp = ex.ToString();
				trace(methodName, "ERROR - exception occurs: {0}", tmp);
				return new COMException(methodName + ": " + tmp, ex);
			}
		}

		internal static void safeTrace(string source, string message) {
		}
		internal static void safeTraceException(string source, Exception e) {
			// Bypasses Trace and sends the full exception text, stack trace included, to the
			// debugger.
			OutputDebugString(csLib + " " + source + ": exception\r\n" + e.ToString() + Environment.NewLine);
		}

		internal static void EmptyTable(string sFct) { throwException(sFct, "empty table parameters not allowed"); }
		internal static void EmptyColumn(string sFct) { throwException(sFct, "empty column parameter not allowed"); }

		internal static void CheckTable(string sFct, string table) {
			if (table == null || table == "") EmptyTable(sFct);
		}

		internal static void CheckColumn(string sFct, string column) {
			if (column == null || column == "") EmptyColumn(sFct);
		}

		internal static void ToFewParameters(string sFct, string sOption) {
			if (sOption == null) throwException(sFct, "to few parameters");
			// throwException always throws, so this line runs only when sOption is not null.
			throwException(sFct, "to few parameters for option " + sOption);
		}

		internal static void CheckPar(string sFct, string sPar, object o) {
			// Only null is rejected, which matches what UnpackStr, UnpackStrArr and UnpackIntArr
			// return on a failed conversion.
			if (o == null) throwException(sFct, "type mismatch in parameter " + sPar);
		}

		#endregion

    }
}
