/*
 * Manages the lifetime and contents of native objects from managed code by working directly on raw
 * memory at fixed byte offsets. Growable arrays of ints (4-byte elements), records (28-byte
 * elements) and blobs (8-byte elements) share one layout: an allocator at offset 8, then first,
 * last and end-of-storage pointers at offsets 12, 16 and 20. Each of these arrays is reserved,
 * indexed, emptied element by element and then freed in bulk. Strings are assigned, shared or
 * rebuilt through a small buffer/length/capacity protocol, and string resources are found in
 * blocks of sixteen and converted from UTF-16 into that buffer. Native callbacks reach managed
 * code through a GC handle stored in the first pointer slot of a gateway object. That handle must
 * be allocated, given a target, read and finally freed, in that order.
 */
using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Zendelor.XClassify.CLIX;

internal partial class Module1
{
    /// <summary>
    /// Entry point for native code: pData is a gateway whose first pointer slot holds the GC handle
    /// that AllocGcHandle and SetGcHandleTarget filled. It recovers the managed object from that
    /// handle and passes the native callback data to its onCallback, returning that result as a
    /// one-byte bool.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool InvokeCallBack(void* pData, CDDInterface.CCallBack* oRes)
    {
        CCallBackGateway* gateway = (CCallBackGateway*)pData;
        return GetGcHandleTarget((GcRoot*)gateway).onCallback(oRes);
    }

    /// <summary>
    /// Accepts a pointer and does nothing with it.
    /// </summary>
    internal static unsafe void NoOp(sbyte* source)
    {
    }

    /// <summary>
    /// Runs the object's destructor and frees its memory only when bit 0 of _Wher is set. With the
    /// bit clear it tears down an object whose storage someone else owns. Either way it returns the
    /// same pointer. Every Destroy method taking a flags argument below follows this pattern.
    /// </summary>
    internal static unsafe void* DestroyCallBack(CDDInterface.CCallBack* pIn, uint _Wher)
    {
        CallBackDestructor(pIn);
        if ((_Wher & 1u) != 0)
        {
            delete((void*)pIn);
        }
        return (void*)pIn;
    }

    internal static unsafe void* DestroyRecoEngineHolder(CRecoEngineHolder* pIn, uint _Wher)
    {
        RecoEngineHolderDestructor(pIn);
        if ((_Wher & 1u) != 0)
        {
            delete((void*)pIn);
        }
        return (void*)pIn;
    }

    internal static unsafe void* DestroyCallBackGateway(CCallBackGateway* pIn, uint _Wher)
    {
        CallBackGatewayDestructor(pIn);
        if ((_Wher & 1u) != 0)
        {
            delete((void*)pIn);
        }
        return (void*)pIn;
    }

    internal static unsafe void* DestroyDdInterface(CDDInterface* pIn, uint _Wher)
    {
        DdInterfaceDestructor(pIn);
        if ((_Wher & 1u) != 0)
        {
            delete((void*)pIn);
        }
        return (void*)pIn;
    }

    internal static unsafe void* DestroyMatchCfg(CDDInterface.CMatchCfg* pIn, uint _Wher)
    {
        MatchCfgDestructor(pIn);
        if ((_Wher & 1u) != 0)
        {
            delete((void*)pIn);
        }
        return (void*)pIn;
    }

    /// <summary>
    /// Adds every classifier with a nonzero Id, each with its Use flag as 1 or 0. Id 0 is skipped
    /// inside the loop so that it is added exactly once, last, carrying the voting flag. For
    /// example, classifiers {5 used, 0, 7 unused} with voting on produce AddClassifier calls (5,1),
    /// (7,0), (0,1).
    /// </summary>
    internal static unsafe void ApplyMatchConfig(Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg matchCfg,
        [MarshalAs(UnmanagedType.U1)] bool useVoting, CDDInterface.CMatchCfg* cfg)
    {
        for (var index = 0; index < matchCfg.Count; ++index)
        {
            Zendelor.XClassify.CLIX.Config.MatchCfg.Classifier classifier = matchCfg[index];
            if (classifier.Id != 0)
                AddClassifier(cfg, classifier.Id, classifier.Use ? 1 : 0, 0);
        }
        AddClassifier(cfg, 0, useVoting ? 1 : 0, 0);
    }

    /// <summary>
    /// Treats the string as its simple-string base, so assignment follows the sharing or copying
    /// rules of the CSimpleString overload, and returns the destination for chaining.
    /// </summary>
    internal static unsafe ATL.CString* AssignString(ATL.CString* pIn, ATL.CString* strSrc)
    {
        AssignString((ATL.CSimpleString*)pIn, (ATL.CSimpleString*)strSrc);
        return pIn;
    }

    /// <summary>
    /// The character buffer pointer is the first field of the string object, so dereferencing the
    /// object address yields it directly.
    /// </summary>
    internal static unsafe sbyte* GetStringBuffer(ATL.CSimpleString* pIn)
    {
        sbyte* psz = *(sbyte**)pIn;
        return psz;
    }

    /// <summary>
    /// Creates a handle with no target yet and stores its raw value in the first pointer slot of h.
    /// SetGcHandleTarget must run before GetGcHandleTarget can return a useful object.
    /// </summary>
    [DebuggerStepThrough]
    internal static unsafe GcRoot* AllocGcHandle(GcRoot* h)
    {
        IntPtr handle = (IntPtr)GCHandle.Alloc(null);
        *(void**)h = handle.ToPointer();
        return h;
    }

    /// <summary>
    /// Rebuilds the handle from the slot, frees it, then nulls the slot so the freed value cannot
    /// be reused by mistake. Any later Get or Set on the same slot no longer refers to a live
    /// handle.
    /// </summary>
    [DebuggerStepThrough]
    internal static unsafe void FreeGcHandle(GcRoot* h)
    {
        GCHandle gcHandle = (GCHandle)new IntPtr(*(void**)h);
        gcHandle.Free();
        *(void**)h = null;
    }

    /// <summary>
    /// Points the existing handle at t and leaves the slot unchanged. This only works after
    /// AllocGcHandle has filled the slot.
    /// </summary>
    [DebuggerStepThrough]
    internal static unsafe GcRoot* SetGcHandleTarget(GcRoot* h, CLIXRoot t)
    {
        GCHandle gcHandle = (GCHandle)new IntPtr(*(void**)h);
        gcHandle.Target = t;
        return h;
    }

    /// <summary>
    /// Reads the handle from the slot and casts its target back to CLIXRoot. This is the lookup
    /// InvokeCallBack relies on.
    /// </summary>
    internal static unsafe CLIXRoot GetGcHandleTarget(GcRoot* h)
    {
        GCHandle gcHandle = (GCHandle)new IntPtr(*(void**)h);
        return (CLIXRoot)gcHandle.Target;
    }

    /// <summary>
    /// Element count is (last − first) in bytes divided by 4 via the shift. For example, first
    /// 0x1000 and last 0x1010 give 16 bytes, so 4 ints.
    /// </summary>
    internal static unsafe uint GetSize(std.IntVector* h)
    {
        return (uint)((*(int*)((byte*)h + 16) - *(int*)((byte*)h + 12)) >> 2);
    }

    /// <summary>
    /// _invalid_parameter_noinfo is called when _Pos is not below the current size. The address is
    /// first + _Pos × 4; for example, position 3 is 12 bytes past first.
    /// </summary>
    internal static unsafe int* GetItemAt(std.IntVector* h, uint _Pos)
    {
        if (_Pos >= GetSize(h))
            _invalid_parameter_noinfo();
        return (int*)(*(byte**)((byte*)h + 12) + (int)(_Pos * 4u));
    }

    /// <summary>
    /// Same first/last layout as the int array, but each record is 28 bytes. For example, a span of
    /// 84 bytes holds 3 records.
    /// </summary>
    internal static unsafe uint GetCount(std.RecordVector* h)
    {
        return (uint)((*(int*)((byte*)h + 16) - *(int*)((byte*)h + 12)) / 28);
    }

    /// <summary>
    /// The address is first + _Pos × 28. For example, position 2 lands 56 bytes past first. An
    /// out-of-range index is reported through _invalid_parameter_noinfo.
    /// </summary>
    internal static unsafe std.NativeRecord* GetRecordAt(std.RecordVector* h, uint _Pos)
    {
        if (_Pos >= GetCount(h))
            _invalid_parameter_noinfo();
        return (std.NativeRecord*)(*(byte**)((byte*)h + 12) + (int)(_Pos * 28u));
    }

    /// <summary>
    /// Releases storage by handing the array to the tidy routine of its base type.
    /// </summary>
    internal static unsafe void DestroyVectorOne(std.VectorOne* h)
    {
        TidyVectorOne((std.VectorOneBase*)h);
    }

    internal static unsafe void DestroyVectorTwo(std.VectorTwo* h)
    {
        TidyVectorTwo((std.VectorTwoBase*)h);
    }

    internal static unsafe void DestroyVectorThree(std.VectorThree* h)
    {
        TidyVectorThree((std.VectorThreeBase*)h);
    }

    internal static unsafe ATL.CString* AssignString(ATL.CString* pIn, sbyte* pszSrc)
    {
        AssignString((ATL.CSimpleString*)pIn, pszSrc);
        return pIn;
    }

    /// <summary>
    /// Does nothing when both strings already share the same data block. If the destination is
    /// locked, or the first field of the two data blocks differs, the characters are copied into
    /// the destination's own buffer. Otherwise the destination drops its old block and shares the
    /// source block with one more reference. The reference is added before the old one is released.
    /// </summary>
    internal static unsafe ATL.CSimpleString* AssignString(ATL.CSimpleString* pIn, ATL.CSimpleString* strSrc)
    {
        ATL.CStringData* srcData = GetStringData(strSrc);
        ATL.CStringData* oldData = GetStringData(pIn);
        if (srcData != oldData)
        {
            if (IsLocked(oldData) || *(int*)srcData != *(int*)oldData)
            {
                SetString(pIn, GetBuffer(strSrc), GetCapacity(strSrc));
            }
            else
            {
                ATL.CStringData* newData = AddRefData(srcData);
                ReleaseData(oldData);
                AttachData(pIn, newData);
            }
        }
        return pIn;
    }

    /// <summary>
    /// When storage exists, every blob in [first, last) is destroyed, then the whole block is freed
    /// using its capacity, (end − first) / 8. All three pointers are then zeroed, so a second call
    /// sees an empty array and does nothing.
    /// </summary>
    internal static unsafe void ClearBlobs(std.BlobVector* h)
    {
        if (*(int*)((byte*)h + 12) != 0)
        {
            DestroyBlobRange(h, *(CDDInterface.CBlob**)((byte*)h + 12), *(CDDInterface.CBlob**)((byte*)h + 16));
            DeallocateBlobs((std.StdFacetA*)((byte*)h + 8), *(CDDInterface.CBlob**)((byte*)h + 12),
                (uint)((*(int*)((byte*)h + 20) - *(int*)((byte*)h + 12)) >> 3));
        }
        *(int*)((byte*)h + 12) = 0;
        *(int*)((byte*)h + 16) = 0;
        *(int*)((byte*)h + 20) = 0;
    }

    /// <summary>
    /// Returns the same allocator, because the allocator carries no state of its own.
    /// </summary>
    internal static unsafe std.StdFacetA* GetAllocator(std.StdFacetA* h)
    {
        return h;
    }

    /// <summary>
    /// Copies nothing from param1 and returns the destination; allocators of this kind hold no
    /// state.
    /// </summary>
    [SpecialName]
    internal static unsafe std.StdFacetA* AssignAllocator(std.StdFacetA* h, std.StdFacetA* param1)
    {
        return h;
    }

    [SpecialName]
    internal static unsafe std.StdFacetB* AssignAllocator(std.StdFacetB* h, std.StdFacetB* param1)
    {
        return h;
    }

    /// <summary>
    /// The pointers are zeroed first, so every path leaves a consistent empty array. A capacity of
    /// 0 allocates nothing and returns false. If the capacity exceeds GetMaxSize,
    /// ThrowIntVectorTooLong is called. Otherwise storage for _Capacity ints is obtained, last
    /// starts equal to first, and end is first + _Capacity × 4; for example, capacity 10 puts end
    /// 40 bytes past first.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool Reserve(std.IntVector* h, uint _Capacity)
    {
        *(int*)((byte*)h + 12) = 0;
        *(int*)((byte*)h + 16) = 0;
        *(int*)((byte*)h + 20) = 0;
        if (_Capacity == 0U)
        {
            return false;
        }
        if (GetMaxSize(h) < _Capacity)
        {
            ThrowIntVectorTooLong();
        }
        else
        {
            *(int**)((byte*)h + 12) = Allocate((std.NativeBufferOne*)((byte*)h + 8), _Capacity);
            *(byte**)((byte*)h + 16) = *(byte**)((byte*)h + 12);
            *(byte**)((byte*)h + 20) = *(byte**)((byte*)h + 12) + (int)_Capacity * 4;
        }
        return true;
    }

    /// <summary>
    /// Destroys the live elements and frees the block sized by capacity, (end − first) / 4, then
    /// zeroes all three pointers.
    /// </summary>
    internal static unsafe void ReleaseStorage(std.IntVector* h)
    {
        if (*(int*)((byte*)h + 12) != 0)
        {
            DestroyIntRange(h, *(int**)((byte*)h + 12), *(int**)((byte*)h + 16));
            DeallocateInts((std.NativeBufferOne*)((byte*)h + 8), *(int**)((byte*)h + 12),
                (uint)((*(int*)((byte*)h + 20) - *(int*)((byte*)h + 12)) >> 2));
        }
        *(int*)((byte*)h + 12) = 0;
        *(int*)((byte*)h + 16) = 0;
        *(int*)((byte*)h + 20) = 0;
    }

    /// <summary>
    /// Returns h unchanged; there is no allocator state to hand back separately.
    /// </summary>
    internal static unsafe std.NativeBufferOne* GetAllocator(std.NativeBufferOne* h)
    {
        return h;
    }

    [SpecialName]
    internal static unsafe std.NativeBufferOne* AssignAllocator(std.NativeBufferOne* h, std.NativeBufferOne* param1)
    {
        return h;
    }

    /// <summary>
    /// Same sequence as Reserve, with 28-byte records and a limit from GetMaxRecordCount. For
    /// example, capacity 3 places end 84 bytes past first. A capacity of 0 leaves the array empty
    /// and returns false.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool ReserveRecords(std.RecordVector* h, uint _Capacity)
    {
        *(int*)((byte*)h + 12) = 0;
        *(int*)((byte*)h + 16) = 0;
        *(int*)((byte*)h + 20) = 0;
        if (_Capacity == 0U)
        {
            return false;
        }
        if (GetMaxRecordCount(h) < _Capacity)
        {
            ThrowRecordVectorTooLong();
        }
        else
        {
            *(std.NativeRecord**)((byte*)h + 12) = Allocate((std.NativeBufferTwo*)((byte*)h + 8), _Capacity);
            *(byte**)((byte*)h + 16) = *(byte**)((byte*)h + 12);
            *(byte**)((byte*)h + 20) = *(byte**)((byte*)h + 12) + (int)_Capacity * 28;
        }
        return true;
    }

    /// <summary>
    /// Each record in [first, last) has its destructor run before the block is freed with capacity
    /// (end − first) / 28. The pointers are zeroed afterwards.
    /// </summary>
    internal static unsafe void ReleaseRecords(std.RecordVector* h)
    {
        if (*(int*)((byte*)h + 12) != 0)
        {
            DestroyRecordRange(h, *(std.NativeRecord**)((byte*)h + 12), *(std.NativeRecord**)((byte*)h + 16));
            DeallocateRecords((std.NativeBufferTwo*)((byte*)h + 8), *(std.NativeRecord**)((byte*)h + 12),
                (uint)((*(int*)((byte*)h + 20) - *(int*)((byte*)h + 12)) / 28));
        }
        *(int*)((byte*)h + 12) = 0;
        *(int*)((byte*)h + 16) = 0;
        *(int*)((byte*)h + 20) = 0;
    }

    internal static unsafe std.NativeBufferTwo* GetAllocator(std.NativeBufferTwo* h)
    {
        return h;
    }

    [SpecialName]
    internal static unsafe std.NativeBufferTwo* AssignAllocator(std.NativeBufferTwo* h, std.NativeBufferTwo* param1)
    {
        return h;
    }

    /// <summary>
    /// The module that holds the string is located first. If no module is found, 0 is returned and
    /// the string is left untouched.
    /// </summary>
    internal static unsafe int LoadStringResource(ATL.CString* pIn, uint nID)
    {
        HINSTANCE__* h = GetResourceInstance(nID);
        return h == null ? 0 : LoadStringResource(pIn, h, nID);
    }

    /// <summary>
    /// Delegates to SetString, which measures the source. A null source therefore becomes an empty
    /// string.
    /// </summary>
    internal static unsafe ATL.CSimpleString* AssignString(ATL.CSimpleString* pIn, sbyte* pszSrc)
    {
        SetString(pIn, pszSrc);
        return pIn;
    }

    /// <summary>
    /// Capacity is the int at offset 4 of the string's data block.
    /// </summary>
    internal static unsafe int GetCapacity(ATL.CSimpleString* pIn)
    {
        return *(int*)((byte*)GetStringData(pIn) + 4);
    }

    internal static unsafe sbyte* GetBuffer(ATL.CSimpleString* pIn)
    {
        sbyte* psz = *(sbyte**)pIn;
        return psz;
    }

    /// <summary>
    /// A length of 0 empties the string without looking at pszSrc. A null source with a nonzero
    /// length raises an error through ThrowHResult instead.
    /// </summary>
    internal static unsafe void SetString(ATL.CSimpleString* pIn, sbyte* pszSrc, int nLength)
    {
        if (nLength == 0)
        {
            EmptyString(pIn);
        }
        else
        {
            if (pszSrc == null)
            {
                ThrowHResult(-2147024809);
            }
            uint capacity = (uint)GetCapacity(pIn);
            // The source offset is computed before PrepareBuffer, which may move the buffer. A
            // source lying before the buffer yields a negative difference, which wraps to a large
            // unsigned value and is treated as outside.
            uint sourceOffset = (uint)(int)(pszSrc - GetBuffer(pIn));
            sbyte* pszBuffer = PrepareBuffer(pIn, nLength);
            // When the source lies inside the current buffer, it is re-addressed from the new
            // buffer at the same offset. For example, with the buffer at 0x2000 and the source at
            // 0x2005, the offset is 5, so copying starts at the new buffer + 5. This lets a string
            // be assigned a piece of itself.
            if (sourceOffset <= capacity)
            {
                CopyChars(pszBuffer, (uint)GetLength(pIn), pszBuffer + (int)sourceOffset, nLength);
            }
            else
            {
                CopyCharsDirect(pszBuffer, (uint)GetLength(pIn), pszSrc, nLength);
            }
            // The new length is set only after the characters are in place.
            SetLength(pIn, nLength);
        }
    }

    /// <summary>
    /// Same pattern as Reserve, with 8-byte blobs and a limit from GetMaxBlobVectorSize. For
    /// example, capacity 4 places end 32 bytes past first.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool ReserveBlobs(std.BlobVector* h, uint _Capacity)
    {
        *(int*)((byte*)h + 12) = 0;
        *(int*)((byte*)h + 16) = 0;
        *(int*)((byte*)h + 20) = 0;
        if (_Capacity == 0U)
        {
            return false;
        }
        if (GetMaxBlobVectorSize(h) < _Capacity)
        {
            ThrowBlobVectorTooLong();
        }
        else
        {
            *(CDDInterface.CBlob**)((byte*)h + 12) = Allocate((std.StdFacetA*)((byte*)h + 8), _Capacity);
            *(byte**)((byte*)h + 16) = *(byte**)((byte*)h + 12);
            *(byte**)((byte*)h + 20) = *(byte**)((byte*)h + 12) + (int)_Capacity * 8;
        }
        return true;
    }

    /// <summary>
    /// The limit comes from the allocator stored at offset 8.
    /// </summary>
    internal static unsafe uint GetMaxSize(std.IntVector* h)
    {
        return GetMaxCount((std.NativeBufferOne*)((byte*)h + 8));
    }

    internal static unsafe void DestroyIntRange(std.IntVector* h, int* _First, int* _Last)
    {
        DestroyIntRange(_First, _Last, (std.NativeBufferOne*)((byte*)h + 8));
    }

    /// <summary>
    /// The block is freed in one piece; count is not needed for that.
    /// </summary>
    internal static unsafe void DeallocateInts(std.NativeBufferOne* h, int* _Ptr, uint count)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// Allocator state is not used; the allocation depends on _Count alone.
    /// </summary>
    internal static unsafe int* Allocate(std.NativeBufferOne* h, uint _Count)
    {
        return AllocateInts(_Count, null);
    }

    internal static unsafe uint GetMaxRecordCount(std.RecordVector* h)
    {
        return GetMaxCount((std.NativeBufferTwo*)((byte*)h + 8));
    }

    internal static unsafe void DestroyRecordRange(std.RecordVector* h, std.NativeRecord* _First, std.NativeRecord* _Last)
    {
        DestroyRecordRange(_First, _Last, (std.NativeBufferTwo*)((byte*)h + 8));
    }

    internal static unsafe void DeallocateRecords(std.NativeBufferTwo* h, std.NativeRecord* _Ptr, uint count)
    {
        delete((void*)_Ptr);
    }

    internal static unsafe std.NativeRecord* Allocate(std.NativeBufferTwo* h, uint _Count)
    {
        return AllocateRecords(_Count, null);
    }

    /// <summary>
    /// A string resource entry starts with a ushort character count followed by that many UTF-16
    /// characters, with no terminator. The count is therefore passed explicitly, both to measure
    /// the converted size and to convert. Returns 1 once the string is filled, or 0 if no entry is
    /// found.
    /// </summary>
    internal static unsafe int LoadStringResource(ATL.CString* pIn, HINSTANCE__* hInstance, uint nID)
    {
        ATL.ATLSTRINGRESOURCEIMAGE* image = FindStringResource(hInstance, nID);
        if (image == null)
            return 0;
        int nLength = GetUtf8Length((ushort*)((byte*)image + 2), *(ushort*)image);
        sbyte* pszBuffer = PrepareBuffer((ATL.CSimpleString*)pIn, nLength);
        ConvertToUtf8(pszBuffer, nLength, (ushort*)((byte*)image + 2), *(ushort*)image);
        SetLength((ATL.CSimpleString*)pIn, nLength);
        return 1;
    }

    /// <summary>
    /// The current length is the int at offset 8 of the string's data block.
    /// </summary>
    internal static unsafe int GetLength(ATL.CSimpleString* pIn)
    {
        return *(int*)((byte*)GetStringData(pIn) + 8);
    }

    internal static unsafe void SetLength(ATL.CSimpleString* pIn, int nNewLength)
    {
        SetDataLength(pIn, nNewLength);
    }

    /// <summary>
    /// GetStringLength maps null to 0, so passing null empties the string instead of raising the
    /// error in the three-argument overload.
    /// </summary>
    internal static unsafe void SetString(ATL.CSimpleString* pIn, sbyte* pszSrc)
    {
        SetString(pIn, pszSrc, GetStringLength(pszSrc));
    }

    /// <summary>
    /// memmove_s tolerates overlapping ranges, which the in-buffer copy in SetString depends on.
    /// </summary>
    internal static unsafe void CopyChars(sbyte* pchDest, uint nDestLen, sbyte* pchSrc, int nChars)
    {
        memmove_s((void*)pchDest, nDestLen, (void*)pchSrc, (uint)nChars);
    }

    internal static unsafe std._Aux_cont* Allocate(std.AuxAllocator* h, uint _Count)
    {
        return AllocateAuxContainers(_Count, null);
    }

    internal static unsafe HINSTANCE__* GetResourceInstance(uint nID)
    {
        return FindResourceHandle(nID, 0);
    }

    /// <summary>
    /// Because maxCount is a nonzero constant, the 0-guard always yields it. 1073741823 elements of
    /// 4 bytes stay within 32 bits of address space.
    /// </summary>
    internal static unsafe uint GetMaxCount(std.NativeBufferOne* pIn)
    {
        uint maxCount = 1073741823U;
        return 0U < maxCount ? maxCount : 1U;
    }

    /// <summary>
    /// Same form for 28-byte records. 153391689 × 28 stays within 32 bits.
    /// </summary>
    internal static unsafe uint GetMaxCount(std.NativeBufferTwo* pIn)
    {
        uint maxCount = 153391689U;
        return 0U < maxCount ? maxCount : 1U;
    }

    internal static unsafe int GetStringLength(sbyte* psz)
    {
        return psz == null ? 0 : (int)strlen(psz);
    }

    /// <summary>
    /// Passing a null output and size 0 makes WideCharToMultiByte return the number of bytes
    /// needed, without converting anything. The encoding used is whatever GetCodePage returns.
    /// </summary>
    internal static unsafe int GetUtf8Length(ushort* pszSource, int nLength)
    {
        return WideCharToMultiByte(GetCodePage(), 0U, pszSource, nLength, null, 0, null, null);
    }

    /// <summary>
    /// Performs the conversion measured by the GetUtf8Length overload above, writing at most
    /// nDestLength bytes.
    /// </summary>
    internal static unsafe void ConvertToUtf8(sbyte* pszDest, int nDestLength, ushort* pszSrc, int nSrcLength)
    {
        WideCharToMultiByte(GetCodePage(), 0U, pszSrc, nSrcLength, pszDest, nDestLength, null, null);
    }

    /// <summary>
    /// Returns h without reading param1; the rebound allocator keeps no state.
    /// </summary>
    internal static unsafe std.AuxAllocator* RebindAllocator(std.AuxAllocator* h, std.StdFacetA* param1)
    {
        return h;
    }

    internal static unsafe std.AuxAllocator* RebindAllocator(std.AuxAllocator* h, std.NativeBufferOne* param1)
    {
        return h;
    }

    internal static unsafe std.AuxAllocator* RebindAllocator(std.AuxAllocator* h, std.NativeBufferTwo* param1)
    {
        return h;
    }

    /// <summary>
    /// Only the item list at offset 12 needs teardown.
    /// </summary>
    internal static unsafe void RecoLineInfoDestructor(cat.Pages.RecoLineInfo* h)
    {
        ItemListDestructor((cat.ItemList*)((byte*)h + 12));
    }

    internal static unsafe void* DestroyBitArr(cat.BitArr* h, uint flags)
    {
        BitArrDestructor(h);
        if ((flags & 1U) != 0U)
            delete((void*)h);
        return (void*)h;
    }

    internal static unsafe void* DestroyStr(cat.Mem.Str* h, uint flags)
    {
        StrDestructor(h);
        if ((flags & 1U) != 0U)
            delete((void*)h);
        return (void*)h;
    }

    internal static unsafe void* DestroyChr(cat.Fuz.Chr* h, uint flags)
    {
        ChrDestructor(h);
        if ((flags & 1U) != 0U)
            delete((void*)h);
        return (void*)h;
    }

    internal static unsafe void* DestroyBase(cat.Data.Base* h, uint flags)
    {
        BaseDestructor(h);
        if ((flags & 1U) != 0U)
            delete((void*)h);
        return (void*)h;
    }

    internal static unsafe void* DestroyRange(cat.Pages.Range* h, uint flags)
    {
        RangeDestructor(h);
        if ((flags & 1U) != 0U)
            delete((void*)h);
        return (void*)h;
    }

    internal static unsafe void* DestroyStruct(cat.Pages.Struct* h, uint flags)
    {
        StructDestructor(h);
        if ((flags & 1U) != 0U)
            delete((void*)h);
        return (void*)h;
    }

    internal static unsafe void* DestroyRecoLineInfo(cat.Pages.RecoLineInfo* h, uint flags)
    {
        RecoLineInfoDestructor(h);
        if ((flags & 1U) != 0U)
            delete((void*)h);
        return (void*)h;
    }

    internal static unsafe void* DestroyReco(cat.Pages.Reco* h, uint flags)
    {
        RecoDestructor(h);
        if ((flags & 1U) != 0U)
            delete((void*)h);
        return (void*)h;
    }

    internal static unsafe void* DestroyBarReco(cat.Pages.BarReco* h, uint flags)
    {
        BarRecoDestructor(h);
        if ((flags & 1U) != 0U)
            delete((void*)h);
        return (void*)h;
    }

    internal static unsafe void* DestroySimpleStates(cat.Lev1.SimpleStates* h, uint flags)
    {
        SimpleStatesDestructor(h);
        if ((flags & 1U) != 0U)
            delete((void*)h);
        return (void*)h;
    }

    /// <summary>
    /// Copies the base portion via CopySimpleStatesBase and returns the destination so assignments
    /// can chain.
    /// </summary>
    [SpecialName]
    internal static unsafe cat.Lev1.SimpleStates* AssignSimpleStates(cat.Lev1.SimpleStates* h, cat.Lev1.SimpleStates* param1)
    {
        CopySimpleStatesBase((cat.Lev1.SimpleStatesBase*)h, (cat.Lev1.SimpleStatesBase*)param1);
        return h;
    }

    internal static unsafe void* DestroySubState(cat.Rexp0_It.SubState* h, uint flags)
    {
        SubStateDestructor(h);
        if ((flags & 1U) != 0U)
            delete((void*)h);
        return (void*)h;
    }

    internal static unsafe void* DestroySucc(cat.Data.Succ* h, uint flags)
    {
        SuccDestructor(h);
        if ((flags & 1U) != 0U)
            delete((void*)h);
        return (void*)h;
    }

    internal static unsafe void* DestroyAttArr(cat.Data.AttArr* h, uint flags)
    {
        AttArrDestructor(h);
        if ((flags & 1U) != 0U)
            delete((void*)h);
        return (void*)h;
    }

    internal static unsafe void* DestroyTxtItems(cat.Pages.TxtItems* h, uint flags)
    {
        TxtItemsDestructor(h);
        if ((flags & 1U) != 0U)
            delete((void*)h);
        return (void*)h;
    }

    internal static unsafe void* DestroyWords(cat.Pages.Words* h, uint flags)
    {
        WordsDestructor(h);
        if ((flags & 1U) != 0U)
            delete((void*)h);
        return (void*)h;
    }

    internal static unsafe void* DestroyLogo(cat.Pages.Logo* h, uint flags)
    {
        LogoDestructor(h);
        if ((flags & 1U) != 0U)
            delete((void*)h);
        return (void*)h;
    }

    internal static unsafe void* DestroyBarcode(cat.Pages.Barcode* h, uint flags)
    {
        BarcodeDestructor(h);
        if ((flags & 1U) != 0U)
            delete((void*)h);
        return (void*)h;
    }

    internal static unsafe void* DestroyItemList(cat.ItemList* h, uint flags)
    {
        ItemListDestructor(h);
        if ((flags & 1U) != 0U)
            delete((void*)h);
        return (void*)h;
    }

    internal static unsafe void* DestroyPage(cat.Pages.Page* h, uint flags)
    {
        PageDestructor(h);
        if ((flags & 1U) != 0U)
            delete((void*)h);
        return (void*)h;
    }

    internal static unsafe void* DestroyFtxtSource(cat.Ftxt_Source* h, uint flags)
    {
        FtxtSourceDestructor(h);
        if ((flags & 1U) != 0U)
            delete((void*)h);
        return (void*)h;
    }

    internal static unsafe void* DestroyCharSet(cat.CharSet* h, uint flags)
    {
        CharSetDestructor(h);
        if ((flags & 1U) != 0U)
            delete((void*)h);
        return (void*)h;
    }

    internal static unsafe void* DestroyNode(cat.Rexp0.Node* h, uint flags)
    {
        NodeDestructor(h);
        if ((flags & 1U) != 0U)
            delete((void*)h);
        return (void*)h;
    }

    internal static unsafe void* DestroyGroup(cat.Rexp0.Group* h, uint flags)
    {
        GroupDestructor(h);
        if ((flags & 1U) != 0U)
            delete((void*)h);
        return (void*)h;
    }

    internal static unsafe void* DestroyLookBehind(cat.Rexp0.LookBehind* h, uint flags)
    {
        LookBehindDestructor(h);
        if ((flags & 1U) != 0U)
            delete((void*)h);
        return (void*)h;
    }

    internal static unsafe void* DestroyNodeState(cat.Rexp0_It.NodeState* h, uint flags)
    {
        NodeStateDestructor(h);
        if ((flags & 1U) != 0U)
            delete((void*)h);
        return (void*)h;
    }

    /// <summary>
    /// Assignment copies only the base part and returns the destination.
    /// </summary>
    [SpecialName]
    internal static unsafe cat.Rexp0_It.NodeState* AssignNodeState(cat.Rexp0_It.NodeState* h, cat.Rexp0_It.NodeState* param1)
    {
        CopyNodeStateBase((cat.NodeStateBase*)h, (cat.NodeStateBase*)param1);
        return h;
    }

    internal static unsafe void* DestroyNode(cat.Rexp1.Node* h, uint flags)
    {
        NodeDestructor(h);
        if ((flags & 1U) != 0U)
            delete((void*)h);
        return (void*)h;
    }

    /// <summary>
    /// Tears down the container embedded at offset 4; nothing else in the array is released here.
    /// </summary>
    internal static unsafe void AttArrDestructor(cat.Data.AttArr* h)
    {
        ContainerDestructor((cat.Container*)((byte*)h + 4));
    }

    /// <summary>
    /// The item list at offset 16 is the only member torn down.
    /// </summary>
    internal static unsafe void TxtItemsDestructor(cat.Pages.TxtItems* h)
    {
        ItemListDestructor((cat.ItemList*)((byte*)h + 16));
    }

    /// <summary>
    /// The item list at offset 20 is the only member torn down.
    /// </summary>
    internal static unsafe void WordsDestructor(cat.Pages.Words* h)
    {
        ItemListDestructor((cat.ItemList*)((byte*)h + 20));
    }

    /// <summary>
    /// The location at offset 16 is the only member torn down.
    /// </summary>
    internal static unsafe void LogoDestructor(cat.Pages.Logo* h)
    {
        LocationDestructor((cat.Location*)((byte*)h + 16));
    }

    /// <summary>
    /// The item list at offset 8 is the only member torn down.
    /// </summary>
    internal static unsafe void LookBehindDestructor(cat.Rexp0.LookBehind* h)
    {
        ItemListDestructor((cat.ItemList*)((byte*)h + 8));
    }

    /// <summary>
    /// The string at offset 4 is the only member torn down.
    /// </summary>
    internal static unsafe void NodeDestructor(cat.Rexp1.Node* h)
    {
        StrDestructor((cat.Mem.Str*)((byte*)h + 4));
    }

    [SpecialName]
    internal static unsafe cat.Layout* AssignLayout(cat.Layout* h, cat.Layout* param1)
    {
        CopyLayoutBase((cat.LayoutBase*)h, (cat.LayoutBase*)param1);
        return h;
    }

    /// <summary>
    /// A null source counts as length 0, and any result that is not positive empties the string.
    /// Otherwise the buffer is sized to the converted length, the terminated source is converted,
    /// and the length is set.
    /// </summary>
    internal static unsafe ATL.CString* AssignString(ATL.CString* pIn, ushort* pszSrc)
    {
        int nLength = pszSrc != null ? GetUtf8Length(pszSrc) : 0;
        if (nLength > 0)
        {
            sbyte* pszBuffer = PrepareBuffer((ATL.CSimpleString*)pIn, nLength);
            ConvertToUtf8(pszBuffer, nLength, pszSrc, -1);
            SetLength((ATL.CSimpleString*)pIn, nLength);
        }
        else
        {
            EmptyString((ATL.CSimpleString*)pIn);
        }
        return pIn;
    }

    /// <summary>
    /// Passing -1 as the source length makes the measured size include the terminator. The
    /// subtraction removes it; for example, "abc" measures 4 and returns 3.
    /// </summary>
    internal static unsafe int GetUtf8Length(ushort* pszSource)
    {
        return WideCharToMultiByte(GetCodePage(), 0U, pszSource, -1, null, 0, null, null) - 1;
    }

    /// <summary>
    /// Returns an empty tag whose type picks the scalar DestroyIntRange overload, the one that does
    /// no per-element work.
    /// </summary>
    internal static unsafe std._Scalar_ptr_iterator_tag GetIteratorCategory(int** param0, int** param1)
    {
        std._Scalar_ptr_iterator_tag scalarPtrIteratorTag = default;
        return scalarPtrIteratorTag;
    }

    /// <summary>
    /// Int elements need no destructor, so destroying a range of them is a no-op.
    /// </summary>
    internal static unsafe void DestroyIntRange(int* _First, int* _Last, std.NativeBufferOne* _Al, std._Scalar_ptr_iterator_tag param3)
    {
    }

    /// <summary>
    /// Records get the nonscalar tag, which selects the overload that destroys each element.
    /// </summary>
    internal static unsafe std._Nonscalar_ptr_iterator_tag GetIteratorCategory(std.NativeRecord** param0,
        std.NativeRecord** param1)
    {
        std._Nonscalar_ptr_iterator_tag nonscalarPtrIteratorTag = default;
        return nonscalarPtrIteratorTag;
    }

    /// <summary>
    /// Walks the range in 28-byte steps and destroys each record in place. The block itself is
    /// freed afterwards in one piece by ReleaseRecords.
    /// </summary>
    internal static unsafe void DestroyRecordRange(std.NativeRecord* _First,
        std.NativeRecord* _Last, std.NativeBufferTwo* _Al, std._Nonscalar_ptr_iterator_tag param3)
    {
        while (_First != _Last)
        {
            DestroyRecord(_Al, _First);
            _First = (std.NativeRecord*)((byte*)_First + 28);
        }
    }

    internal static unsafe void* DestroyAlt(cat.Fuz.Alt* h, uint flags)
    {
        AltDestructor(h);
        if ((flags & 1U) != 0U)
            delete((void*)h);
        return (void*)h;
    }

    internal static unsafe void DestroyRecord(std.NativeBufferTwo* h, std.NativeRecord* _Ptr)
    {
        DestroyRecord(_Ptr);
    }

    /// <summary>
    /// Passes flags 0, so the record's destructor runs but its memory is not freed. That memory
    /// belongs to the array's block.
    /// </summary>
    internal static unsafe void DestroyRecord(std.NativeRecord* _Ptr)
    {
        DeleteRecord(_Ptr, 0U);
    }

    internal static unsafe void* DeleteRecord(std.NativeRecord* h, uint flags)
    {
        RecordDestructor(h);
        if ((flags & 1U) != 0U)
            delete((void*)h);
        return (void*)h;
    }

    /// <summary>
    /// A fixed code page passed to every WideCharToMultiByte call here.
    /// </summary>
    internal static uint GetCodePage()
    {
        return 3U;
    }

    /// <summary>
    /// Strings are grouped in blocks of sixteen: block (id &gt;&gt; 4) + 1, entry id &amp; 15. For
    /// example, id 35 selects block 3 and entry 3.
    /// </summary>
    internal static unsafe ATL.ATLSTRINGRESOURCEIMAGE* FindStringResource(HINSTANCE__* hInstance, uint id,
        ushort wLanguage)
    {
        HRSRC__* resource = FindResourceExA(hInstance, 6, (ushort)((id >> 4) + 1U), wLanguage);
        return resource == null ? null : LockStringResource(hInstance, resource, id);
    }

    internal static unsafe ATL.ATLSTRINGRESOURCEIMAGE* LockStringResource(HINSTANCE__* hInstance, HRSRC__* hResource,
        uint id)
    {
        // Load or lock failure makes the lookup return null, which callers treat as no string.
        void* ptr = LoadResource(hInstance, hResource);
        if (ptr == null)
            return null;
        ATL.ATLSTRINGRESOURCEIMAGE* image = (ATL.ATLSTRINGRESOURCEIMAGE*)LockResource(ptr);
        if (image == null)
            return null;
        ATL.ATLSTRINGRESOURCEIMAGE* imageEnd = (ATL.ATLSTRINGRESOURCEIMAGE*)((byte*)image + (int)SizeofResource(hInstance, hResource));
        // Skips (id & 15) entries, each 2 bytes of count plus 2 bytes per character, and stops
        // early at the block's end. For example, skipping an entry of 5 characters advances 12
        // bytes.
        for (uint index = id & 15U; index > 0U && image < imageEnd; --index)
            image = (ATL.ATLSTRINGRESOURCEIMAGE*)((byte*)image + (*(ushort*)image * 2 + 2));
        // Running past the block, or landing on an entry of length 0, both report no string.
        return image >= imageEnd || *(ushort*)image == 0
            ? null
            : image;
    }

    /// <summary>
    /// Same block and entry arithmetic as the language-specific overload, without choosing a
    /// language.
    /// </summary>
    internal static unsafe ATL.ATLSTRINGRESOURCEIMAGE* FindStringResource(HINSTANCE__* hInstance, uint id)
    {
        HRSRC__* resource = FindResourceA(hInstance, (ushort)((id >> 4) + 1U), 6);
        return resource == null ? null : LockStringResource(hInstance, resource, id);
    }

    /// <summary>
    /// Records the owning container in the first field and returns the same object.
    /// </summary>
    internal static unsafe std._Aux_cont* InitAuxContainer(std._Aux_cont* h, std._Container_base_aux* _Pcont)
    {
        *(std._Container_base_aux**)h = _Pcont;
        return h;
    }

    internal static unsafe void delete(void* h, void* p)
    {
    }

    internal static unsafe std._Container_base_aux* GetContainerBase(std._Container_base_aux* h)
    {
        return h;
    }

    internal static unsafe CDDInterface.CBlob* Allocate(std.StdFacetA* h, uint _Count)
    {
        return AllocateBlobs(_Count, null);
    }

    /// <summary>
    /// The message characters come from the record embedded at offset 12 of the error object.
    /// </summary>
    internal static unsafe sbyte* GetErrorMessage(std.logic_error* h)
    {
        sbyte* psz = GetRecordChars((std.NativeRecord*)((byte*)h + 12));
        return psz;
    }

    /// <summary>
    /// The constant is always returned. 536870911 blobs of 8 bytes stay within 32 bits.
    /// </summary>
    internal static unsafe uint GetMaxBlobCount(std.StdFacetA* h)
    {
        uint maxCount = 536870911U;
        return 0U < maxCount ? maxCount : 1U;
    }

    internal static unsafe uint GetMaxBlobVectorSize(std.BlobVector* h)
    {
        return GetMaxBlobCount((std.StdFacetA*)((byte*)h + 8));
    }

    internal static unsafe void DeallocateAuxContainers(std.AuxAllocator* h, std._Aux_cont* _Ptr, uint count)
    {
        delete((void*)_Ptr);
    }

    internal static unsafe void ReleaseContainerBase(std._Container_base_aux* h)
    {
    }

    internal static unsafe void DeallocateBlobs(std.StdFacetA* h, CDDInterface.CBlob* _Ptr, uint count)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// Walks the range in 8-byte steps; each per-blob destroy does nothing, so only the loop runs.
    /// </summary>
    internal static unsafe void DestroyBlobRange(CDDInterface.CBlob* _First, CDDInterface.CBlob* _Last,
        std.StdFacetA* _Al, std._Nonscalar_ptr_iterator_tag param3)
    {
        while (_First != _Last)
        {
            DestroyBlob(_Al, _First);
            _First = (CDDInterface.CBlob*)((byte*)_First + 8);
        }
    }

    internal static unsafe void DestroyBlobRange(std.BlobVector* h, CDDInterface.CBlob* _First, CDDInterface.CBlob* _Last)
    {
        DestroyBlobRange(_First, _Last, (std.StdFacetA*)((byte*)h + 8));
    }

    /// <summary>
    /// Returns the given address unchanged; the size is ignored and no memory is allocated.
    /// </summary>
    internal static unsafe void* @new(uint param0, void* _Where)
    {
        void* ptr = _Where;
        return ptr;
    }

    internal static unsafe void ConstructBlob(std.StdFacetA* h, CDDInterface.CBlob* _Ptr, CDDInterface.CBlob* _Val)
    {
        ConstructBlob(_Ptr, _Val);
    }

    /// <summary>
    /// Blobs need no per-element cleanup.
    /// </summary>
    internal static unsafe void DestroyBlob(CDDInterface.CBlob* _Ptr)
    {
    }

    internal static unsafe void DestroyBlob(std.StdFacetA* h, CDDInterface.CBlob* _Ptr)
    {
        DestroyBlob(_Ptr);
    }

    /// <summary>
    /// Blobs get the nonscalar tag, so their ranges go through the per-element loop.
    /// </summary>
    internal static unsafe std._Nonscalar_ptr_iterator_tag GetIteratorCategory(CDDInterface.CBlob** param0,
        CDDInterface.CBlob** param1)
    {
        std._Nonscalar_ptr_iterator_tag nonscalarPtrIteratorTag = default;
        return nonscalarPtrIteratorTag;
    }

    /// <summary>
    /// Fills _Count copies of _Val starting at _Ptr, then returns the address just past them. For
    /// example, a count of 3 returns _Ptr + 24.
    /// </summary>
    internal static unsafe CDDInterface.CBlob* InsertBlobs(std.BlobVector* h, CDDInterface.CBlob* _Ptr, uint _Count,
        CDDInterface.CBlob* _Val)
    {
        FillBlobs(_Ptr, _Count, _Val, (std.StdFacetA*)((byte*)h + 8));
        return (CDDInterface.CBlob*)((byte*)_Ptr + (int)(_Count * 8U));
    }

    /// <summary>
    /// Count is (last − first) / 8; for example, 24 bytes hold 3 blobs.
    /// </summary>
    internal static unsafe uint GetBlobCount(std.BlobVector* h)
    {
        return (uint)((*(int*)((byte*)h + 16) - *(int*)((byte*)h + 12)) >> 3);
    }

    /// <summary>
    /// The address is first + _Pos × 8; for example, position 2 is 16 bytes past first. An index
    /// not below the count is reported through _invalid_parameter_noinfo.
    /// </summary>
    internal static unsafe CDDInterface.CBlob* GetBlobAt(std.BlobVector* h, uint _Pos)
    {
        if (_Pos >= GetBlobCount(h))
            _invalid_parameter_noinfo();
        return (CDDInterface.CBlob*)(*(byte**)((byte*)h + 12) + (int)(_Pos * 8U));
    }
}
