/*
 * A plain container for a list of region definitions used as search fields, with a name lookup;
 * both fields start as null until assigned.
 */
#region Using Directives

using System.Data.SqlClient;
using System.Collections.Generic;

using Zendelor.DRID.Interop;
using Zendelor.Verify.Interop;
using Zendelor.DCore.Interop;
using Zendelor.DCat.Interop;
using Zendelor.DCID.Interop;
using Zendelor.DFingerprint.Interop;
using Zendelor.LibDGraph2.Interop;

#endregion Using Directives

namespace DContextEngine
{
    class ContextParameters
    {
        public List<RegionDefinition> SearchFields;
        public Dictionary<string, RegionDefinition> Name2SearchField;
    }
}
