// Stand-in for the workflow server's (WOM) client interop (Zendelor.WOM.Interop): structures and enums as the callers use them.
using System;

[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Zendelor.WOMC.Interop")]

namespace Zendelor.WOM.Interop
{
    public enum EQUEUETYPE { EQ_TYPE_STANDARD = 0, EQ_TYPE_PRIVATE = 1 }
    /// <summary>Document levels of the server: page (1), document (2), batch (3).</summary>
    public enum EDOCLEVEL { EDOCLEVEL_PAGE = 1, EDOCLEVEL_DOCUMENT = 2, EDOCLEVEL_BATCH = 3 }
    /// <summary>View priority of a document property: user defined (not part of the core schema), core, basic (business key).</summary>
    public enum EDOCPROPVIEW { EDOCPROPVIEW_HIDDEN = -1, EDOCPROPVIEW_USER = 0, EDOCPROPVIEW_CORE = 1, EDOCPROPVIEW_BASIC = 2 }
    /// <summary>Which properties a document carries: its own only, or also those of its units.</summary>
    public enum EDOCPROPEXPANSION { EDOCPROPEXPANSION_NONE = 0, EDOCPROPEXPANSION_UNITS = 1 }

    public struct TCONNECTIONINFO { public int lId; public string sMachine; public string sApplication; public string sVersion; public DateTime dtOpened; }
    public struct TQUEUEINFO { public int lId; public string sName; public string sDisplayName; public string sInternalId; public EQUEUETYPE eType; }
    public struct TQUEUEINFOC { public int lId; public string sName; public string sDisplayName; public string sInternalId; public EQUEUETYPE eType; }
    public struct TCONTROLMESSAGE { public object vBody; public string sResponseQueue; public string sTargetQueue; public int lProgId; public DateTime dtSent; }
    public struct TCOMPCFGINFO { public int lId; public int lBlobId; public string sName; public int lCategoryId; public string sComment; }
    public struct TDOCPROPERTYINFO { public string sName; public int lVarType; public int lMaxSize; public EDOCPROPVIEW eViewPriority; }
    public struct TDOMAININFO { public int lId; public string sName; }
    public struct TDOMAININFOC { public int lId; public string sName; }
    public struct TPROGRAMINFO { public int lId; public string sName; }
    public struct TPROGRAMINFOC { public int lId; public string sName; }
    public struct TACTION { public int lId; public string sName; }
    public struct TCONFIGMESSAGE { public int lId; public object vBody; }
}
