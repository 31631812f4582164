/*
 * Exposes the layout root write step as Write, so callers can emit a whole layout document
 * directly.
 */
using System.Xml.Serialization;
using Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout;


namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayoutSerializer {
    internal class XTokenCfgLayoutWriter : XTokenCfgLayoutSerializer.BaseWriter {
        
        internal void Write(XTokenCfgLayout.XTokenCfgLayout value) {
            Write6_XTokenCfgLayout(value);
        }
    }
}
