/*
 * Native text-engine structures get init, release, copy and assign routines that work on raw
 * pointers. The Free routines that take a pointer and flags release an object's contents, and also
 * delete its storage when bit 0 of flags is set. Copy and assign routines walk a structure at
 * fixed byte offsets. They hand embedded members to their own routines and copy plain words
 * directly, so CopyRexpIterator builds on CopyNodeState, CopyRexp0 and CopyDx. Page lookups
 * bounds-check indices and return null. Three routines keep a managed Stream reachable through a
 * GCHandle stored in a native slot.
 */
using global::System;
using global::System.IO;
using global::System.Runtime.InteropServices;
using global::BRAROZO.X4D.CAT.Internal;
#pragma warning disable 1591

internal partial class Module1
{
  /// <summary>
  /// Releases the contents through avz, then deletes the storage only if bit 0 of flags is set.
  /// With flags 0 the memory stays allocated, for an object held inside another. The address passed
  /// in is returned either way.
  /// </summary>
  internal static unsafe void* FreeNodeState(TextEngine.Rexp0_It.NodeState* state, uint flags)
  {
    avz(state);
    if ((flags & 1u) != 0u) delete(state);
    return state;
  }

  /// <summary>
  /// Same release-then-optional-delete rule, with awb releasing the contents.
  /// </summary>
  internal static unsafe void* FreeMatchState(TextEngine.Rexp0_Match.State* state, uint flags)
  {
    awb(state);
    if ((flags & 1u) != 0u) delete(state);
    return state;
  }

  /// <summary>
  /// Passes both pointers to vm, viewed as LevState. CloneSimpleStates reaches the target through
  /// CopyLevState instead.
  /// </summary>
  internal static unsafe TextEngine.Lev1.SimpleStates* AssignSimpleStates(TextEngine.Lev1.SimpleStates* target, TextEngine.Lev1.SimpleStates* source)
  {
    vm((TextEngine.Lev1.LevState*)target, (TextEngine.Lev1.LevState*)source);
    return target;
  }

  /// <summary>
  /// Copies member by member: awp on the part at offset 0, auh on the character buffer at 12, and
  /// the int at 24 as a raw word. These offsets must match the native layout, so a layout change
  /// means updating every offset here.
  /// </summary>
  internal static unsafe TextEngine.Lev1.LevState* CopyLevState(TextEngine.Lev1.LevState* target, TextEngine.Lev1.LevState* source)
  {
    byte* dst = (byte*)target;
    byte* src = (byte*)source;
    awp((TextEngine.eu*)dst, (TextEngine.eu*)src);
    auh((TextEngine.CharBuffer*)(dst + 12), (TextEngine.CharBuffer*)(src + 12));
    *(int*)(dst + 24) = *(int*)(src + 24);
    return target;
  }

  /// <summary>
  /// Relies on SimpleStates starting with a LevState; only what CopyLevState copies reaches target.
  /// </summary>
  internal static unsafe TextEngine.Lev1.SimpleStates* CloneSimpleStates(TextEngine.Lev1.SimpleStates* target, TextEngine.Lev1.SimpleStates* source)
  {
    CopyLevState((TextEngine.Lev1.LevState*)target, (TextEngine.Lev1.LevState*)source);
    return target;
  }

  internal static unsafe void SeekStream(CatStream* stream, long pos, int seekMode)
  {
  }

  internal static unsafe uint GetStreamPosition(CatStream* stream, int mode)
  {
    return 0u;
  }

  /// <summary>
  /// The result of bef is an exclusive upper bound: with 3 pages, uPage 0 to 2 resolve and 3
  /// returns null instead of reading past the end.
  /// </summary>
  internal static unsafe TextEngine.Pages.Page* GetPage(TextEngine.Pages* oPages, uint uPage)
  {
    if (uPage >= bef(oPages)) return null;
    return anf(oPages, uPage);
  }

  /// <summary>
  /// Checks both levels before reading memory: the page index against bef, then the bar index
  /// against bec on that page. Either failing returns null, so callers must test for null.
  /// </summary>
  internal static unsafe TextEngine.Pages.BarReco* GetBarReco(TextEngine.Pages* oPages, uint uPage, uint uBarReco)
  {
    if (uPage >= bef(oPages)) return null;
    TextEngine.Pages.Page* page = anf(oPages, uPage);
    if (uBarReco >= bec(page)) return null;
    return anc(page, uBarReco);
  }

  /// <summary>
  /// Note that uReco comes before uPage in this lookup. A null reco returns null. uChr is then
  /// checked against aut of the reco's character list, taken from beb, before the read.
  /// </summary>
  internal static unsafe TextEngine.Fuz.FuzChar* GetChrFromReco(TextEngine.Pages* oPages, uint uReco, uint uPage, uint uChr)
  {
    TextEngine.Pages.Reco* reco = vw(oPages, uReco, uPage);
    if (reco == null) return null;
    if (uChr >= aut(beb(reco))) return null;
    return bea(beb(reco), uChr);
  }

  /// <summary>
  /// Copies in four steps: axz at offset 0, ast at 12, adk on the Data at 24, then the int at 32 as
  /// a raw word.
  /// </summary>
  internal static unsafe TextEngine.Pages* CopyPages(TextEngine.Pages* target, TextEngine.Pages* source)
  {
    byte* dst = (byte*)target;
    byte* src = (byte*)source;
    axz((TextEngine.et*)dst, (TextEngine.et*)src);
    ast((TextEngine.ed*)(dst + 12), (TextEngine.ed*)(src + 12));
    adk((TextEngine.Data*)(dst + 24), (TextEngine.Data*)(src + 24));
    *(int*)(dst + 32) = *(int*)(src + 32);
    return target;
  }

  /// <summary>
  /// Narrows the native count to int, allocates the array once and converts each element by index.
  /// An empty native list gives an empty array, not null.
  /// </summary>
  internal static unsafe string[] ReadStringArray(TextEngine.ea* oRes)
  {
    int count = (int)NarrowSize(alh(oRes));
    string[] result = new string[count];
    for (int i = 0; i < count; i++)
      result[i] = Util.Cvt(agj(aya(oRes, (uint)i)));
    return result;
  }

  /// <summary>
  /// Allocates a GCHandle with no target and stores it as an int in the slot's first four bytes.
  /// The handle keeps any target set later reachable until FreeGCHandle runs, so each allocation
  /// needs a matching free.
  /// </summary>
  [System.Diagnostics.DebuggerStepThrough]
  internal static unsafe StreamSlot* AllocGCHandle(StreamSlot* slot)
  {
    IntPtr handle = (IntPtr)GCHandle.Alloc(null);
    *(int*)slot = (int)handle.ToPointer();
    return slot;
  }

  /// <summary>
  /// Rebuilds the handle from the stored int, frees it and zeroes the slot. The slot must be
  /// allocated again before it is retargeted or freed.
  /// </summary>
  [System.Diagnostics.DebuggerStepThrough]
  internal static unsafe void FreeGCHandle(StreamSlot* slot)
  {
    GCHandle handle = (GCHandle)new IntPtr(*(int*)slot);
    handle.Free();
    *(int*)slot = 0;
  }

  /// <summary>
  /// Needs AllocGCHandle to have run on this slot, because the handle is rebuilt from the stored
  /// int.
  /// </summary>
  [System.Diagnostics.DebuggerStepThrough]
  internal static unsafe StreamSlot* SetGCHandleTarget(StreamSlot* slot, Stream stream)
  {
    GCHandle handle = (GCHandle)new IntPtr(*(int*)slot);
    handle.Target = stream;
    return slot;
  }

  /// <summary>
  /// The Box cast works because the logo begins with a Box. The text buffer at offset 16 is
  /// initialized after it.
  /// </summary>
  internal static unsafe TextEngine.Pages.Logo* InitLogo(TextEngine.Pages.Logo* logo)
  {
    aqm((TextEngine.Box*)logo);
    aab((TextEngine.TextBuffer*)((byte*)logo + 16));
    return logo;
  }

  /// <summary>
  /// Same shape as InitLogo, but offset 16 holds a character buffer initialized through aip.
  /// </summary>
  internal static unsafe TextEngine.Pages.TxtItems* InitTxtItems(TextEngine.Pages.TxtItems* items)
  {
    aqm((TextEngine.Box*)items);
    aip((TextEngine.CharBuffer*)((byte*)items + 16));
    return items;
  }

  /// <summary>
  /// True only when every bit of oTest is also set in oOptions. If oTest has two flags and oOptions
  /// only one, the masked value differs and the result is false. An oTest of zero always gives
  /// true.
  /// </summary>
  internal static bool HasOptions(RexpCompileOpts oOptions, RexpCompileOpts oTest)
  {
    return (oOptions & oTest) == oTest;
  }

  /// <summary>
  /// Resets through avx with details viewed as an Rexp0_It, the same routine FreeRexpIterator uses,
  /// so match details are torn down as an iterator.
  /// </summary>
  internal static unsafe void ResetMatchDetails(TextEngine.Rexp0_MatchDetails* details)
  {
    avx((TextEngine.Rexp0_It*)details);
  }

  /// <summary>
  /// Relies on match details starting with the iterator layout.
  /// </summary>
  internal static unsafe TextEngine.Rexp0_MatchDetails* CopyMatchDetails(TextEngine.Rexp0_MatchDetails* target, TextEngine.Rexp0_MatchDetails* source)
  {
    CopyRexpIterator((TextEngine.Rexp0_It*)target, (TextEngine.Rexp0_It*)source);
    return target;
  }

  /// <summary>
  /// Copies at fixed offsets: the leading int, four States blocks through bfk, the node state, a
  /// character buffer, two bit arrays, the low flag bits, an embedded Rexp0, the Ftxt at 416, the
  /// regex parameters, the offset result and the trailing ge. Changes to CopyNodeState, CopyRexp0
  /// or CopyDx change this copy too.
  /// </summary>
  internal static unsafe TextEngine.Rexp0_It* CopyRexpIterator(TextEngine.Rexp0_It* target, TextEngine.Rexp0_It* source)
  {
    byte* dst = (byte*)target;
    byte* src = (byte*)source;
    *(int*)dst = *(int*)src;
    bfk((TextEngine.Rexp0_It.States*)(dst + 8), (TextEngine.Rexp0_It.States*)(src + 8));
    bfk((TextEngine.Rexp0_It.States*)(dst + 88), (TextEngine.Rexp0_It.States*)(src + 88));
    bfk((TextEngine.Rexp0_It.States*)(dst + 168), (TextEngine.Rexp0_It.States*)(src + 168));
    CopyNodeState((TextEngine.Rexp0_It.NodeState*)(dst + 248), (TextEngine.Rexp0_It.NodeState*)(src + 248));
    auh((TextEngine.CharBuffer*)(dst + 260), (TextEngine.CharBuffer*)(src + 260));
    air((TextEngine.BitArr*)(dst + 272), (TextEngine.BitArr*)(src + 272));
    air((TextEngine.BitArr*)(dst + 296), (TextEngine.BitArr*)(src + 296));
    // Only the low three flag bits come from source; target keeps its higher bits. Example: target
    // 40 and source 6 give (40 & ~7) | (6 & 7) = 40 | 6 = 46.
    int* flags = (int*)(dst + 320);
    *flags = (*flags & ~7) | (*(int*)(src + 320) & 7);
    CopyRexp0((TextEngine.Rexp0*)(dst + 324), (TextEngine.Rexp0*)(src + 324));
    aui((Ftxt*)(dst + 416), (Ftxt*)(src + 416));
    wo((TextEngine.Rexp0_It.RegexPar*)(dst + 764), (TextEngine.Rexp0_It.RegexPar*)(src + 764));
    CopyDx((TextEngine.OffsetResult*)(dst + 988), (TextEngine.OffsetResult*)(src + 988));
    bfk((TextEngine.Rexp0_It.States*)(dst + 1000), (TextEngine.Rexp0_It.States*)(src + 1000));
    bfj((TextEngine.ge*)(dst + 1080), (TextEngine.ge*)(src + 1080));
    return target;
  }

  internal static unsafe TextEngine.Rexp0_It.NodeState* CopyNodeState(TextEngine.Rexp0_It.NodeState* target, TextEngine.Rexp0_It.NodeState* source)
  {
    beo((TextEngine.gc*)target, (TextEngine.gc*)source);
    return target;
  }

  /// <summary>
  /// Copies the string at offset 0, then seven members between offsets 4 and 76 through their own
  /// routines, then part of the flag word at 88.
  /// </summary>
  internal static unsafe TextEngine.Rexp0* CopyRexp0(TextEngine.Rexp0* target, TextEngine.Rexp0* source)
  {
    byte* dst = (byte*)target;
    byte* src = (byte*)source;
    amn((TextEngine.Memory.Str*)dst, (TextEngine.Memory.Str*)src);
    bel((TextEngine.fd*)(dst + 4), (TextEngine.fd*)(src + 4));
    bem((TextEngine.fe*)(dst + 16), (TextEngine.fe*)(src + 16));
    ast((TextEngine.ed*)(dst + 28), (TextEngine.ed*)(src + 28));
    auh((TextEngine.CharBuffer*)(dst + 40), (TextEngine.CharBuffer*)(src + 40));
    ben((TextEngine.ff*)(dst + 52), (TextEngine.ff*)(src + 52));
    bfi((TextEngine.fg*)(dst + 64), (TextEngine.fg*)(src + 64));
    bfi((TextEngine.fg*)(dst + 76), (TextEngine.fg*)(src + 76));
    // Only the low four bits come from source: target 0x30 and source 0x0B give 0x30 | 0x0B =
    // 0x3B.
    int* flags = (int*)(dst + 88);
    *flags = (*flags & ~15) | (*(int*)(src + 88) & 15);
    return target;
  }

  internal static unsafe TextEngine.OffsetResult* CopyDx(TextEngine.OffsetResult* target, TextEngine.OffsetResult* source)
  {
    bep((TextEngine.ee*)target, (TextEngine.ee*)source);
    return target;
  }

  /// <summary>
  /// Copies the part at offset 0 through bej, then only bit 0 of the int at offset 12, keeping
  /// target's other bits: source 3 into target 4 gives 5.
  /// </summary>
  internal static unsafe TextEngine.CharSet_Xpands* CopyCharSetXpands(TextEngine.CharSet_Xpands* target, TextEngine.CharSet_Xpands* source)
  {
    bej((TextEngine.fi*)target, (TextEngine.fi*)source);
    int* flags = (int*)((byte*)target + 12);
    *flags = (*flags & ~1) | (*(int*)((byte*)source + 12) & 1);
    return target;
  }

  internal static unsafe void* FreeRexp0(TextEngine.Rexp0* rexp, uint flags)
  {
    asd(rexp);
    if ((flags & 1u) != 0u) delete(rexp);
    return rexp;
  }

  /// <summary>
  /// Resets through ResetMatchDetails, then deletes only when bit 0 of flags is set.
  /// </summary>
  internal static unsafe void* FreeMatchDetails(TextEngine.Rexp0_MatchDetails* details, uint flags)
  {
    ResetMatchDetails(details);
    if ((flags & 1u) != 0u) delete(details);
    return details;
  }

  internal static unsafe void* FreeRexpIterator(TextEngine.Rexp0_It* iterator, uint flags)
  {
    avx(iterator);
    if ((flags & 1u) != 0u) delete(iterator);
    return iterator;
  }

  /// <summary>
  /// Clears through avw on details viewed as an iterator, and returns the same pointer.
  /// </summary>
  internal static unsafe TextEngine.Rexp0_MatchDetails* ClearRexpIterator(TextEngine.Rexp0_MatchDetails* details)
  {
    avw((TextEngine.Rexp0_It*)details);
    return details;
  }

  internal static unsafe void ClearPathMap(TextEngine.Ctrl_PathMap* map)
  {
    bio((TextEngine.hb*)map);
  }

  internal static unsafe void* FreeTabMatch(TextEngine.Database.TabMatch* match, uint flags)
  {
    bhm(match);
    if ((flags & 1u) != 0u) delete(match);
    return match;
  }

  internal static unsafe void* FreeTabMatchCol(TextEngine.Database.TabMatch.MatchCol* col, uint flags)
  {
    bhh(col);
    if ((flags & 1u) != 0u) delete(col);
    return col;
  }

  /// <summary>
  /// Releases only the member at offset 4. FreeTabKeyCol calls this first and then deletes if bit 0
  /// of flags is set.
  /// </summary>
  internal static unsafe void ReleaseTabKeyCol(TextEngine.Database.TabMatch.KeyCol* col)
  {
    asf((TextEngine.Memory.bb*)((byte*)col + 4));
  }

  internal static unsafe void* FreeTabKeyCol(TextEngine.Database.TabMatch.KeyCol* col, uint flags)
  {
    ReleaseTabKeyCol(col);
    if ((flags & 1u) != 0u) delete(col);
    return col;
  }

  /// <summary>
  /// Releases only the character buffer at offset 12. The same aga routine releases the buffer at
  /// offset 4 of a Viterbi state.
  /// </summary>
  internal static unsafe void ReleaseFtxtConstraint(TextEngine.Ftxt_Selector.Constraint* constraint)
  {
    aga((TextEngine.CharBuffer*)((byte*)constraint + 12));
  }

  internal static unsafe void* FreeFtxtConstraint(TextEngine.Ftxt_Selector.Constraint* constraint, uint flags)
  {
    ReleaseFtxtConstraint(constraint);
    if ((flags & 1u) != 0u) delete(constraint);
    return constraint;
  }

  /// <summary>
  /// Releases only the member at offset 32.
  /// </summary>
  internal static unsafe void ReleaseFtxtAuxMatch(TextEngine.Ftxt_Selector.AuxMatch* match)
  {
    atr((TextEngine.dy*)((byte*)match + 32));
  }

  internal static unsafe void* FreeFtxtAuxMatch(TextEngine.Ftxt_Selector.AuxMatch* match, uint flags)
  {
    ReleaseFtxtAuxMatch(match);
    if ((flags & 1u) != 0u) delete(match);
    return match;
  }

  internal static unsafe void* FreeFtxtSubSelector(TextEngine.Ftxt_Selector.SubSelector* selector, uint flags)
  {
    xg(selector);
    if ((flags & 1u) != 0u) delete(selector);
    return selector;
  }

  /// <summary>
  /// Views the key match as a PageState, so its layout must begin with one.
  /// </summary>
  internal static unsafe void ReleaseFtxtKeyMatch(TextEngine.Ftxt_KeyMatch* match)
  {
    asi((TextEngine.PageState*)match);
  }

  internal static unsafe void* FreeFtxtKeyMatch(TextEngine.Ftxt_KeyMatch* match, uint flags)
  {
    ReleaseFtxtKeyMatch(match);
    if ((flags & 1u) != 0u) delete(match);
    return match;
  }

  internal static unsafe void* FreePathMapItem(TextEngine.Ctrl_PathMap.Item* item, uint flags)
  {
    xl(item);
    if ((flags & 1u) != 0u) delete(item);
    return item;
  }

  /// <summary>
  /// bis here and bir in ReleaseGraph act on the same hc view of the graph.
  /// </summary>
  internal static unsafe TextEngine.Math.Graph* InitGraph(TextEngine.Math.Graph* graph)
  {
    bis((TextEngine.hc*)graph);
    return graph;
  }

  internal static unsafe void ReleaseGraph(TextEngine.Math.Graph* graph)
  {
    bir((TextEngine.hc*)graph);
  }

  internal static unsafe void ReleaseViterbiState(TextEngine.Math.Viterbi.State* state)
  {
    aga((TextEngine.CharBuffer*)((byte*)state + 4));
  }

  internal static unsafe void* FreeViterbiState(TextEngine.Math.Viterbi.State* state, uint flags)
  {
    ReleaseViterbiState(state);
    if ((flags & 1u) != 0u) delete(state);
    return state;
  }

  /// <summary>
  /// Initializes with the one-argument biz; CopyGraphNode uses the two-argument biz.
  /// </summary>
  internal static unsafe TextEngine.Math.Graph.Node* InitGraphNode(TextEngine.Math.Graph.Node* node)
  {
    biz((TextEngine.he*)node);
    return node;
  }

  internal static unsafe void ReleaseGraphNode(TextEngine.Math.Graph.Node* node)
  {
    bja((TextEngine.he*)node);
  }

  internal static unsafe void* FreeGraphNode(TextEngine.Math.Graph.Node* node, uint flags)
  {
    ReleaseGraphNode(node);
    if ((flags & 1u) != 0u) delete(node);
    return node;
  }

  internal static unsafe TextEngine.Math.Graph.Node* CopyGraphNode(TextEngine.Math.Graph.Node* target, TextEngine.Math.Graph.Node* source)
  {
    biz((TextEngine.he*)target, (TextEngine.he*)source);
    return target;
  }

  /// <summary>
  /// Copies the leading Rexp1.State through CopyRexp1State, then the ints at offsets 12, 16 and 20
  /// as raw words.
  /// </summary>
  internal static unsafe TextEngine.State.LocState* CopyLocState(TextEngine.State.LocState* target, TextEngine.State.LocState* source)
  {
    byte* dst = (byte*)target;
    byte* src = (byte*)source;
    CopyRexp1State((TextEngine.Rexp1.State*)dst, (TextEngine.Rexp1.State*)src);
    *(int*)(dst + 12) = *(int*)(src + 12);
    *(int*)(dst + 16) = *(int*)(src + 16);
    *(int*)(dst + 20) = *(int*)(src + 20);
    return target;
  }

  /// <summary>
  /// Same release-then-optional-delete rule, with bju releasing the contents.
  /// </summary>
  internal static unsafe void* FreeBitStrState(TextEngine.Jalnevo.MatchBitStr.State* state, uint flags)
  {
    bju(state);
    if ((flags & 1u) != 0u) delete(state);
    return state;
  }

  internal static unsafe void* FreeMemBlock(TextEngine.Memory.av* block, uint flags)
  {
    bkg(block);
    if ((flags & 1u) != 0u) delete(block);
    return block;
  }

  internal static unsafe void* FreeRexp1Info(TextEngine.Rexp1.Info* info, uint flags)
  {
    yw(info);
    if ((flags & 1u) != 0u) delete(info);
    return info;
  }

  internal static unsafe void* FreeRexp1Part(TextEngine.Rexp1.Part* part, uint flags)
  {
    yx(part);
    if ((flags & 1u) != 0u) delete(part);
    return part;
  }

  internal static unsafe void* FreeRexp1MatchState(TextEngine.Rexp1.MatchState* state, uint flags)
  {
    bji(state);
    if ((flags & 1u) != 0u) delete(state);
    return state;
  }

  internal static unsafe void* FreeSmallChr(TextEngine.Fuz.SmallChr* chr, uint flags)
  {
    bjd(chr);
    if ((flags & 1u) != 0u) delete(chr);
    return chr;
  }

  /// <summary>
  /// Assigns through bls, while CopyNodeState uses beo on the same gc view.
  /// </summary>
  internal static unsafe TextEngine.Rexp0_It.NodeState* AssignNodeState(TextEngine.Rexp0_It.NodeState* target, TextEngine.Rexp0_It.NodeState* source)
  {
    bls((TextEngine.gc*)target, (TextEngine.gc*)source);
    return target;
  }

  /// <summary>
  /// Copies the leading int raw, then the character buffer at offset 4 through the two-argument
  /// aip.
  /// </summary>
  internal static unsafe TextEngine.Math.Viterbi.State* AssignViterbiState(TextEngine.Math.Viterbi.State* target, TextEngine.Math.Viterbi.State* source)
  {
    *(int*)target = *(int*)source;
    aip((TextEngine.CharBuffer*)((byte*)target + 4), (TextEngine.CharBuffer*)((byte*)source + 4));
    return target;
  }

  /// <summary>
  /// Copies the 8-byte words at 0 and 8 and the int at 16 raw, then the column body at 20 through
  /// blq.
  /// </summary>
  internal static unsafe TextEngine.DbCore.ColumnState* AssignDbCoreRecord(TextEngine.DbCore.ColumnState* target, TextEngine.DbCore.ColumnState* source)
  {
    byte* dst = (byte*)target;
    byte* src = (byte*)source;
    *(long*)dst = *(long*)src;
    *(long*)(dst + 8) = *(long*)(src + 8);
    *(int*)(dst + 16) = *(int*)(src + 16);
    blq((TextEngine.ColumnBody*)(dst + 20), (TextEngine.ColumnBody*)(src + 20));
    return target;
  }

  /// <summary>
  /// Copies only the ints at offsets 4 and 8; the first four bytes of target stay as they were.
  /// </summary>
  internal static unsafe TextEngine.Rexp1.State* CopyRexp1State(TextEngine.Rexp1.State* target, TextEngine.Rexp1.State* source)
  {
    byte* dst = (byte*)target;
    byte* src = (byte*)source;
    *(int*)(dst + 4) = *(int*)(src + 4);
    *(int*)(dst + 8) = *(int*)(src + 8);
    return target;
  }

  internal static unsafe TextEngine.Layout* AssignLayout(TextEngine.Layout* target, TextEngine.Layout* source)
  {
    bkp((TextEngine.ft*)target, (TextEngine.ft*)source);
    return target;
  }

  /// <summary>
  /// Copies the leading int raw. AssignCxNode does the same and differs only in the routine for the
  /// Str at offset 4: adl here, afq there.
  /// </summary>
  internal static unsafe TextEngine.TextNodes.Node* CopyCxNode(TextEngine.TextNodes.Node* target, TextEngine.TextNodes.Node* source)
  {
    *(int*)target = *(int*)source;
    adl((TextEngine.Str*)((byte*)target + 4), (TextEngine.Str*)((byte*)source + 4));
    return target;
  }

  internal static unsafe TextEngine.TextNodes.Node* AssignCxNode(TextEngine.TextNodes.Node* target, TextEngine.TextNodes.Node* source)
  {
    *(int*)target = *(int*)source;
    afq((TextEngine.Str*)((byte*)target + 4), (TextEngine.Str*)((byte*)source + 4));
    return target;
  }
}
