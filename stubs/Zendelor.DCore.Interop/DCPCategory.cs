// Stand-in for the capture engine's DCore runtime interop (Zendelor.DCore.Interop): the property categories (document levels) of DocPropertyExists.
namespace Zendelor.DCore.Interop
{
    public enum DCPCategory { CatPageData = 0, CatDocData = 1, CatUnitData = 2, CatBatchData = 3 }
}
