/*
 * Tracks load and unload state for a native C++ module running inside the managed runtime, and
 * provides the copy and delete helpers for native structures that the wrappers call. Startup goes
 * through ConstructLanguageSupport, which gives the support block a GCHandle. Initialize then
 * counts the load in ic. OnDomainUnload or Cleanup undo that count, and mz runs once it reaches
 * zero. A lock object, reference-counted through iv, guards exit-list setup, and the two
 * _initatexit methods allocate 32-slot exit lists. The remaining methods work on raw structure
 * pointers at fixed byte offsets, each destroying or copying one native type.
 */
using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.ConstrainedExecution;
using System.Runtime.InteropServices;
using System.Threading;
using cat;

internal partial class Module1
{
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool HasDllMainReason()
	{
		int num;
		// uint.MaxValue marks "no reason recorded", so any other value, including 0, counts as
		// present.
		if (__native_dllmain_reason == uint.MaxValue)
		{
			num = 0;
		}
		else
		{
			num = 1;
		}
		return (byte)num != 0;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool IsProcessAttach()
	{
		// Reason 1 is the only value treated as attach; IsProcessDetach below treats 0 as detach.
		return (byte)((__native_dllmain_reason == 1) ? 1u : 0u) != 0;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool IsProcessDetach()
	{
		return (byte)((__native_dllmain_reason == 0) ? 1u : 0u) != 0;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool HasVcclritReason()
	{
		int num;
		if (__native_vcclrit_reason == uint.MaxValue)
		{
			num = 0;
		}
		else
		{
			num = 1;
		}
		return (byte)num != 0;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool IsOutsideAttachDetach()
	{
		// With no DllMain reason recorded the answer is true at once, and the same holds whenever
		// a vcclrit reason is present.
		if ((byte)((__native_dllmain_reason == uint.MaxValue) ? 0u : 1u) == 0)
		{
			return true;
		}
		if ((byte)((__native_vcclrit_reason == uint.MaxValue) ? 0u : 1u) != 0)
		{
			return true;
		}
		int num;
		// A DllMain reason of 2 reaches here and returns true, while 1 or 0 returns false, given
		// that no vcclrit reason is set.
		if ((byte)((__native_dllmain_reason == 1) ? 1u : 0u) == 0 && (byte)((__native_dllmain_reason == 0) ? 1u : 0u) == 0)
		{
			num = 1;
		}
		else
		{
			num = 0;
		}
		return (byte)num != 0;
	}

	internal unsafe static int NoOpCallback(void* cookie)
	{
		// The boxed constant is passed to KeepAlive and has no effect on the result: 0 is returned
		// for every cookie.
		GC.KeepAlive(int.MaxValue);
		return 0;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool NeedsInitialization()
	{
		int num;
		// Either clause alone is enough: me() with hz still false, or mf() with ib false and
		// startup state still Uninitialized.
		if ((me() && !hz) || (mf() && !ib && __native_startup_state == __enative_startup_state.Uninitialized))
		{
			num = 1;
		}
		else
		{
			num = 0;
		}
		return (byte)num != 0;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool GetInitFlag()
	{
		return ia;
	}

	internal static void ClearNativeInitialized()
	{
		hr = 0;
	}

	internal static void ClearUninitialized()
	{
		hh = 0;
	}

	internal static void ResetStartupFlag()
	{
		hm = false;
	}

	internal static void ResetFirstState()
	{
		hu = b.Progress.State.None;
	}

	internal static void ResetSecondState()
	{
		hp = b.Progress.State.None;
	}

	internal static void ResetThirdState()
	{
		hx = b.Progress.State.None;
	}

	internal static void ResetFourthState()
	{
		hk = b.Progress.State.None;
	}

	internal unsafe static void InitializeDefaultAppDomain(b.LanguageSupport* s)
	{
		// Storing the message first means that if mi throws, Initialize's handler can fetch this
		// text through GetHandleTarget to report which stage failed.
		SetHandleTarget((e*)s, "The C++ module failed to load while attempting to initialize the default appdomain.\n");
		mi();
	}

	[DebuggerStepThrough]
	internal unsafe static void RegisterUnloadEvents(b.LanguageSupport* s)
	{
		SetHandleTarget((e*)s, "The C++ module failed to load during registration for the unload events.\n");
		// OnDomainUnload is handed to tp here, so the unload path below depends on this
		// registration having run.
		tp(OnDomainUnload);
	}

	internal static void InvokeAppExitCallback()
	{
		_app_exit_callback();
	}

	internal unsafe static int NativeExitCleanup(void* cookie)
	{
		// The exit callback runs before any flag is cleared. _cexit and the reset to Uninitialized
		// run only if il was set. Afterwards hz and ib are false, so NeedsInitialization can
		// return true again.
		_exit_callback();
		hz = false;
		if (il)
		{
			_cexit();
			__native_startup_state = __enative_startup_state.Uninitialized;
			il = false;
		}
		ib = false;
		return 0;
	}

	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	[PrePrepareMethod]
	internal static void OnDomainUnload(object source, EventArgs arguments)
	{
		// The Exchange lets only the first caller that sees hh at 0 proceed, so the count is
		// dropped once per reset of hh by ClearUninitialized; nothing happens while hr is 0.
		if (hr != 0 && Interlocked.Exchange(ref hh, 1) == 0)
		{
			// The decrement result is captured before the exit callback runs. mz is then called
			// only by the caller that took ic to zero, after the callback has finished.
			bool num = Interlocked.Decrement(ref ic) == 0;
			_app_exit_callback();
			if (num)
			{
				mz();
			}
		}
	}

	[DebuggerStepThrough]
	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	internal unsafe static void Cleanup(b.LanguageSupport* s, Exception innerException)
	{
		try
		{
			// Undoes the increment made in Initialize; the exit callback always runs, and mz
			// follows only when this was the last count.
			bool num = Interlocked.Decrement(ref ic) == 0;
			InvokeAppExitCallback();
			if (num)
			{
				mz();
			}
		}
		catch (Exception ex)
		{
			// Any failure while cleaning up is passed to to together with the exception that
			// caused the cleanup; non-Exception throws arrive with null.
			to(innerException, ex);
		}
		catch
		{
			to(innerException, null);
		}
	}

	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	[DebuggerStepThrough]
	internal unsafe static void Initialize(b.LanguageSupport* s)
	{
		bool flag = false;
		// The increment sits in the finally of an empty constrained try so that it and flag = true
		// cannot be split by an asynchronous abort; flag then tells the handlers whether ic really
		// needs undoing.
		RuntimeHelpers.PrepareConstrainedRegions();
		try
		{
			SetHandleTarget((e*)s, "The C++ module failed to load.\n");
			RuntimeHelpers.PrepareConstrainedRegions();
			try
			{
			}
			finally
			{
				Interlocked.Increment(ref ic);
				flag = true;
			}
			mw(s);
		}
		catch (Exception ex)
		{
			if (flag)
			{
				Cleanup(s, ex);
			}
			// The handle target holds the last message set, so the reported text tells whether the
			// failure came before or after mw(s) started.
			tl(GetHandleTarget((e*)s), ex);
		}
		catch
		{
			if (flag)
			{
				Cleanup(s, null);
			}
			tl(GetHandleTarget((e*)s), (Exception)null);
		}
	}

	internal unsafe static b.LanguageSupport* ConstructLanguageSupport(b.LanguageSupport* s)
	{
		AllocHandle((e*)s);
		return s;
	}

	internal unsafe static void DestructLanguageSupport(b.LanguageSupport* s)
	{
		FreeHandle((e*)s);
	}

	[DebuggerStepThrough]
	internal unsafe static e* AllocHandle(e* s)
	{
		// The handle starts with a null target. Its value is written as a 32-bit int into the
		// first four bytes of s, and the other handle methods read it back from there, so this
		// must run before SetHandleTarget or GetHandleTarget.
		IntPtr intPtr = (IntPtr)GCHandle.Alloc(null);
		*(int*)s = (int)intPtr.ToPointer();
		return s;
	}

	[DebuggerStepThrough]
	internal unsafe static void FreeHandle(e* s)
	{
		IntPtr intPtr = new IntPtr(*(int*)s);
		GCHandle gCHandle = (GCHandle)intPtr;
		gCHandle.Free();
		*(int*)s = 0;
	}

	[DebuggerStepThrough]
	internal unsafe static e* SetHandleTarget(e* s, string sFileLine)
	{
		IntPtr intPtr = new IntPtr(*(int*)s);
		GCHandle gCHandle = (GCHandle)intPtr;
		gCHandle.Target = sFileLine;
		return s;
	}

	internal unsafe static string GetHandleTarget(e* s)
	{
		IntPtr intPtr = new IntPtr(*(int*)s);
		GCHandle gCHandle = (GCHandle)intPtr;
		return (string)gCHandle.Target;
	}

	[DebuggerStepThrough]
	internal unsafe static ValueType GetLockHandle()
	{
		// An iu of 0 means no handle is stored, and null is returned instead of a boxed GCHandle.
		if (iu != 0)
		{
			IntPtr value = new IntPtr(iu);
			return (ValueType)GCHandle.FromIntPtr(value);
		}
		return null;
	}

	[DebuggerStepThrough]
	internal unsafe static void SetLockObject(object value)
	{
		iu = 0;
		nl(value);
	}

	[DebuggerStepThrough]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool HasLockObject()
	{
		int num;
		if (nm() != null)
		{
			num = 1;
		}
		else
		{
			num = 0;
		}
		return (byte)num != 0;
	}

	[DebuggerStepThrough]
	internal unsafe static void AddLockRef()
	{
		// The first reference creates a fresh lock object and restarts the count, so iv goes 0 to
		// 1. A second call keeps the object and makes it 2.
		if (!HasLockObject())
		{
			object value = new object();
			iu = 0;
			nl(value);
			iv = 0;
		}
		iv++;
	}

	[DebuggerStepThrough]
	internal static void ReleaseLockRef()
	{
		iv--;
		// nn runs only when the count drops exactly to zero; after two AddLockRef calls, the
		// second release triggers it.
		if (iv == 0)
		{
			nn();
		}
	}

	[DebuggerStepThrough]
	internal static void EnterLock()
	{
		// Unlike TryEnterLock, this passes nm() straight to Monitor.Enter without checking that a
		// lock object exists.
		Monitor.Enter(nm());
	}

	[DebuggerStepThrough]
	internal static void ExitLock()
	{
		Monitor.Exit(nm());
	}

	[DebuggerStepThrough]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool TryEnterLock()
	{
		bool result = false;
		// The monitor is entered only when a lock object exists, and the result says whether it
		// was, so callers know whether TryExitLock must follow.
		if (HasLockObject())
		{
			Monitor.Enter(nm());
			result = true;
		}
		return result;
	}

	[DebuggerStepThrough]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool TryExitLock()
	{
		bool result = false;
		if (HasLockObject())
		{
			Monitor.Exit(nm());
			result = true;
		}
		return result;
	}

	[DebuggerStepThrough]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool AcquireLockRef()
	{
		AddLockRef();
		// After AddLockRef a lock object has normally been created, so the result reports whether
		// nm() now returns one.
		return HasLockObject();
	}

	[DebuggerStepThrough]
	internal static void RemoveLockRef()
	{
		iv--;
		if (iv == 0)
		{
			nn();
		}
	}

	[DebuggerStepThrough]
	internal unsafe static int _initatexit_m()
	{
		int num = 0;
		if (AcquireLockRef() == true)
		{
			// 128 bytes hold 32 entries of four bytes, matching iq = 32. Begin (ir) and end (it)
			// start at the same pointer, run through _encode_pointer. The method returns 1 on
			// success and 0 when no lock object was available.
			IntPtr intPtr = Marshal.AllocHGlobal(128);
			ir = (delegate*<void>*)_encode_pointer(intPtr.ToPointer());
			it = ir;
			iq = 32u;
			num = 1;
		}
		return num;
	}

	[DebuggerStepThrough]
	internal unsafe static int _initatexit_app_domain()
	{
		// Same layout as _initatexit_m, but this method returns 1 even when the lock could not be
		// acquired and nothing was allocated.
		if (AcquireLockRef() == true)
		{
			IntPtr intPtr = Marshal.AllocHGlobal(128);
			__onexitbegin_app_domain = (delegate*<void>*)_encode_pointer(intPtr.ToPointer());
			__onexitend_app_domain = __onexitbegin_app_domain;
			__exit_list_size_app_domain = 32u;
		}
		return 1;
	}

	[DebuggerStepThrough]
	internal static ModuleHandle GetModuleHandle()
	{
		return typeof(b.ThisModule).Module.ModuleHandle;
	}

	[DebuggerStepThrough]
	internal unsafe static delegate*<void*> ResolveFunctionPointer(delegate*<void*> methodToken)
	{
		// The pointer's numeric value is used as a metadata method token and resolved in the
		// module that holds b.ThisModule. The method's native entry point is then returned in its
		// place.
		RuntimeMethodHandle methodHandle = GetModuleHandle().ResolveMethodHandle((int)(void*)methodToken);
		IntPtr functionPointer = methodHandle.GetFunctionPointer();
		return (delegate*<void*>)functionPointer.ToPointer();
	}

	internal unsafe static void* DeleteDbBase(cat.Db.Base* s, uint flags)
	{
		// The destructor call always runs. Bit 0 of flags decides whether the storage is also
		// freed: flags 1 destroys and frees, flags 0 only destroys. s is returned either way.
		tt(s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static bg* CopyBg(bg* s, bg* cpy)
	{
		uf((Mem.av*)s, (Mem.av*)cpy);
		return s;
	}

	internal unsafe static DbCore.bc* CopyBc(DbCore.bc* s, DbCore.bc* cpy)
	{
		*(long*)s = *(long*)cpy;
		*(long*)((int)s + 8) = *(long*)((int)cpy + 8);
		*(int*)((int)s + 16) = *(int*)((int)cpy + 16);
		ur((bm*)((int)s + 20), (bm*)((int)cpy + 20));
		return s;
	}

	internal unsafe static bk.Node* CopyBkNode(bk.Node* s, bk.Node* cpy)
	{
		// The BitArr at the start goes through uj, then the 4-byte field at offset 24 is copied
		// directly.
		uj((BitArr*)s, (BitArr*)cpy);
		*(int*)((int)s + 24) = *(int*)((int)cpy + 24);
		return s;
	}

	internal unsafe static DbCore.bf* CopyBf(DbCore.bf* s, DbCore.bf* cpy)
	{
		*(long*)s = *(long*)cpy;
		*(long*)((int)s + 8) = *(long*)((int)cpy + 8);
		*(int*)((int)s + 16) = *(int*)((int)cpy + 16);
		up((bp*)((int)s + 20), (bp*)((int)cpy + 20));
		return s;
	}

	internal unsafe static DbCore.bd* CopyBd(DbCore.bd* s, DbCore.bd* cpy)
	{
		*(long*)s = *(long*)cpy;
		*(long*)((int)s + 8) = *(long*)((int)cpy + 8);
		*(int*)((int)s + 16) = *(int*)((int)cpy + 16);
		// Same raw prefix again, with the member at offset 20 copied by uq.
		uq((aw*)((int)s + 20), (aw*)((int)cpy + 20));
		return s;
	}

	internal unsafe static void* DeleteColCfg(DbTools_ColCfg* s, uint flags)
	{
		ol((DbTools_ColCfg*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void* DeleteTabVer(Db.TabVer* s, uint flags)
	{
		oo((Db.TabVer*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void DestroyCdNode(cd.Node* s)
	{
		// Only the Str at offset 4 is destroyed; the int at offset 0 needs no cleanup.
		wp((Str*)((int)s + 4));
	}

	internal unsafe static void* DeleteCdNode(cd.Node* s, uint flags)
	{
		DestroyCdNode((cd.Node*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void DestroyBb(DbCore.bb* s)
	{
		// Only the member at offset 20 needs destroying; the 20-byte prefix that CopyBb copies raw
		// has nothing to release.
		xf((cj*)((int)s + 20));
	}

	internal unsafe static void* DeleteBb(DbCore.bb* s, uint flags)
	{
		DestroyBb((DbCore.bb*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void* DeleteBitArr(BitArr* s, uint flags)
	{
		xi((BitArr*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void DestroyBkNode(bk.Node* s)
	{
		// A bk.Node begins with its BitArr, so destroying that through xi is the whole teardown.
		xi((BitArr*)s);
	}

	internal unsafe static void* DeleteBkNode(bk.Node* s, uint flags)
	{
		DestroyBkNode((bk.Node*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void DestroyBe(DbCore.be* s)
	{
		// As with DestroyBb, only the member at offset 20 is released.
		xm((ck*)((int)s + 20));
	}

	internal unsafe static void* DeleteBe(DbCore.be* s, uint flags)
	{
		DestroyBe((DbCore.be*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void* DeleteRunLen(RunLen* s, uint flags)
	{
		xv((RunLen*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void* DeleteColumn(DbCore.Column* s, uint flags)
	{
		pb((DbCore.Column*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void DestroyClNode(cl.Node* s)
	{
		// Same layout as DestroyCdNode, but the Str at offset 4 is a Mem.Str and is released
		// through ya.
		ya((Mem.Str*)((int)s + 4));
	}

	internal unsafe static void* DeleteClNode(cl.Node* s, uint flags)
	{
		DestroyClNode((cl.Node*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void* DeleteTable(DbCore.Table* s, uint flags)
	{
		pf((DbCore.Table*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void DestroyBg(bg* s)
	{
		// xy handles bm members, but the whole bg is passed here, as Mem.av, to yb.
		yb((Mem.av*)s);
	}

	internal unsafe static void* DeleteBg(bg* s, uint flags)
	{
		DestroyBg((bg*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void* DeleteKeyMatchIt(Db.KeyMatchItOld* s, uint flags)
	{
		pk((Db.KeyMatchItOld*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static Lev1.SimpleStates* AssignSimpleStates(Lev1.SimpleStates* s, Lev1.SimpleStates* cpy)
	{
		// Assignment goes through pn on the Lev1.co view, while copying below goes through CopyCo.
		pn((Lev1.co*)s, (Lev1.co*)cpy);
		return s;
	}

	internal unsafe static Lev1.co* CopyCo(Lev1.co* s, Lev1.co* cpy)
	{
		// Three parts are copied: the cw at offset 0 by zd, the bm at offset 12 by ze, and the int
		// at offset 24 directly.
		zd((cw*)s, (cw*)cpy);
		ze((bm*)((int)s + 12), (bm*)((int)cpy + 12));
		*(int*)((int)s + 24) = *(int*)((int)cpy + 24);
		return s;
	}

	internal unsafe static Lev1.SimpleStates* CopySimpleStates(Lev1.SimpleStates* s, Lev1.SimpleStates* cpy)
	{
		CopyCo((Lev1.co*)s, (Lev1.co*)cpy);
		return s;
	}

	internal unsafe static void* DeleteSimpleStates(Lev1.SimpleStates* s, uint flags)
	{
		aaq((Lev1.SimpleStates*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void* DeleteMatchBitStrState(Jalnevo.MatchBitStr.State* s, uint flags)
	{
		aam((Jalnevo.MatchBitStr.State*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static Rexp1.State* CopyRexpState(Rexp1.State* ses, Rexp1.State* cpy)
	{
		*(int*)((int)ses + 4) = *(int*)((int)cpy + 4);
		*(int*)((int)ses + 8) = *(int*)((int)cpy + 8);
		return ses;
	}

	internal unsafe static State.LocState* CopyLocState(State.LocState* ses, State.LocState* cpy)
	{
		CopyRexpState((Rexp1.State*)ses, (Rexp1.State*)cpy);
		*(int*)((int)ses + 12) = *(int*)((int)cpy + 12);
		*(int*)((int)ses + 16) = *(int*)((int)cpy + 16);
		*(int*)((int)ses + 20) = *(int*)((int)cpy + 20);
		return ses;
	}

	internal unsafe static void* DeleteRexpInfo(Rexp1.Info* s, uint flags)
	{
		pv((Rexp1.Info*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void* DeleteRexpPart(Rexp1.Part* s, uint flags)
	{
		px((Rexp1.Part*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void* DeleteMemStr(Mem.Str* s, uint flags)
	{
		ya((Mem.Str*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void* DeleteMemAl(Mem.al* s, uint flags)
	{
		abi((Mem.al*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void* DeleteMatchState(Rexp1.MatchState* s, uint flags)
	{
		abk((Rexp1.MatchState*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void* DeleteFuzAlt(Fuz.Alt* s, uint flags)
	{
		abp((Fuz.Alt*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void* DeleteSmallChr(Fuz.SmallChr* s, uint flags)
	{
		acp((Fuz.SmallChr*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void* DeleteSucc(Data.Succ* s, uint flags)
	{
		qe((Data.Succ*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void DestroyAttArr(Data.AttArr* s)
	{
		// The AttArr member at offset 4 is the only part destroyed.
		acx((dt*)((int)s + 4));
	}

	internal unsafe static void* DeleteAttArr(Data.AttArr* s, uint flags)
	{
		DestroyAttArr((Data.AttArr*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void* DeleteDataBase(Data.Base* s, uint flags)
	{
		qi((Data.Base*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void DestroyPathMap(Ctrl_PathMap* s)
	{
		// Unlike the Delete methods, this destroys in place through adj and never frees the
		// storage.
		adj((dw*)s);
	}

	internal unsafe static void* DeletePathMapItem(Ctrl_PathMap.Item* s, uint flags)
	{
		ql((Ctrl_PathMap.Item*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void* DeleteCtrlRun(Ctrl_Run* s, uint flags)
	{
		qn((Ctrl_Run*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void* DeleteRowMatchIt(Db.RowMatchIt* s, uint flags)
	{
		qq((Db.RowMatchIt*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void* DeleteBl(bl* s, uint flags)
	{
		xr((bl*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void* DeleteBm(bm* s, uint flags)
	{
		xy((bm*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void* DeleteFreeTxt(Jalnevo.FreeTxt* s, uint flags)
	{
		acn((Jalnevo.FreeTxt*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void* DeletePagesReco(Pages.Reco* s, uint flags)
	{
		agi((Pages.Reco*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void* DeleteFuzChr(Fuz.Chr* s, uint flags)
	{
		abr((Fuz.Chr*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void DestroyWords(Pages.Words* s)
	{
		// Words, TxtItems and RecoLineInfo all release a bm through xy, but at different offsets:
		// 20, 16 and 12.
		xy((bm*)((int)s + 20));
	}

	internal unsafe static void* DeleteWords(Pages.Words* s, uint flags)
	{
		DestroyWords((Pages.Words*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void DestroyTxtItems(Pages.TxtItems* s)
	{
		xy((bm*)((int)s + 16));
	}

	internal unsafe static void* DeleteTxtItems(Pages.TxtItems* s, uint flags)
	{
		DestroyTxtItems((Pages.TxtItems*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void* DeleteStruct(Pages.Struct* s, uint flags)
	{
		rt((Pages.Struct*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void DestroyLogo(Pages.Logo* s)
	{
		// The aw member at offset 16 is released through xu.
		xu((aw*)((int)s + 16));
	}

	internal unsafe static void* DeleteLogo(Pages.Logo* s, uint flags)
	{
		DestroyLogo((Pages.Logo*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void DestroyRecoLineInfo(Pages.RecoLineInfo* s)
	{
		xy((bm*)((int)s + 12));
	}

	internal unsafe static void* DeleteRecoLineInfo(Pages.RecoLineInfo* s, uint flags)
	{
		DestroyRecoLineInfo((Pages.RecoLineInfo*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void* DeleteBarcode(Pages.Barcode* s, uint flags)
	{
		rz((Pages.Barcode*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void* DeleteBarReco(Pages.BarReco* s, uint flags)
	{
		agl((Pages.BarReco*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void* DeletePage(Pages.Page* s, uint flags)
	{
		sc((Pages.Page*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void* DeleteRange(Pages.Range* s, uint flags)
	{
		aho((Pages.Range*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void* DeleteSubState(Rexp0_It.SubState* s, uint flags)
	{
		tb((Rexp0_It.SubState*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void* DeleteFtxtSource(Ftxt_Source* s, uint flags)
	{
		tf((Ftxt_Source*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static void* DeleteNodeState(Rexp0_It.NodeState* s, uint flags)
	{
		ahu((Rexp0_It.NodeState*)s);
		if ((flags & 1) != 0)
		{
			@delete((void*)s);
		}
		return s;
	}

	internal unsafe static Rexp0_It.NodeState* AssignNodeState(Rexp0_It.NodeState* s, Rexp0_It.NodeState* cpy)
	{
		// Assignment delegates the whole state to aje through its gb view.
		aje((gb*)s, (gb*)cpy);
		return s;
	}

	internal unsafe static DbCore.bb* CopyBb(DbCore.bb* s, DbCore.bb* cpy)
	{
		*(long*)s = *(long*)cpy;
		*(long*)((int)s + 8) = *(long*)((int)cpy + 8);
		*(int*)((int)s + 16) = *(int*)((int)cpy + 16);
		ajc((cj*)((int)s + 20), (cj*)((int)cpy + 20));
		return s;
	}

	internal unsafe static Layout* CopyLayout(Layout* s, Layout* cpy)
	{
		aig((en*)s, (en*)cpy);
		return s;
	}

	internal unsafe static cd.Node* CopyCdNode(cd.Node* s, cd.Node* cpy)
	{
		*(int*)s = *(int*)cpy;
		wi((Str*)((int)s + 4), (Str*)((int)cpy + 4));
		return s;
	}

	internal unsafe static cd.Node* AssignCdNode(cd.Node* s, cd.Node* cpy)
	{
		*(int*)s = *(int*)cpy;
		vr((Str*)((int)s + 4), (Str*)((int)cpy + 4));
		return s;
	}
}
