/*
 * A base class for context-engine objects, deriving from IDClass so that each instance gets a
 * sequential ID. It holds static switches and regex patterns shared across the engine, guard
 * methods that throw depending on Externals.APIMode, and a lookup from a page SuperDoc to the name
 * of the document definition that contains its front page.
 */
using System;
using System.ComponentModel;

using Zendelor.DRID.Interop;
using Zendelor.Verify.Interop;
using Zendelor.DCore.Interop;
using Zendelor.DCID.Interop;

using DContextEngine.Finders;

namespace DContextEngine
{
	[System.Runtime.InteropServices.ComVisible(false), Browsable(false)]
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public class ContextBase : IDClass
	{
		#region Public Variables, Constants

        protected static bool pUseSigns = false;
		/// <summary>
		/// Read-only view of pUseSigns for callers outside derived classes; the value is only
		/// changed by assigning pUseSigns.
		/// </summary>
		internal static bool UseSigns {
			get {
				return pUseSigns;
			}
		}

        protected static bool gDecimalActive = false;


        internal static bool gVSTAControlled = false;

        internal static CFieldMapping gFieldMapping = null;

        #region internal_constants

        /// <summary>
        /// Matches an optional sign, 1–3 leading digits, any number of three-digit groups
        /// optionally separated by ',' or '.', and an optional 1–5 digit decimal part, so both
        /// "1.234,56" and "1234" match.
        /// </summary>
        internal const string csQuantityRE1 = @"[-\+]?[0-9]{1,3}([,\.]?[0-9]{3})*([,\.][0-9]{1,5})?";
        /// <summary>
        /// Allows up to three integer digits only when the first is 0 or 1, plus an optional 1–5
        /// digit decimal part, e.g. "19,5" or "100".
        /// </summary>
        internal const string csPercentRateRE1 = @"[-\+]?[01]?[0-9]{1,2}([,\.][0-9]{1,5})?";

        #endregion internal_constants

        #endregion Public Variables, Constants

        #region Publics
        internal static void CheckNormalMode()
        {
            if (Externals.APIMode)
                throw new ApplicationException("Function not available in API mode!");
        }

        internal static void CheckAPIMode()
        {
            if (!Externals.APIMode)
                throw new ApplicationException("Function is only available in API mode!");
        }

        #endregion Publics

        internal static string GetDocDefNameForPageSuperDoc(SuperDoc pageSuperDoc) {
            string DocDefName;
            RID frontResult;

            DocDefName = "";
            frontResult = ((Sheet)pageSuperDoc.ClassData).FrontPage.Result;
            if (frontResult != null) {
                // The loop has no break, so if several document definitions contain a page with
                // the front result's name, the last one in CIDDocuments wins; the result stays
                // empty when none match or the front page has no result.
                foreach (Zendelor.DCID.Interop.IDocument id in Externals.CIDDocuments) {
                    if (id.Pages.get_ItemExists(frontResult.Name)) {
                        DocDefName = id.Name;
                    }
                }
            }
            return DocDefName;
        }
    }
}
