/*
 * Native entry points mapped onto the managed engine heap. Each Delete* frees the object behind
 * its handle and returns null, ignoring flags, and the string helpers copy engine strings into
 * unmanaged ANSI memory.
 */
using System;
using System.Runtime.InteropServices;

/// <summary>The native entry points the wrapper classes call, handed on to the engine (stubs/CatEngine).</summary>
internal partial class Module1
{
	internal unsafe static void* DeleteDbBase(cat.Db.Base* s, uint flags) { cat.Heap.Delete(s); return null; }
	internal unsafe static void* DeleteKeyMatchIt(cat.Db.KeyMatchItOld* s, uint flags) { cat.Heap.Delete(s); return null; }
	internal unsafe static void* DeleteFreeTxt(cat.Jalnevo.FreeTxt* s, uint flags) { cat.Heap.Delete(s); return null; }
	internal unsafe static void* DeleteRowMatchIt(cat.Db.RowMatchIt* s, uint flags) { cat.Heap.Delete(s); return null; }
	internal unsafe static cat.Str* MemStrToStr(cat.Mem.Str* s) { return (cat.Str*)s; }
	/// <summary>
	/// Allocates with Marshal.StringToHGlobalAnsi; the caller owns the block and must release it
	/// with Marshal.FreeHGlobal.
	/// </summary>
	internal unsafe static sbyte* StrToAnsi(cat.Str* s) { return (sbyte*)Marshal.StringToHGlobalAnsi((string)cat.Heap.Get(s)); }
	internal unsafe static sbyte* StrToAnsiForDebug(cat.Str* s) { return StrToAnsi(s); }
	/// <summary>
	/// Nonzero turns console output off.
	/// </summary>
	internal static void SetNoConsole(uint bNoConsole) { cat.Engine.ToConsole = bNoConsole == 0; }
	internal unsafe static void OutputDebugStringA(sbyte* s) { System.Diagnostics.Debug.WriteLine(new string(s)); }
}
