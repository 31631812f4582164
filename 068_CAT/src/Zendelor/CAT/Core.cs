/*
 * Holds the shared pieces of the CAT wrappers: a disposal base class, the exception type, and
 * message output routed by cat.Engine.ToConsole. It also holds FreeText, which keeps its text on
 * the engine heap and turns engine match spans into MatchDetail records.
 */
using System;
using System.Runtime.Serialization;

namespace Zendelor.CAT
{
	/// <summary>Base of the classes that own engine objects: Dispose releases them once.</summary>
	public abstract class SealedDisposer : IDisposable
	{
		private bool _bDisposed;
		protected bool Constructed = true;

		protected virtual void DeleteObjects() { }
		protected virtual void DisposeObjects() { }

		/// <summary>
		/// Repeat calls return at once. DisposeObjects runs before DeleteObjects, so derived
		/// classes can drop managed parts before their engine objects are deleted.
		/// </summary>
		public void Dispose()
		{
			if (_bDisposed) return;
			_bDisposed = true;
			DisposeObjects();
			DeleteObjects();
			GC.SuppressFinalize(this);
		}

		protected void CheckDisposed(string sMethod)
		{
			if (_bDisposed) throw new ObjectDisposedException(sMethod);
		}
	}

	[Serializable]
	public class CatException : Exception
	{
		public CatException(string sMsg) : base(sMsg) { }
		public CatException(string sMsg, Exception oInner) : base(sMsg, oInner) { }
		public CatException(string sMsg, int iHResult) : base(sMsg) { HResult = iHResult; }
		protected CatException(SerializationInfo info, StreamingContext context) : base(info, context) { }
	}

	public static class Msg
	{
		public static void WriteLine(string sFormat, params object[] args)
		{
			string s = string.Format(sFormat, args);
			if (cat.Engine.ToConsole) Console.WriteLine(s); else System.Diagnostics.Debug.WriteLine(s);
		}
	}

	/// <summary>Where a value was found in a free text.</summary>
	public class MatchDetail
	{
		public struct TextSegment { public int Begin, End; }
		public double Error;
		public string Value;
		public TextSegment[] TextSegmentArr;
	}

	public enum EFeature { }

	public sealed unsafe partial class FreeText
	{
		public FreeText(string sText)
		{
			// A null text is stored as an empty string, so Text and ToString see an empty text
			// rather than null.
			_pFreeText = cat.Heap.New<cat.Jalnevo.FreeTxt>(sText ?? "");
		}

		public string Text { get { return (string)cat.Heap.Get(Ptr()); } }

		public override string ToString() { return Text; }

		public MatchDetail[] GetMatchDetails(Wrap.MatchInfo[] aoMatchInfo)
		{
			string s = Text;
			var res = new MatchDetail[aoMatchInfo.Length];
			for (int i = 0; i < res.Length; i++)
			{
				Wrap.MatchInfo mi = aoMatchInfo[i];
				// Beg and End are character offsets into Text, with End exclusive. With Text "find
				// the key", Beg 9 and End 12 give Value "key" and one segment [9, 12). Offsets
				// outside the text make Substring throw.
				res[i] = new MatchDetail { Error = mi.Err, Value = s.Substring(mi.Beg, mi.End - mi.Beg),
					TextSegmentArr = new[] { new MatchDetail.TextSegment { Begin = mi.Beg, End = mi.End } } };
			}
			return res;
		}

		public byte[] DumpFuzzyText() { return System.Text.Encoding.UTF8.GetBytes(Text); }
	}
}
