namespace Zendelor.CAT.Wrap
{
   unsafe public class DbMgr
   {
      /// <summary>
      /// Holds no native state, so construction allocates nothing.
      /// </summary>
      public DbMgr()
      {
      }
   }
}
