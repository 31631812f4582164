/*
 * Wraps a native RowMatchIt pointer: DeleteObjects frees it through Module1.DeleteRowMatchIt, and
 * Ptr calls CheckDisposed before returning it.
 */
namespace Zendelor.CAT.Wrap
{
   unsafe public sealed partial class DbRowMatchIt : Zendelor.CAT.SealedDisposer
   {
      private cat.Db.RowMatchIt* _pDbRowMatchIt;
      private sbyte* _sTabName;

      protected sealed override void DeleteObjects()
      {
         if (_pDbRowMatchIt != null)
         {
            Module1.DeleteRowMatchIt(_pDbRowMatchIt, 1);
         }

         // Cleared even when already null, so a second call skips the delete.
         _pDbRowMatchIt = null;
      }

      internal cat.Db.RowMatchIt*
      Ptr()
      {
         CheckDisposed("Zendelor.CAT.Wrap.DbRowMatchIt.Ptr");
         return _pDbRowMatchIt;
      }
   }
}
