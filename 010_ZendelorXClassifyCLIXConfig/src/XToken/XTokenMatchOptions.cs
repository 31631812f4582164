/*
 * Plain enum, not flags, with values 0 to 4 given implicitly in order.
 */
namespace Zendelor.XClassify.CLIX.Config.XToken {
    public enum XTokenMatchOptions {
        None, SinglePage, MultiplePages, SingleRegion, MultipleRegions
    }
}
