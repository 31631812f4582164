/*
 * Wraps a native cat.Data pointer in a disposable managed Node. Its name-only TryGetValue and
 * TryGetSubnode lookups forward to overloads that take an extra argument, passing 0 for it.
 * Release and both Dispose branches go through ReleaseData, which destroys and deletes the native
 * block and nulls the pointer, so a second call does nothing. The std and cat structs are
 * fixed-size views of native objects. Their Copy and Destroy members forward straight to native
 * helpers.
 */
using IISystem = System;

namespace BRAROZO
{
    namespace X4D
    {
        namespace Serializer
        {
            public partial class Node:IISystem::IDisposable
            {
                /// <summary>
                /// Owned native data, freed and set to null by ReleaseData; the explicit cast hands
                /// it out as is.
                /// </summary>
                private unsafe cat.Data* m_pData;
                private void Release()
                {
                    ReleaseData();
                }
                private unsafe void ReleaseData()
                {
                    // Copies the field to a local so the null check and both native calls use the
                    // same pointer.
                    cat.Data* data = m_pData;
                    if (data != null)
                    {
                        // Runs the native destructor through a base pointer before the memory is
                        // freed; freeing first would leave the destructor working on released
                        // memory.
                        NativeMethods.DestroyBase((cat.Data.Base**)data);
                        // Frees the block, passing 8 as its size.
                        NativeMethods.delete((void*)data, 8u);
                    }
                    // Clearing the pointer makes repeated disposal a no-op, because the null check
                    // then skips both native calls.
                    m_pData = null;
                    return;
                }
                /// <summary>
                /// Each bool-returning lookup here marshals its result as a single byte.
                /// </summary>
                [return: IISystem::Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
                public System.Boolean TryGetValue(System.String name, out System.Int32 v1, out System.Int32 v2, out System.Int32 v3, out System.Int32 v4)
                {
                    // Passes 0 as the second argument, as the other name-only overloads below also
                    // do.
                    return TryGetValue(name, 0, out v1, out v2, out v3, out v4);
                }
                [return: IISystem::Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
                public System.Boolean TryGetValue(System.String name, out System.Boolean value)
                {
                    return TryGetValue(name, 0, out value);
                }
                [return: IISystem::Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
                public System.Boolean TryGetValue(System.String name, out System.Double value)
                {
                    return TryGetValue(name, 0, out value);
                }
                [return: IISystem::Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
                public System.Boolean TryGetValue(System.String name, out System.Int32 value)
                {
                    return TryGetValue(name, 0, out value);
                }
                [return: IISystem::Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
                public System.Boolean TryGetValue(System.String name, out System.String value)
                {
                    return TryGetValue(name, 0, out value);
                }
                [return: IISystem::Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
                public System.Boolean TryGetSubnode(System.String name, out Node node)
                {
                    return TryGetSubnode(name, 0, out node);
                }
                /// <summary>
                /// Returns the raw pointer without giving it up: the Node still frees it on
                /// disposal, so the pointer is invalid afterwards, and a disposed Node yields null.
                /// </summary>
                [IISystem::Runtime.CompilerServices.SpecialName]
                internal static unsafe cat.Data* op_Explicit(BRAROZO.X4D.Serializer.Node node)
                {
                    return node.m_pData;
                }

                [IISystem::Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
                protected virtual void Dispose(
                    [IISystem::Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] 
                    IISystem::Boolean disposing
                )
                {
                    // Native memory is released whether or not the call comes from Dispose, since
                    // it is unmanaged either way.
                    if (disposing)
                    {
                        ReleaseData();
                        return;
                    }

                    ReleaseData();
                    return;
                }
                public void Dispose()
                {
                    Dispose(true);
                    // The native data is already freed, so finalization is suppressed.
                    IISystem::GC.SuppressFinalize(
                        this
                    );
                    return;
                }
            }
        }
    }
}

namespace std
{
    /// <summary>
    /// Opaque 8-byte native exception pointer; only copy and destroy are exposed.
    /// </summary>
    [System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, Size = 8), System.Runtime.CompilerServices.NativeCppClass]
    internal unsafe struct exception_ptr
    {
        [System.Runtime.CompilerServices.SpecialName]
        public static unsafe void Copy(
            exception_ptr* target, 
            exception_ptr* source
        )
        {
            NativeMethods.__ExceptionPtrCopy((void*)target, (void*)source);
        }
        [System.Runtime.CompilerServices.SpecialName]
        public static unsafe void Destroy(exception_ptr* pointer)
        {
            NativeMethods.__ExceptionPtrDestroy((void*)pointer);
        }
    }
}

namespace cat
{
    /// <summary>
    /// Opaque 16-byte native string; Destroy frees it through a StrBase pointer cast.
    /// </summary>
    [System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, Size = 16), System.Runtime.CompilerServices.NativeCppClass]
    internal unsafe struct Str
    {
        [System.Runtime.CompilerServices.SpecialName]
        public static unsafe void Destroy(Str* str)
        {
            NativeMethods.DestroyStr((StrBase*)str);
        }
    }
}
