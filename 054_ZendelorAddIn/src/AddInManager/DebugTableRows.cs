namespace Zendelor.AddIn.AddInManager
{
   /// <summary>
   /// The row ids of the debug hosts' table (VSTADebugging) as the debug host code reads them: a variant array, or
   /// null when no row matches. The runtime may answer with an integer array, empty when nothing matches.
   /// </summary>
   internal static class DebugTableRows
   {
      internal static object Of(object rowList)
      {
         System.Array rows = rowList as System.Array;
         if (rows == null || rows.Length == 0) return null;
         object[] result = new object[rows.Length];
         rows.CopyTo(result, 0);
         return result;
      }
   }
}
