/*
 * Gives DbMgr a public parameterless constructor that does no work.
 */
namespace Zendelor.CAT.Wrap
{
   unsafe public partial class DbMgr
   {
      public DbMgr()
      {
      }
   }
}
