// Stand-in for the native functions of the text engine that the managed half of the CAT wrapper (030_CAT) calls by
// their linker names, plus the engine's memory and version queries.
using System;
using System.IO;
using System.Runtime.InteropServices;
using TextEngine;

public static unsafe class Module1
{
	/// <summary>Whether engine output also goes to the debugger (OutputDebugString).</summary>
	public static bool OutputToDebugger = true;

	public static void avs(uint bOutputDebugString) { OutputToDebugger = bOutputDebugString != 0; }

	/// <summary>Installed physical memory in bytes (from /proc/meminfo, else the run time's view).</summary>
	public static long avg()
	{
		if (File.Exists("/proc/meminfo"))
			foreach (string line in File.ReadAllLines("/proc/meminfo"))
				if (line.StartsWith("MemTotal:"))
					return long.Parse(line.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries)[1]) * 1024L;
		return (long)new Microsoft.VisualBasic.Devices.ComputerInfo().TotalPhysicalMemory;
	}

	/// <summary>Bytes the engine's heap holds; the stand-in's objects live on the managed heap.</summary>
	public static long ave() { return GC.GetTotalMemory(false); }

	private static Version V { get { return typeof(Module1).Assembly.GetName().Version; } }
	public static uint agn() { return (uint)V.Major; }
	public static uint agm() { return (uint)V.Minor; }
	public static uint agl() { return (uint)V.Revision; }
	public static uint agk() { return (uint)V.Build; }

	public static void aak(Box* o, int x0, int y0, int x1, int y1) { o->X0 = x0; o->Y0 = y0; o->X1 = x1; o->Y1 = y1; }
	public static int aao(Box* o) { return o->X0; }
	public static int aan(Box* o) { return o->Y0; }
	public static int aam(Box* o) { return o->X1; }
	public static int aal(Box* o) { return o->Y1; }

	/// <summary>Narrows a size to 32 bits.</summary>
	public static uint aae(ulong u) { return checked((uint)u); }

	/// <summary>Byte size of a text buffer.</summary>
	public static uint aaj(TextBuffer* p) { return (uint)((byte[])Heap.Get(p)).Length; }

	/// <summary>Resizes a text buffer in place, new bytes set to the fill value.</summary>
	public static void aai(TextBuffer* p, uint uSize, uint uFill)
	{
		IntPtr* slot = (IntPtr*)p;
		byte[] old = (byte[])Heap.Get(p);
		byte[] buf = new byte[uSize];
		Array.Copy(old, buf, Math.Min(old.Length, buf.Length));
		for (int i = old.Length; i < buf.Length; i++) buf[i] = (byte)uFill;
		GCHandle h = GCHandle.FromIntPtr(*slot); h.Target = buf;
	}

	/// <summary>The chars of a UTF-16 text block.</summary>
	public static char* ava(Str.Utf16* p) { return (char*)p; }

	public static void OutputDebugStringW(char* s)
	{
		if (OutputToDebugger) System.Diagnostics.Debug.WriteLine(new string(s));
	}
}

/// <summary>Helper functions of the engine (page regions, text lengths).</summary>
public static unsafe class aux
{
	/// <summary>First page of a region: a start beyond the page count (or a negative one) is clamped to the count.</summary>
	public static uint FtxtRegion(uint uPageBeg, uint uPageCnt) { return Math.Min(uPageBeg, uPageCnt); }
	/// <summary>End (exclusive) of a region: 0 (no count given), an end beyond the page count or a negative one mean all pages.</summary>
	public static uint FtxtRegionEnd(uint uPageEnd, uint uPageCnt) { return uPageEnd == 0 ? uPageCnt : Math.Min(uPageEnd, uPageCnt); }
	/// <summary>The text an engine string holds.</summary>
	public static string StrText(Str* p) { return ((StrModel)Heap.Get(p)).Text; }
	public static uint StrLength(string s) { return (uint)s.Length; }
}
