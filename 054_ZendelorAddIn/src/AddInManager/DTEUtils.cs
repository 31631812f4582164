/*
 * Obtains the VSTA IDE automation object through a COM provider class and hands it back to
 * callers, reporting any failure as one plain exception.
 */
namespace Zendelor.AddIn.AddInManager
{
   using System;
   using EnvDTE;
   using VSTADTEProvider.Interop;

   internal static class DTEUtils
   {
      #region Public methods

      internal static DTE GetVSTAIDE()
      {
         IDTEProvider provider = null;
         DTE dte = null;

         try
         {
            provider = new VSTADTEProviderClass();
            dte = provider.GetDTE("Jalnevo_AddIn", 0);
         }
         catch (Exception ex)
         {
            // Any failure, whether creating the provider or asking it for the DTE, ends up here;
            // only the message is kept, and the inner exception and its stack trace are dropped.
            throw new Exception("Loading of the VSTA IDE failed: " + ex.Message);
         }

         return dte;
      }

      #endregion
   }
}
