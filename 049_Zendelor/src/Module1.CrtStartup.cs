/*
 * Manages one shared lock object with a reference count, and builds encoded exit-callback tables
 * that depend on that lock. InitializeLock creates the lock when none exists and counts every
 * call. DecrementInitRef and ReleaseInitRef each undo one count and release the lock when the
 * count reaches zero. EnterLock and ExitLock wrap Monitor on the lock; the Try variants do nothing
 * when no lock exists. Each of the two _initatexit routines takes a reference through
 * EnsureLockCreated and allocates an empty 128-byte table. ResolveFunctionPointer turns a method
 * token from this module into a callable native pointer.
 */
using System;
using System.Runtime.InteropServices;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Security;

internal partial class Module1
{
    [DebuggerStepThroughAttribute]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IsLockCreated()
    {
        int created;

        if (GetLockObject() == null)
        {
            created = 0;
        }
        else
        {
            created = 1;
        }
        return (byte)created != 0;
    }

    [DebuggerStepThroughAttribute]
    internal static unsafe void InitializeLock()
    {
        object lockObject;

        // A new lock is built only while GetLockObject returns null. That step also clears
        // AtExitTable and resets the count to 0, so the increment below leaves it at 1. Three
        // calls in a row give a count of 3.
        if (!IsLockCreated())
        {
            lockObject = new object();
            AtExitTable = null;
            SetLockObject(lockObject);
            InitRefCount = 0;
        }
        InitRefCount = InitRefCount + 1;
    }

    [DebuggerStepThroughAttribute]
    internal static void DecrementInitRef()
    {
        InitRefCount = InitRefCount - 1;
        // Each decrement pairs with one InitializeLock call. After two initializations, the second
        // decrement reaches zero and releases the lock object.
        if (InitRefCount == 0)
        {
            ReleaseLockObject();
        }
    }

    [DebuggerStepThroughAttribute]
    internal static void EnterLock()
    {
        // No existence check is made here, so the lock must already exist. Monitor.Enter throws on
        // a null object.
        global::System.Threading.Monitor.Enter(GetLockObject());
    }

    [DebuggerStepThroughAttribute]
    internal static void ExitLock()
    {
        global::System.Threading.Monitor.Exit(GetLockObject());
    }

    [DebuggerStepThroughAttribute]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool TryEnterLock()
    {
        bool entered = false;

        // Returns whether the monitor was actually entered, so a caller can pair it with an exit
        // only when the result is true.
        if (IsLockCreated())
        {
            global::System.Threading.Monitor.Enter(GetLockObject());
            entered = true;
        }
        return entered;
    }

    [DebuggerStepThroughAttribute]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool TryExitLock()
    {
        bool exited = false;

        if (IsLockCreated())
        {
            global::System.Threading.Monitor.Exit(GetLockObject());
            exited = true;
        }
        return exited;
    }

    [DebuggerStepThroughAttribute]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool EnsureLockCreated()
    {
        InitializeLock();
        return IsLockCreated();
    }

    [DebuggerStepThroughAttribute]
    internal static void ReleaseInitRef()
    {
        // Performs the same steps as DecrementInitRef: decrement, then release the lock object at
        // zero.
        InitRefCount = InitRefCount - 1;
        if (InitRefCount == 0)
        {
            ReleaseLockObject();
        }
    }

    [DebuggerStepThroughAttribute]
    internal static unsafe int _initatexit_m()
    {
        bool expected;
        int initialized;
        IntPtr table;

        expected = true;
        initialized = 0;
        // EnsureLockCreated goes through InitializeLock, so this also adds one reference to the
        // lock count.
        if (EnsureLockCreated() == expected)
        {
            // 128 bytes for an ExitListSizeM of 32 slots gives 4 bytes per slot. Begin and end
            // start equal, which means the list is empty. The begin pointer is stored in the form
            // returned by _encode_pointer, not as the raw address.
            table = Marshal.AllocHGlobal(128);
            OnExitBeginM = (delegate*<void>*)_encode_pointer(table.ToPointer());
            OnExitEndM = OnExitBeginM;
            ExitListSizeM = 32u;
            initialized = 1;
        }
        // Returns 1 when the table was set up and 0 when the lock could not be confirmed.
        return initialized;
    }

    [DebuggerStepThroughAttribute]
    internal static unsafe int _initatexit_app_domain()
    {
        bool expected;
        IntPtr table;

        expected = true;
        if (EnsureLockCreated() == expected)
        {
            table = Marshal.AllocHGlobal(128);
            __onexitbegin_app_domain = (delegate*<void>*)_encode_pointer(table.ToPointer());
            __onexitend_app_domain = __onexitbegin_app_domain;
            __exit_list_size_app_domain = 32u;
        }
        // Unlike _initatexit_m, this returns 1 whether or not the table was allocated.
        return 1;
    }

    [DebuggerStepThroughAttribute]
    internal static global::System.ModuleHandle GetThisModuleHandle()
    {
        // The ThisModule type fixes which module's metadata tokens are resolved.
        return typeof(ThisModule).Module.ModuleHandle;
    }

    [DebuggerStepThroughAttribute]
    internal static unsafe delegate*<void*> ResolveFunctionPointer(delegate*<void*> methodToken)
    {
        IntPtr functionPointer;
        RuntimeMethodHandle methodHandle;
        global::System.ModuleHandle moduleHandle;

        moduleHandle = GetThisModuleHandle();
        // The pointer value is read as a metadata token, not as an address. It is truncated to int
        // and resolved against this module, and the resolved method's native entry point is
        // returned.
        methodHandle = moduleHandle.ResolveMethodHandle((int)methodToken);
        functionPointer = methodHandle.GetFunctionPointer();
        return (delegate*<void*>)functionPointer.ToPointer();
    }
}
