// Stand-in for the native functions of the text engine that the managed half of the CAT wrapper (030_CAT) calls (named
// by what they do), plus the engine's memory and version queries.
using System;
using System.IO;
using System.Runtime.InteropServices;
using TextEngine;

public static unsafe class Module1
{
	/// <summary>Whether engine output also goes to the debugger (OutputDebugString).</summary>
	public static bool OutputToDebugger = true;

	public static void SetOutputDebugString(uint bOutputDebugString) { OutputToDebugger = bOutputDebugString != 0; }

	/// <summary>Installed physical memory in bytes (from /proc/meminfo, else the run time's view).</summary>
	public static long TotalRam()
	{
		if (File.Exists("/proc/meminfo"))
			foreach (string line in File.ReadAllLines("/proc/meminfo"))
				if (line.StartsWith("MemTotal:"))
					return long.Parse(line.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries)[1]) * 1024L;
		return (long)new Microsoft.VisualBasic.Devices.ComputerInfo().TotalPhysicalMemory;
	}

	/// <summary>Bytes the engine's heap holds; the stand-in's objects live on the managed heap.</summary>
	public static long CatHeapSize() { return GC.GetTotalMemory(false); }

	private static Version V { get { return typeof(Module1).Assembly.GetName().Version; } }
	public static uint VersionMajor() { return (uint)V.Major; }
	public static uint VersionMinor() { return (uint)V.Minor; }
	public static uint VersionRevision() { return (uint)V.Revision; }
	public static uint VersionBuild() { return (uint)V.Build; }

	public static void SetBox(Box* o, int x0, int y0, int x1, int y1) { o->X0 = x0; o->Y0 = y0; o->X1 = x1; o->Y1 = y1; }
	public static int BoxX0(Box* o) { return o->X0; }
	public static int BoxY0(Box* o) { return o->Y0; }
	public static int BoxX1(Box* o) { return o->X1; }
	public static int BoxY1(Box* o) { return o->Y1; }

	/// <summary>Narrows a size to 32 bits.</summary>
	public static uint NarrowSize(ulong u) { return checked((uint)u); }

	/// <summary>Byte size of a text buffer.</summary>
	public static uint TextBufferSize(TextBuffer* p) { return (uint)((byte[])Heap.Get(p)).Length; }

	/// <summary>Resizes a text buffer in place, new bytes set to the fill value.</summary>
	public static void ResizeTextBuffer(TextBuffer* p, uint uSize, uint uFill)
	{
		IntPtr* slot = (IntPtr*)p;
		byte[] old = (byte[])Heap.Get(p);
		byte[] buf = new byte[uSize];
		Array.Copy(old, buf, Math.Min(old.Length, buf.Length));
		for (int i = old.Length; i < buf.Length; i++) buf[i] = (byte)uFill;
		GCHandle h = GCHandle.FromIntPtr(*slot); h.Target = buf;
	}

	/// <summary>The chars of a UTF-16 text block.</summary>
	public static char* Utf16Chars(Str.Utf16* p) { return (char*)p; }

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
