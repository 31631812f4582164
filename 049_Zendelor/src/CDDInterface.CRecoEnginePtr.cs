/*
 * Managed view of a four-byte native engine pointer type, nested in a four-byte CDDInterface
 * struct. Its copy operation passes both pointers, and its destroy operation passes the one
 * pointer, to Module1 routines that do the actual work.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.CodeDom;
using Microsoft.VisualC;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

[StructLayout(LayoutKind.Sequential, Size = 4)]
[MiscellaneousBits(64)]
[NativeCppClass]
[DebugInfoInPDB]
internal struct CDDInterface
{
    [NativeCppClass]
    [MiscellaneousBits(64)]
    [DebugInfoInPDB]
    [StructLayout(LayoutKind.Sequential, Size = 4)]
    [CLSCompliant(false)]
    public struct CRecoEnginePtr
    {
        [SpecialName]
        public static unsafe void AssignFrom(CRecoEnginePtr* self, CRecoEnginePtr* other)
        {
            Module1.CopyRecoEnginePtr(self, other);
        }

        [SpecialName]
        public static unsafe void Destroy(CRecoEnginePtr* self)
        {
            Module1.DestroyRecoEnginePtr(self);
        }
    }
}
