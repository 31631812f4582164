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
        eImpCommited = 5,
        // The other spellings of the runners, joined by meaning. eStart (leave the signal file as it is; the
        // scheduler's ES_NONE) and FailedMoved have no counterpart; a batch in use comes back as eNone (ES_INAUSE).
        eNone = eImpNoState, eScanned = eImpScanned, eImporting = eImpImporting, eImported = eImpImported, eError = eImpError, eStart = 6,
        ES_NONE = eStart, ES_INITIALIZED = eImpScanned, ES_IMPORTING = eImpImporting, ES_IMPORTED = eImpImported, ES_ERROR = eImpError, ES_INAUSE = eImpNoState,
        WAITING = eImpScanned, PROCESSING = eImpImporting, FINISHED = eImpImported, ERROR = eImpError,
        STATE_New = eImpNoState, STATE_Scanned = eImpScanned, STATE_Importing = eImpImporting, STATE_Imported = eImpImported, STATE_Error = eImpError,
        Read = eImpImporting, Finished = eImpImported, Imported = eImpCommited, Moved = eImpError, FailedMoved = 7
    }
}
