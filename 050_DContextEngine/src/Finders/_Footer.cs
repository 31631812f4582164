using System.Runtime.InteropServices;
using Zendelor.DCat.Interop;
using Zendelor.DCore.Interop;
using Zendelor.DRID.Interop;
using Zendelor.LibDGraph2.Interop;
using Zendelor.DRecoResult.Interop;

namespace DContextEngine.Finders
{
    /// <summary>
    /// COM dispatch interface; keep GUID and DispId values stable, since late-bound clients call
    /// members by these ids.
    /// </summary>
    [GuidAttribute("33DF3F6E-EE6F-4f9d-B6FA-26A8B9B7F682")]
    public interface _Footer
    {
        /// <summary>
        /// Exposes the Interp instance, which the object-typed overloads may need to obtain
        /// themselves.
        /// </summary>
        [DispId(1)]
		Zendelor.DCat.Interop.Interp Interp();

        /// <summary> 
        /// Neue Signatur (1.6.09) 
        /// </summary>
        [DispId(2)]
        Zendelor.DRID.Interop.RID ProcessFreetext(object tcl, object rid, object cfg, object Dft);
        // bei dieser Signatur muss tcl ggf. auch noch geholt werden

        [DispId(3)]
        Zendelor.DRID.Interop.RID ProcessFreetext(Zendelor.DCat.Interop.Interp tcl, Zendelor.DRID.Interop.RID rid, Zendelor.LibDGraph2.Interop.DGraph cfg, Zendelor.DRecoResult.Interop.Pages Dft);
        // bei dieser Signatur sind alle Daten gegeben. tcl und cfg müssen nicht geholt werden

        #region ProcessRid

        [DispId(6)]
        Zendelor.DRID.Interop.RID ProcessRid(object tcl, object rid, object cfg);
        // mit cfg
        [DispId(7)]
        Zendelor.DRID.Interop.RID ProcessRid(Zendelor.DCat.Interop.Interp tcl, Zendelor.DRID.Interop.RID rid, Zendelor.LibDGraph2.Interop.DGraph cfg);
        #endregion

        /// <summary>
        /// Page-level variant taking only rid and cfg, with no Interp parameter.
        /// </summary>
        [DispId(8)]
        Zendelor.DRID.Interop.RID ProcessPage(object rid, object cfg);

        /// <summary>
        /// Typed counterpart of DispId 8; both return a RID.
        /// </summary>
        [DispId(9)]
        Zendelor.DRID.Interop.RID ProcessPage(Zendelor.DRID.Interop.RID rid, Zendelor.LibDGraph2.Interop.DGraph cfg);

    }

}
