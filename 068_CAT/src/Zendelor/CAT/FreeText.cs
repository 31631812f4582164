/*
 * Wraps a native FreeTxt pointer: DeleteObjects frees it through Module1, and Ptr calls
 * CheckDisposed before returning it.
 */
namespace Zendelor.CAT
{
   unsafe public sealed partial class FreeText : Zendelor.CAT.SealedDisposer
   {
      private cat.Jalnevo.FreeTxt* _pFreeText;

      protected sealed override void DeleteObjects()
      {
         if (_pFreeText != null)
         {
            Module1.DeleteFreeTxt(_pFreeText, 1);
         }

         // Nulling the field makes a repeated call skip the delete.
         _pFreeText = null;
      }

      internal cat.Jalnevo.FreeTxt*
      Ptr()
      {
         CheckDisposed("Zendelor.CAT.Wrap.FreeText.Ptr");
         return _pFreeText;
      }
   }
}
