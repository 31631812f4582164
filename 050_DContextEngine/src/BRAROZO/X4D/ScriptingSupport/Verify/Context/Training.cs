using System;
using System.Linq;
using Zendelor.DCore.Interop;
using Zendelor.DRID.Interop;
using DContextEngine;

using DCore = Zendelor.DCore;
using DRID = Zendelor.DRID;
using BRAROZO.X4D.Context;
using BRAROZO.X4D.CAT;
using System.Security.Cryptography;

namespace BRAROZO.X4D.ScriptingSupport.Verify.Context
{
    /// <summary>
    /// Various script helper functions related to Training and Results. (That is, only necessary when Verify is active).
    /// </summary>
    public static class Training
    {
        /// <summary>
        /// Delete training for the currently active field.
        /// </summary>
        public static void DeleteFieldTraining()
        {
            // Works on whichever field and page superdoc Verify has active at the time of the
            // call.
            DContextEngine.Training.DeleteFieldTraining(DContextEngine.Externals.VerifyCore.CurrentVerifyField, DContextEngine.Externals.VerifyCore.CurrentVerifyPageSuperDoc);
        }

        /// <summary>
        /// Delete training for all rows of the currently active field. Useful primarily for table columns, when switching to "Ingen matchning/Ny Rad".
        /// </summary>
        public static void DeleteFieldTrainings()
        {
            // Takes only the field, so training is removed for every row of that field, not just
            // the current page.
            DContextEngine.Training.DeleteFieldTrainings(DContextEngine.Externals.VerifyCore.CurrentVerifyField);
        }

        /// <summary>
        /// Performs an "Open superdoc, reload all trainings, save superdoc" routine, which basically takes all saved training patterns and applies them to all rows.
        /// This typically also recalculates the badges next to Verify columns.
        /// </summary>
        public static void ReloadTrainings()
        {
            SuperDoc sd = DContextEngine.Training.GetSuperDoc();
            // Throws outside Verify, before any reload work is done.
            if(!DContextEngine.Externals.VerifyCore.VerifyActive) throw new ApplicationException("This Function can only be called from Verify");
            // The superdoc reloaded is always the one Verify currently holds.
            sd = DContextEngine.Externals.VerifyCore.CurrentSuperDoc;
            RID rd = DContextEngine.Externals.VerifyCore.CurrentVerifyDocResult;
            // The reload runs against the active Verify document result, which refreshes training
            // across all rows.
            DContextEngine.Training.ReloadTrainings(sd, rd);
        }
    }
}
