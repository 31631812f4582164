// Stand-in for the native CAT engine's object handles: each native type is a block of unmanaged memory that holds a
// handle to the managed object doing its work, so the wrapper's pointer fields stay as they are.
using System;
using System.Runtime.InteropServices;

namespace cat
{
	public static unsafe class Heap
	{
		public static T* New<T>(object target) where T : unmanaged
		{
			IntPtr* p = (IntPtr*)Marshal.AllocHGlobal(IntPtr.Size);
			*p = GCHandle.ToIntPtr(GCHandle.Alloc(target));
			return (T*)p;
		}
		public static object Get(void* p)
		{
			return p == null ? null : GCHandle.FromIntPtr(*(IntPtr*)p).Target;
		}
		public static void Delete(void* p)
		{
			if (p == null) return;
			GCHandle.FromIntPtr(*(IntPtr*)p).Free();
			Marshal.FreeHGlobal((IntPtr)p);
		}
	}

	/// <summary>An engine text (message) handle.</summary>
	public struct Str { private IntPtr _h; }
	/// <summary>A table-source descriptor list (the wrapper's DbDsc).</summary>
	public struct ci { private IntPtr _h; }

	public static class Mem { public struct Str { private IntPtr _h; } }
	public static class Jalnevo { public struct FreeTxt { private IntPtr _h; } }
	public static class Db
	{
		public struct Base { private IntPtr _h; }
		public struct RowMatchIt { private IntPtr _h; }
		public struct KeyMatchItOld { private IntPtr _h; }
	}
}
