/*
 * Signature for callbacks that receive a ClusterCfg right after ClusterCfgReader has parsed it.
 */
namespace Zendelor.XClassify.CLIX.Config.ClusterCfgSerializer {
	using Zendelor.XClassify.CLIX.Config.ClusterCfg;

    internal delegate void ClusterCfgDeserializedHandler(ClusterCfg clusterCfg);
}
