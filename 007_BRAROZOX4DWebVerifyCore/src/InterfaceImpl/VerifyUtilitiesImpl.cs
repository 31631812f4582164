/*
 * Utility callbacks for verification. Both text-formatting methods return an empty string.
 * MessageBox imitates the Win32 message box: it turns the button-type bits into localized button
 * titles, shows them through the controller's message box, and maps the chosen title back to a
 * Win32 result code.
 */
using Zendelor.DRID.Interop;
using Zendelor.Verify.Interop;
using BRAROZO.X4D.WebVerify.Core.Common;
using BRAROZO.X4D.WebVerify.Core.Controller;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Runtime.Remoting.Lifetime;
using System.Security.Permissions;

namespace BRAROZO.X4D.WebVerify.Core.InterfaceImpl
{
    //---------------------------------------------------------------------------
    [ComVisible(true)]
    public class VerifyUtilitiesImpl : System.MarshalByRefObject, IVerifyUtilities
    {
        /// <summary>
        /// Win32 button-type values; MB_TYPEMASK keeps the low four bits, which select the set of
        /// buttons.
        /// </summary>
        private const int MB_OK = 0;
        private const int MB_OKCANCEL = 1;
        private const int MB_ABORTRETRYIGNORE = 2;
        private const int MB_YESNOCANCEL = 3;
        private const int MB_YESNO = 4;
        private const int MB_RETRYCANCEL = 5;
        private const int MB_CANCELTRYCONTINUE = 6;
        private const int MB_TYPEMASK = 0x0F;

        /// <summary>
        /// Win32 result codes, one per button, that MessageBox returns.
        /// </summary>
        private const int IDABORT = 3;
        private const int IDCANCEL = 2;
        private const int IDCONTINUE = 11;
        private const int IDIGNORE = 5;
        private const int IDNO = 7;
        private const int IDOK = 1;
        private const int IDRETRY = 4;
        private const int IDTRYAGAIN = 10;
        private const int IDYES = 6;

        private VerifyController _verifyController;

        //---------------------------------------------------------------------------
        public VerifyUtilitiesImpl(VerifyController verifyController)
        {
            _verifyController = verifyController;
        }
        [SecurityPermission(SecurityAction.Demand, Flags = SecurityPermissionFlag.Infrastructure)]
        //---------------------------------------------------------------------------
        public override Object InitializeLifetimeService()
        {
            ILease oLease = (ILease)base.InitializeLifetimeService();
            if (oLease.CurrentState == LeaseState.Initial)
            {
                oLease.InitialLeaseTime = TimeSpan.FromMinutes(Convert.ToDouble(300));
                oLease.SponsorshipTimeout = TimeSpan.FromMinutes(Convert.ToDouble(10));
                oLease.RenewOnCallTime = TimeSpan.FromSeconds(Convert.ToDouble(60));
            }
            return oLease;
        }

        //---------------------------------------------------------------------------
        public string FormatText(string DocumentName, string FieldName, string Text)
        {
            return string.Empty;
        }

        //---------------------------------------------------------------------------
        public string FormatTextForRegion(IRegion Region, string Text)
        {
            return string.Empty;
        }

        //---------------------------------------------------------------------------
        public int MessageBox(string Text, int Type)
        {
            // Maps each button type to its buttons in display order; both maps are rebuilt on
            // every call.
            Dictionary<int, int[]> mbOptions = new Dictionary<int, int[]>();
            mbOptions[MB_OK] = new int[] { IDOK };
            mbOptions[MB_OKCANCEL] = new int[] { IDOK, IDCANCEL };
            mbOptions[MB_ABORTRETRYIGNORE] = new int[] { IDABORT, IDRETRY, IDIGNORE };
            mbOptions[MB_YESNOCANCEL] = new int[] { IDYES, IDNO, IDCANCEL };
            mbOptions[MB_YESNO] = new int[] { IDYES, IDNO };
            mbOptions[MB_RETRYCANCEL] = new int[] { IDRETRY, IDCANCEL };
            mbOptions[MB_CANCELTRYCONTINUE] = new int[] { IDCANCEL, IDTRYAGAIN, IDCONTINUE };

            Dictionary<int, string> mbTitles = new Dictionary<int, string>();
            mbTitles[IDABORT] = Strings.Abort;
            mbTitles[IDCANCEL] = Strings.Cancel;
            mbTitles[IDCONTINUE] = Strings.Continue;
            mbTitles[IDIGNORE] = Strings.Ignore;
            mbTitles[IDNO] = Strings.No;
            mbTitles[IDOK] = Strings.OK;
            mbTitles[IDRETRY] = Strings.Retry;
            mbTitles[IDTRYAGAIN] = Strings.TryAgain;
            mbTitles[IDYES] = Strings.Yes;
            
            List<string> options = new List<string>();
            // Masking drops the other flag bits: Type 0x24 gives 4, so Yes and No are shown, while
            // a masked value of 7 to 15 has no entry and throws KeyNotFoundException.
            foreach (int opt in mbOptions[Type & MB_TYPEMASK])
                options.Add(mbTitles[opt]);

            // The result is matched as text against the titles offered, so it has to equal one of
            // them exactly.
            string retVal = _verifyController.VerifyCoreInst.ShowMessageBox("WebVerify", Text, options.ToArray(), EMessageBoxOptions.mbXDefaultResult);

            foreach (int nOpt in mbOptions[Type & MB_TYPEMASK])
            {
                // The first button whose title equals the result wins: choosing the Strings.No
                // title under MB_YESNO returns IDNO, which is 7.
                if (mbTitles[nOpt] == retVal)
                    return nOpt;
            }
            // Any other result, null included, ends in an exception instead of a code.
            throw new Exception("invalid result: " + retVal);
        }
    }
}
