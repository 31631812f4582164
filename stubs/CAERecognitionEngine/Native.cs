// Stand-in for the native "CAE" page-recognition engine behind the mixed-mode BRAROZO.X4D.AnalyzeEvents (067):
// its native argument types and the functions the managed wrappers call. Blocks keep the layout the wrappers read:
// a reference count (offset 24 in an element, 4 in a collection) and a vector at offset 8 of a collection whose
// begin/end words (offsets 20/24) hold 32-bit offsets of 8-byte slots; the element pointer sits at offset 4 of its slot.
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;

public struct CAEPageRecognitionArgs { }
public struct CAEReaderPar { }
public struct CAEReaderPars { }
public struct CAEPreprocessingPar { }
public struct CAEPreprocessingPars { }

public enum EAEDocumentTextMode
{
    eOnlyDocumentText = 0,
    eIgnoreDocumentText = 1,
    eMixDocumentText = 2
}

namespace std
{
    public struct ReaderParVector { }
    public struct PreprocessingParVector { }
}

public static unsafe class Native
{
    // element fields
    private const int ElemRefs = 24, ElemValue = 28, ElemChild = 32;
    // collection fields
    private const int CollRefs = 4, VecBegin = 20, VecEnd = 24, CollSlots = 32;
    // each vector gets its own range of 32-bit offsets, so a slot address names its vector and index
    private const int VectorRange = 1 << 20;

    private static readonly object s_Lock = new object();
    private static readonly Dictionary<int, IntPtr> s_Vectors = new Dictionary<int, IntPtr>();
    private static readonly Dictionary<IntPtr, string> s_Names = new Dictionary<IntPtr, string>();
    private static int s_NextVector;

    public static void* @new(uint size)
    {
        IntPtr p = Marshal.AllocHGlobal((int)size);
        // The block is zero-filled here, whereas C++ operator new leaves the memory it returns
        // uninitialised.
        Zero((byte*)p, (int)size);
        return (void*)p;
    }

    public static void delete(void* p)
    {
        if (p != null) Marshal.FreeHGlobal((IntPtr)p);
    }

    public static void _invalid_parameter_noinfo()
    {
        // This throws a managed exception that callers can catch, whereas the MSVC runtime's
        // _invalid_parameter_noinfo calls the invalid-parameter handler, which by default ends the
        // process.
        throw new ArgumentOutOfRangeException("index");
    }

    public static CAEPageRecognitionArgs* ConstructPageRecognitionArgs(CAEPageRecognitionArgs* p)
    {
        Zero((byte*)p, 108);
        CAEReaderPars* readers = ConstructReaderPars((CAEReaderPars*)@new(52u));
        AddRef((byte*)readers + CollRefs);
        *(IntPtr*)((byte*)p + ElemChild) = (IntPtr)readers;
        return p;
    }

    public static CAEReaderPar* ConstructReaderPar(CAEReaderPar* p)
    {
        Zero((byte*)p, 52);
        CAEPreprocessingPars* pars = ConstructPreprocessingPars((CAEPreprocessingPars*)@new(52u));
        AddRef((byte*)pars + CollRefs);
        *(IntPtr*)((byte*)p + ElemChild) = (IntPtr)pars;
        return p;
    }

    public static CAEPreprocessingPar* ConstructPreprocessingPar(CAEPreprocessingPar* p)
    {
        Zero((byte*)p, 60);
        return p;
    }

    public static CAEReaderPars* ConstructReaderPars(CAEReaderPars* p)
    {
        ConstructVector((byte*)p);
        return p;
    }

    public static CAEPreprocessingPars* ConstructPreprocessingPars(CAEPreprocessingPars* p)
    {
        ConstructVector((byte*)p);
        return p;
    }

    public static CAEReaderPars* GetReaderPars(CAEPageRecognitionArgs* p)
    {
        return (CAEReaderPars*)*(IntPtr*)((byte*)p + ElemChild);
    }

    public static CAEPreprocessingPars* GetPreprocessingPars(CAEReaderPar* p)
    {
        return (CAEPreprocessingPars*)*(IntPtr*)((byte*)p + ElemChild);
    }

    public static EAEDocumentTextMode GetDocumentTextMode(CAEReaderPar* p)
    {
        return (EAEDocumentTextMode)(*(int*)((byte*)p + ElemValue));
    }

    public static void SetDocumentTextMode(CAEReaderPar* p, EAEDocumentTextMode mode)
    {
        *(int*)((byte*)p + ElemValue) = (int)mode;
    }

    public static int GetPreprocessingMethod(CAEPreprocessingPar* p)
    {
        return *(int*)((byte*)p + ElemValue);
    }

    public static void SetPreprocessingMethod(CAEPreprocessingPar* p, int method)
    {
        *(int*)((byte*)p + ElemValue) = method;
    }

    public static string GetPreprocessingParName(CAEPreprocessingPar* p)
    {
        lock (s_Lock)
        {
            string name;
            return s_Names.TryGetValue((IntPtr)p, out name) ? name : "";
        }
    }

    public static void SetPreprocessingParName(CAEPreprocessingPar* p, string name)
    {
        lock (s_Lock) s_Names[(IntPtr)p] = name;
    }

    public static void* ReaderParVectorAt(std.ReaderParVector* v, uint index)
    {
        return SlotAt((byte*)v - 8, index);
    }

    public static void* PreprocessingParVectorAt(std.PreprocessingParVector* v, uint index)
    {
        return SlotAt((byte*)v - 8, index);
    }

    public static void AssignReaderPar(byte* slot, CAEReaderPar* p)
    {
        Assign(slot, (byte*)p, false);
    }

    public static void AssignPreprocessingPar(byte* slot, CAEPreprocessingPar* p)
    {
        Assign(slot, (byte*)p, true);
    }

    public static void AppendReaderPar(CAEReaderPars* pars, CAEReaderPar* p)
    {
        Append((byte*)pars, (byte*)p);
    }

    public static void AppendPreprocessingPar(CAEPreprocessingPars* pars, CAEPreprocessingPar* p)
    {
        Append((byte*)pars, (byte*)p);
    }

    public static void ClearReaderParVector(std.ReaderParVector* v)
    {
        ClearVector((byte*)v - 8, false);
    }

    public static void ClearPreprocessingParVector(std.PreprocessingParVector* v)
    {
        ClearVector((byte*)v - 8, true);
    }

    public static void ReleasePageRecognitionArgs(CAEPageRecognitionArgs* p)
    {
        if (Release((byte*)p + ElemRefs))
        {
            ReleaseReaderPars(GetReaderPars(p));
            delete(p);
        }
    }

    public static void ReleaseReaderPar(CAEReaderPar* p)
    {
        if (Release((byte*)p + ElemRefs))
        {
            ReleasePreprocessingPars(GetPreprocessingPars(p));
            delete(p);
        }
    }

    public static void ReleasePreprocessingPar(CAEPreprocessingPar* p)
    {
        if (Release((byte*)p + ElemRefs))
        {
            lock (s_Lock) s_Names.Remove((IntPtr)p);
            delete(p);
        }
    }

    public static void ReleaseReaderPars(CAEReaderPars* p)
    {
        if (Release((byte*)p + CollRefs)) FreeVector((byte*)p, false);
    }

    public static void ReleasePreprocessingPars(CAEPreprocessingPars* p)
    {
        if (Release((byte*)p + CollRefs)) FreeVector((byte*)p, true);
    }

    /// <summary>Writes the readers of the args with their text mode and preprocessing steps.</summary>
    public static byte[] SerializePageRecognitionArgs(CAEPageRecognitionArgs* p)
    {
        using (MemoryStream ms = new MemoryStream())
        using (BinaryWriter w = new BinaryWriter(ms))
        {
            w.Write(1);
            byte* readers = (byte*)GetReaderPars(p);
            int count = Count(readers);
            w.Write(count);
            for (int i = 0; i < count; i++)
            {
                CAEReaderPar* reader = (CAEReaderPar*)Element(readers, i);
                w.Write((int)GetDocumentTextMode(reader));
                byte* pars = (byte*)GetPreprocessingPars(reader);
                int parCount = Count(pars);
                w.Write(parCount);
                for (int j = 0; j < parCount; j++)
                {
                    CAEPreprocessingPar* par = (CAEPreprocessingPar*)Element(pars, j);
                    w.Write(GetPreprocessingMethod(par));
                    w.Write(GetPreprocessingParName(par));
                }
            }
            w.Flush();
            return ms.ToArray();
        }
    }

    /// <summary>Replaces the readers of the args by those of a blob written by SerializePageRecognitionArgs;
    /// a null or empty blob leaves no reader.</summary>
    public static void DeserializePageRecognitionArgs(CAEPageRecognitionArgs* p, byte[] data)
    {
        byte* readers = (byte*)GetReaderPars(p);
        ClearVector(readers, false);
        if (data == null || data.Length == 0) return;
        using (BinaryReader r = new BinaryReader(new MemoryStream(data)))
        {
            if (r.ReadInt32() != 1) throw new InvalidDataException("Unknown page recognition args version");
            int count = r.ReadInt32();
            for (int i = 0; i < count; i++)
            {
                CAEReaderPar* reader = ConstructReaderPar((CAEReaderPar*)@new(52u));
                SetDocumentTextMode(reader, (EAEDocumentTextMode)r.ReadInt32());
                int parCount = r.ReadInt32();
                for (int j = 0; j < parCount; j++)
                {
                    CAEPreprocessingPar* par = ConstructPreprocessingPar((CAEPreprocessingPar*)@new(60u));
                    SetPreprocessingMethod(par, r.ReadInt32());
                    SetPreprocessingParName(par, r.ReadString());
                    Append((byte*)GetPreprocessingPars(reader), (byte*)par);
                }
                Append(readers, (byte*)reader);
            }
        }
    }

    private static void Zero(byte* p, int size)
    {
        for (int i = 0; i < size; i++) p[i] = 0;
    }

    private static void AddRef(byte* count)
    {
        *(int*)count += 1;
    }

    private static bool Release(byte* count)
    {
        *(int*)count -= 1;
        return *(int*)count <= 0;
    }

    private static void ConstructVector(byte* coll)
    {
        Zero(coll, 52);
        lock (s_Lock)
        {
            int id = ++s_NextVector;
            s_Vectors[id] = (IntPtr)coll;
            *(int*)(coll + VecBegin) = id * VectorRange;
            *(int*)(coll + VecEnd) = id * VectorRange;
        }
    }

    private static int Count(byte* coll)
    {
        return (*(int*)(coll + VecEnd) - *(int*)(coll + VecBegin)) >> 3;
    }

    private static byte* SlotAt(byte* coll, uint index)
    {
        if (index >= (uint)Count(coll)) _invalid_parameter_noinfo();
        return (byte*)*(IntPtr*)(coll + CollSlots) + index * 8;
    }

    private static byte* Element(byte* coll, int index)
    {
        return (byte*)*(IntPtr*)(SlotAt(coll, (uint)index) + 4);
    }

    private static void Append(byte* coll, byte* elem)
    {
        int count = Count(coll);
        IntPtr slots = *(IntPtr*)(coll + CollSlots);
        slots = slots == IntPtr.Zero ? Marshal.AllocHGlobal((count + 1) * 8 + 8) : Marshal.ReAllocHGlobal(slots, (IntPtr)((count + 1) * 8 + 8));
        *(IntPtr*)(coll + CollSlots) = slots;
        *(IntPtr*)((byte*)slots + count * 8 + 4) = (IntPtr)elem;
        AddRef(elem + ElemRefs);
        *(int*)(coll + VecEnd) += 8;
    }

    // the slot address the wrapper computes carries the begin offset of its vector in its low word
    private static void Assign(byte* slot, byte* elem, bool preprocessing)
    {
        uint offset = (uint)(ulong)slot;
        IntPtr coll;
        lock (s_Lock)
        {
            if (!s_Vectors.TryGetValue((int)(offset / VectorRange), out coll)) _invalid_parameter_noinfo();
        }
        int index = (int)(offset % VectorRange) >> 3;
        byte* cell = SlotAt((byte*)coll, (uint)index) + 4;
        AddRef(elem + ElemRefs);
        byte* old = (byte*)*(IntPtr*)cell;
        *(IntPtr*)cell = (IntPtr)elem;
        ReleaseElement(old, preprocessing);
    }

    private static void ReleaseElement(byte* elem, bool preprocessing)
    {
        if (preprocessing) ReleasePreprocessingPar((CAEPreprocessingPar*)elem);
        else ReleaseReaderPar((CAEReaderPar*)elem);
    }

    private static void ClearVector(byte* coll, bool preprocessing)
    {
        int count = Count(coll);
        for (int i = 0; i < count; i++) ReleaseElement(Element(coll, i), preprocessing);
        *(int*)(coll + VecEnd) = *(int*)(coll + VecBegin);
    }

    private static void FreeVector(byte* coll, bool preprocessing)
    {
        ClearVector(coll, preprocessing);
        IntPtr slots = *(IntPtr*)(coll + CollSlots);
        if (slots != IntPtr.Zero) Marshal.FreeHGlobal(slots);
        lock (s_Lock) s_Vectors.Remove(*(int*)(coll + VecBegin) / VectorRange);
        delete(coll);
    }
}
