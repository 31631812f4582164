/*
 * Keeps each cat.DataTree on cat.Heap behind a cat.Data pointer for Node, and releases handles,
 * memory and exception slots through raw pointers.
 */
using System;
using System.Runtime.InteropServices;

/// <summary>The native entry points the wrapper classes call, handed on to the engine (stubs/CatEngine).</summary>
internal static unsafe class NativeMethods
{
	internal static cat.Data* NewData(cat.DataTree tree) { return cat.Heap.New<cat.Data>(tree); }
	internal static cat.DataTree Tree(cat.Data* data) { return (cat.DataTree)cat.Heap.Get(data); }
	/// <summary>
	/// Frees the GCHandle held in the slot and zeroes it, so a second call finds IntPtr.Zero and
	/// does nothing.
	/// </summary>
	internal static void DestroyBase(cat.Data.Base** h) { if (*(IntPtr*)h != IntPtr.Zero) GCHandle.FromIntPtr(*(IntPtr*)h).Free(); *(IntPtr*)h = IntPtr.Zero; }
	internal static void delete(void* p, uint size) { Marshal.FreeHGlobal((IntPtr)p); }
	internal static void DestroyStr(cat.StrBase* s) { }
	internal static void __ExceptionPtrCopy(void* target, void* source) { *(IntPtr*)target = *(IntPtr*)source; }
	internal static void __ExceptionPtrDestroy(void* p) { *(IntPtr*)p = IntPtr.Zero; }
}
