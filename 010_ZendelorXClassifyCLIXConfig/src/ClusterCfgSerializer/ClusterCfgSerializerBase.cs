/*
 * Supplies the default reader and writer for ClusterCfgSerializer, whose overrides use an injected
 * instance when there is one and fall back here otherwise.
 */
namespace Zendelor.XClassify.CLIX.Config.ClusterCfgSerializer {
	using System.Xml;
	using System.Xml.Serialization;
    using Zendelor.XClassify.CLIX.Config.ClusterCfg;

    internal abstract class ClusterCfgSerializerBase : System.Xml.Serialization.XmlSerializer {
		protected override XmlSerializationReader CreateReader() {
			return new ClusterCfgSerializer.BaseReader();
		}
		protected override XmlSerializationWriter CreateWriter() {
			return new ClusterCfgSerializer.BaseWriter();
		}
    }
}
