/*
 * Exposes the protected top-level write as an internal, typed Write; a null value produces an
 * empty ClusterCfg element.
 */
namespace Zendelor.XClassify.CLIX.Config.ClusterCfgSerializer {
	using System.Xml.Serialization;
	using System.Runtime.CompilerServices;
    using Zendelor.XClassify.CLIX.Config.ClusterCfg;

    internal class ClusterCfgWriter : ClusterCfgSerializer.BaseWriter {

		internal void Write(Zendelor.XClassify.CLIX.Config.ClusterCfg.ClusterCfg value) {
			this.Write3_ClusterCfg(value);
		}
	}
}
