/*
 * Passes an XTokenCfgRexp object to the base writer's top-level write step through the internal
 * Write entry point.
 */
namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexpSerializer {
    internal class XTokenCfgRexpWriter : XTokenCfgRexpSerializer.BaseWriter {

        internal void Write(XTokenCfgRexp.XTokenCfgRexp value) {
            Write12_XTokenCfgRexp(value);
        }
    }
}
