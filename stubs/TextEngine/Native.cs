// Stand-in for the native text engine (TextEngine) behind the mixed-mode CAT assembly (030_CAT): the native struct
// types the wrapper points at, and a heap that maps each native block to the managed object that does the work.
using System;
using System.Runtime.InteropServices;

namespace TextEngine
{
	/// <summary>A native block holding a handle to the managed object behind it.</summary>
	public static unsafe class Heap
	{
		public static IntPtr New(object target)
		{
			IntPtr* p = (IntPtr*)Marshal.AllocHGlobal(IntPtr.Size);
			*p = GCHandle.ToIntPtr(GCHandle.Alloc(target));
			return (IntPtr)p;
		}
		public static object Get(void* p)
		{
			return p == null ? null : GCHandle.FromIntPtr(*(IntPtr*)p).Target;
		}
		public static void Delete(IntPtr p)
		{
			if (p == IntPtr.Zero) return;
			GCHandle.FromIntPtr(*(IntPtr*)p).Free();
			Marshal.FreeHGlobal(p);
		}
	}

	/// <summary>A rectangle: left, top, right, bottom.</summary>
	public struct Box { public int X0, Y0, X1, Y1; }
	/// <summary>A text; its UTF-16 form is a zero-ended char block.</summary>
	public struct Str { private IntPtr _h; public struct Utf16 { private IntPtr _h; } }
	public struct TextBuffer { private IntPtr _h; }
	public struct Data { private IntPtr _h; }
	public struct Pages { private IntPtr _h; }
	public struct BitArr_It { private IntPtr _h; }
	public struct RunLen_It { private IntPtr _h; }
	public struct PageState { private IntPtr _h; }
	public struct DvState { private IntPtr _h; }
	public struct Rexp0 { private IntPtr _h; }
	public struct Rexp0_MatchDetails { private IntPtr _h; }
	public struct Rexp0_It { private IntPtr _h; }
	public static class Fuz { public struct Txt { private IntPtr _h; } }
	public static class Database
	{
		public struct Base { private IntPtr _h; }
		public struct KeyMatchItNew { private IntPtr _h; }
		public struct TabMatch { private IntPtr _h; }
	}
}

/// <summary>A free text block of the engine.</summary>
public struct Ftxt { private IntPtr _h; }

namespace TextEngine
{
	using System.Collections.Generic;
	using System.IO;
	using System.Xml.Linq;

	/// <summary>The engine's data tree (TextEngine::Data): named nodes with a typed text value and attributes, and a cursor.</summary>
	public sealed class DataCursor
	{
		public XElement Root = new XElement("Data");
		public XElement Cur;
		public DataCursor() { Cur = Root; }

		/// <summary>Moves to the iIdx-th child named sName; false (cursor unmoved) when there is none.</summary>
		public bool SetToSucc(string sName, int iIdx)
		{
			int i = 0;
			foreach (XElement e in Cur.Elements(sName))
				if (i++ == iIdx) { Cur = e; return true; }
			return false;
		}
		public void SetToNewSucc(string sName) { XElement e = new XElement(sName); Cur.Add(e); Cur = e; }
		public bool SetToPred() { if (Cur.Parent == null) return false; Cur = Cur.Parent; return true; }
		public string GetVal() { return Cur.HasElements ? null : Cur.Value; }
		public void SetVal(string sType, string v) { Cur.SetAttributeValue("type", sType); Cur.Value = v ?? ""; }
		public void AddAttribute(string sName, string sVal) { Cur.SetAttributeValue(sName, sVal); }
		public string ToXml(bool bIndent) { return Root.ToString(bIndent ? SaveOptions.None : SaveOptions.DisableFormatting); }
		public void Load(XElement e) { Root = e; Cur = e; _ids.Clear(); }
		private readonly List<XElement> _ids = new List<XElement>();
		/// <summary>A number for a node, valid while the tree lives (see Node).</summary>
		public int Id(XElement e) { int i = _ids.IndexOf(e); if (i < 0) { _ids.Add(e); i = _ids.Count - 1; } return i; }
		public XElement Node(int i) { return _ids[i]; }
	}

	/// <summary>The engine's recognised pages (TextEngine::Pages): the text of each page (the plain form), or pages with their recognitions (see Text.cs).</summary>
	public sealed partial class PagesModel
	{
		public List<string> Texts = new List<string>();
		public void Dump(Stream s)
		{
			BinaryWriter w = new BinaryWriter(s);
			w.Write(Texts.Count);
			foreach (string t in Texts) w.Write(t);
			w.Flush();
		}
		public void Load(Stream s) { Read(s); }
	}

	/// <summary>A free text (TextEngine::Ftxt): its data and id (the text itself, see Text.cs).</summary>
	public sealed partial class FtxtModel
	{
		public static string Reject = "~";
		public int Id;
		public object Data;
	}

	/// <summary>An engine string.</summary>
	public sealed class StrModel { public string Text = ""; }

	/// <summary>A list of matches (begin, end per group) as the engine's iterators and match arrays hold them.</summary>
	public sealed class MatchList
	{
		public List<int[]> Items = new List<int[]>();
		public int Pos;
		/// <summary>Result objects of the items (matches of a regular expression).</summary>
		public List<object> Infos = new List<object>();
	}
}
