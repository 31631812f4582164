/*
 * Extends the base XML reader so that subscribers to ClusterCfgDeserialized are told about the
 * ClusterCfg object as soon as it is parsed. Read is the typed entry point. It parses from the
 * top-level element through the base reader, and the overridden Read2_ClusterCfg raises the event
 * before handing the object back.
 */
namespace Zendelor.XClassify.CLIX.Config.ClusterCfgSerializer {
	using System.Xml.Serialization;
	using System.Runtime.CompilerServices;
    using Zendelor.XClassify.CLIX.Config.ClusterCfg;

    internal class ClusterCfgReader : ClusterCfgSerializer.BaseReader {
		
		public ClusterCfgReader() {
		}

		public event ClusterCfgDeserializedHandler ClusterCfgDeserialized;

		/// <summary>
		/// Calls the base first, so a handler sees the fully populated object with its Specified
		/// flags already set.
		/// </summary>
		protected override Zendelor.XClassify.CLIX.Config.ClusterCfg.ClusterCfg Read2_ClusterCfg(bool isNullable, bool checkType) {
			Zendelor.XClassify.CLIX.Config.ClusterCfg.ClusterCfg clusterCfg = base.Read2_ClusterCfg(isNullable, checkType);
			// Copying the event to a local before the null check keeps a handler removed on
			// another thread from causing a null call between check and invoke.
			ClusterCfgDeserializedHandler clusterCfgDeserialized = this.ClusterCfgDeserialized;
			if (clusterCfgDeserialized!= null) {
				clusterCfgDeserialized(clusterCfg);
			}
			return clusterCfg;
		}
		
		/// <summary>
		/// Returns null when the document does not start with an element; Read3_ClusterCfg throws
		/// if it starts with any element other than ClusterCfg.
		/// </summary>
		internal Zendelor.XClassify.CLIX.Config.ClusterCfg.ClusterCfg Read() {
			object o = this.Read3_ClusterCfg();
			return ((Zendelor.XClassify.CLIX.Config.ClusterCfg.ClusterCfg)(o));
		}
	}
}
