using System.Runtime.InteropServices;
using Zendelor.DCat.Interop;

namespace DContextEngine.Finders
{
    /// <summary>
    /// COM dispatch interface; the DispId values are the late-bound contract, so renumbering or
    /// reusing one breaks existing callers. Each process method has a loosely typed object overload
    /// and a typed overload under separate ids.
    /// </summary>
    [GuidAttribute("7AC152BA-CF4B-4526-9DC7-F3F9A20AF1B2")]
    public interface _Creditor
    {
        /// <summary> Neue Signatur (1.6.09)
		/// </summary>
        [DispId(1)]
        Zendelor.DRID.Interop.RID ProcessFreetext(object tcl, object rid, object cfg, object Dft);
        // bei dieser Signatur muss tcl ggf. auch noch geholt werden

        [DispId(2)]
        Zendelor.DRID.Interop.RID ProcessFreetext(Zendelor.DCat.Interop.Interp tcl, Zendelor.DRID.Interop.RID rid, Zendelor.LibDGraph2.Interop.DGraph cfg, Zendelor.DRecoResult.Interop.Pages Dft);
        // bei dieser Signatur sind alle Daten gegeben. tcl und cfg müssen nicht geholt werden

        [DispId(5)]
        Zendelor.DRID.Interop.RID ProcessRid(object tcl, object rid, object cfg);
        // mit cfg
        [DispId(6)]
        Zendelor.DRID.Interop.RID ProcessRid(Zendelor.DCat.Interop.Interp tcl, Zendelor.DRID.Interop.RID rid, Zendelor.LibDGraph2.Interop.DGraph cfg);
    }
}
