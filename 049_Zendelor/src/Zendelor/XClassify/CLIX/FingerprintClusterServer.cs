/*
 * Clustering access object bound to a CLIXRoot. It starts with no cluster configuration. Dispose
 * only raises a flag, which checkDisposed reports through tracing and an ObjectDisposedException.
 */
#define TRACE
using System;
using System.Diagnostics.CodeAnalysis;
using Zendelor.XClassify.CLIX.Config;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Diagnostics;
using System.Collections.ObjectModel;
using Zendelor.XClassify.CLIX.Config.ClusterCfg;

namespace Zendelor.XClassify.CLIX
{
    public partial class FingerprintClusterServer : IDisposable 
    {
        internal FingerprintClusterServer(CLIXRoot clix)
        {
            this.m_bDisposed = false;
            this._root = clix;
            // A null value here means no cluster configuration has been set yet.
            this._clusterCfg = null;
        }

        private FingerprintClusterServer()
        {
        }

        private void release_internal()
        {
            this.m_bDisposed = true;
        }

        public ReadOnlyCollection<FingerprintId> GetClusterFingerprints(int clusterId)
        {
            // Combining both membership flags returns every member of the cluster, representatives
            // and non-representatives alike.
            return this.GetClusterFingerprints(clusterId, (ClusterMemberFlags.NonClusterRepresentative | ClusterMemberFlags.ClusterRepresentative));
        }

        internal unsafe void checkDisposed(sbyte* methodName)
        {
            if (this.m_bDisposed)
            {
                // The trace is written before throwing, so the failure is logged even if the
                // exception is later caught.
                Trace.WriteLine("FingerprintClusterServer::" + new string(methodName) + ": ERROR - FingerprintClusterServer already disposed");
                throw new ObjectDisposedException("FingerprintClusterServer", new string(methodName));
            }
        }

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool bDisposing)
        {
            if (bDisposing)
            {
                this.release_internal();
            }
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        internal bool m_bDisposed;

        internal CLIXRoot _root;

        internal ClusterCfg _clusterCfg;
    }
}
