using System;
using System.Runtime.InteropServices;
using System.Windows;
using Zendelor.DCore.Interop;

namespace BRAROZO.X4D.Import.Common
{
    [Serializable]
    [System.Runtime.InteropServices.ComVisible(true)]
    [System.Runtime.InteropServices.Guid("39784FDB-CAAC-4D8B-B884-730DBFFD485A")]
    public enum ESTATE
    {
        /// <summary>
        /// The numeric values are part of the COM contract, so new states should be appended rather
        /// than renumbered.
        /// </summary>
        eImpNoState = 0,
        eImpScanned = 1,
        eImpImporting = 2,
        eImpImported = 3,
        eImpError = 4,
        eImpCommited = 5
    }
}
