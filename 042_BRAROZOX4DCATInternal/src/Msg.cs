using System;
using System.Runtime.InteropServices;

namespace BRAROZO.X4D.CAT.Internal
{
	/// <summary>Simplified messaging alternative to Trace-oriented output</summary>
	public class Msg
	{
		/// <summary>
		/// Goes to kernel32, so Log works only on Windows; Log swallows any failure of the call.
		/// </summary>
		[DllImport("kernel32.dll", EntryPoint = "OutputDebugString")]
		private	static extern void OutputDebugString(string sTxt);

		public delegate void OutputFct(string sTxt);

		public static string Line(string sTxt)
		{
			if (sTxt == null)
				return null;
			// An already terminated text is returned unchanged, so repeated calls never add a
			// second newline.
			if (sTxt.EndsWith(Environment.NewLine))
				return sTxt;
			return sTxt + Environment.NewLine;
		}

		public static string Fmt(string sModule, string sSrc, string sMsg)
		{
			string s = sModule;
			// Separators are added only between non-empty parts: ("A", "B", "x") gives "A.B: x",
			// while (null, null, "x") gives just "x".
			if (s == null)
				s = "";
			if (!string.IsNullOrEmpty(sSrc))
			{
				if (!string.IsNullOrEmpty(s))
					s = s + ".";
				s = s + sSrc;
			}
			
			if (!string.IsNullOrEmpty(sMsg))
			{
				if (!string.IsNullOrEmpty(s))
					s = s + ": ";
				s = s + sMsg;
			}

			return Msg.Line(s);
		}

		public static void Prt(string sTxt)
		{
			if (sTxt == null)
				return;

			Console.WriteLine(sTxt);
		}

		public static void Log(string sTxt)
		{
			if (sTxt == null)
				return;

			// log in Windows kernel debug monitor
			try { OutputDebugString(Msg.Line(sTxt)); } catch { }
		}

		/// <summary>
		/// Empty on purpose, so Trace output reaches only the debug monitor through Log;
		/// TraceDbg(module, src, msg) also ends here.
		/// </summary>
		public static void TraceDbg(string sTxt)
		{
		}

		public static void TraceDbg(string sModule, string sSrc, string sMsg)
		{
			Msg.TraceDbg(Msg.Fmt(sModule, sSrc, sMsg));
		}

		public static void Trace(string sTxt)
		{
			// Adds the newline once, before both outputs; Log's own Msg.Line then leaves the text
			// unchanged. A null sTxt stays null and both outputs ignore it.
			sTxt = Msg.Line(sTxt);
			Msg.Log(sTxt);
			Msg.TraceDbg(sTxt);
		}

		public static void Trace(string sFormat, object o0)	{ Msg.Trace(string.Format(sFormat, o0)); }
		public static void Trace(string sFormat, object o0, object o1) { Msg.Trace(string.Format(sFormat, o0, o1)); }
		public static void Trace(string sFormat, object o0, object o1, object o2) { Msg.Trace(string.Format(sFormat, o0, o1, o2)); }
		public static void Trace(string sFormat, object o0, object o1, object o2, object o3) { Msg.Trace(string.Format(sFormat, o0, o1, o2, o3)); }

		public static void Trace(string sSrc, Exception e)
		{
			// Msg.Line ends "got exception" with a newline, so the exception message starts on its
			// own line below "sSrc: got exception". A null e throws NullReferenceException here.
			Trace("{0}: {1}", sSrc, Msg.Line("got exception") + e.Message);
		}

		public static void Assert(bool bTest, string sInfo, string sMethod)
		{
			if (bTest)
				return;

			// if failed, create exception
			string sEx = "assertion failure";
			
			if (!string.IsNullOrEmpty(sInfo))
				sEx += ": " + sInfo;

			if (!string.IsNullOrEmpty(sMethod))
				sEx += " in " + sMethod;

			throw new ApplicationException(sEx);
		}

		public static void Assert(bool bTest, string sInfo)
		{
			Msg.Assert(bTest, sInfo, null);
		}

		public static void Assert(bool bTest)
		{
			Msg.Assert(bTest, null);
		}

		/// <summary>Starts message with common namespace prefix plus object and method names, sub-namespace is optional.</summary>
		public static string Fct(string sObject, string sMethod, string sSubSpaceName)
		{
			// Only both names being null gives an empty result; empty strings still return the
			// bare prefix "BRAROZO.X4D.CAT".
			if (sObject == null && sMethod == null)
				return "";
			string s = "BRAROZO.X4D.CAT";
			if (!string.IsNullOrEmpty(sSubSpaceName))
				s = s + "." + sSubSpaceName;
			if (!string.IsNullOrEmpty(sObject))
				s = s + "." + sObject;
			if (!string.IsNullOrEmpty(sMethod))
				s = s + "." + sMethod;
			return s;
		}

		/// <summary>Starts message with common namespace prefix plus method name, sub-namespace is optional.</summary>
		public static string Fct(string sMethod, string sSubSpaceName)
		{
			return Msg.Fct(null, sMethod, sSubSpaceName);
		}

		/// <summary>Starts message with common namespace prefix plus method name.</summary>
		public static string Fct(string sMethod)
		{
			return Msg.Fct(null, sMethod, null);
		}

		public static string ExTxt(string sMethod, string sSubNameSpace, string sMsg)
		{
			// Without a method name there is no prefix or "failed" text: the message passes
			// through as is, and null becomes "".
			if (string.IsNullOrEmpty(sMethod))
			{
				if (sMsg != null)
					return sMsg;
				return "";
			}
			// Example: ("Run", "Sets", "bad key") gives "BRAROZO.X4D.CAT.Sets.Run failed. Reason:
			// bad key".
			string sTxt = Fct(sMethod, sSubNameSpace) + " failed";
			if (!string.IsNullOrEmpty(sMsg))
				sTxt += ". Reason: " + sMsg;
			return sTxt;
		}

		/// <summary>The message alone (no method to name), as Exception(string) words it.</summary>
		public static string ExTxt(string sMsg)
		{
			return Msg.ExTxt(null, null, sMsg);
		}

		/// <summary>Returns an exception with enriched message</summary>
		public static ApplicationException Exception(string sMethod, string sSubNameSpace, string sMsg)
		{
			return new ApplicationException(Msg.ExTxt(sMethod, sSubNameSpace, sMsg));
		}

		/// <summary>Returns an ApplicationException with enriched message</summary>
		public static ApplicationException Exception(string sMethod, string sMsg)
		{
			return new ApplicationException(Msg.ExTxt(sMethod, null, sMsg));
		}

		public static ApplicationException Exception(string sMsg)
		{
			return new ApplicationException(Msg.ExTxt(null, null, sMsg));
		}
	}
}
