/*
 * COM-visible address interface with a fixed Guid. Each operation appears twice: once with object
 * parameters for late-bound callers and once with typed Interp, RID, DGraph and Pages. Each
 * overload carries its own DispId, so late-bound callers can reach each one separately.
 */
using Zendelor.DCat.Interop;
using Zendelor.DCore.Interop;
using Zendelor.DRecoResult.Interop;
using Zendelor.DRID.Interop;
using Zendelor.LibDGraph2.Interop;
using Zendelor.Verify.Interop;
using System;
using System.Runtime.InteropServices;

namespace DContextEngine.Finders
{
    [Guid("88B6DCBF-ED0E-4355-992F-DDCD5FC92168")]
    public interface _Address
    {
        [DispId(1)]
        RID ProcessFreetext(object tcl, object rid, object cfg, object Dft);
        [DispId(2)]
        RID ProcessFreetext(Interp tcl, RID rid, DGraph cfg, Pages Dft);
        [DispId(5)]
        RID ProcessRid(object tcl, object rid, object cfg);
        [DispId(6)]
        RID ProcessRid(Interp tcl, RID rid, DGraph cfg);
        [DispId(7)]
        object Terminate(object tcl);
        [DispId(8)]
        object Terminate(Interp tcl);
    }
}
