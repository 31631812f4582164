using System;
using System.Runtime.InteropServices;

/// <summary>The native entry points the wrapper classes call, handed on to the engine (stubs/CatEngine).</summary>
internal partial class Module1
{
	internal unsafe static void* DeleteDbBase(cat.Db.Base* s, uint flags) { cat.Heap.Delete(s); return null; }
	internal unsafe static void* DeleteKeyMatchIt(cat.Db.KeyMatchItOld* s, uint flags) { cat.Heap.Delete(s); return null; }
	internal unsafe static void* rm(cat.Jalnevo.FreeTxt* s, uint flags) { cat.Heap.Delete(s); return null; }
	internal unsafe static void* qp(cat.Db.RowMatchIt* s, uint flags) { cat.Heap.Delete(s); return null; }
	internal unsafe static cat.Str* yf(cat.Mem.Str* s) { return (cat.Str*)s; }
	internal unsafe static sbyte* yh(cat.Str* s) { return (sbyte*)Marshal.StringToHGlobalAnsi((string)cat.Heap.Get(s)); }
	internal unsafe static sbyte* adp(cat.Str* s) { return yh(s); }
	internal static void ahd(uint bNoConsole) { cat.Engine.ToConsole = bNoConsole == 0; }
	internal unsafe static void OutputDebugStringA(sbyte* s) { System.Diagnostics.Debug.WriteLine(new string(s)); }
}
