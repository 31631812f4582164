using System;
using System.Collections.Generic;

namespace Zendelor.AddIn.AddInManager
{
    /// <summary>
    /// Keeps released DebugHost objects so that they can be reused instead of instantiated new
    /// </summary>
    internal static class DebugHostPool
    {
        /// <summary>
        /// Last in, first out: the most recently released host is handed out first.
        /// </summary>
        private static Stack<DebugHost> m_PoolHosts;

        static DebugHostPool()
        {
            m_PoolHosts = new Stack<DebugHost>();
        }

        /// <summary>
        /// Returns a pooled DebugHost reset to the given values, or a new one if the pool is empty
        /// </summary>
        /// <param name="AddInType"></param>
        /// <param name="ClientID"></param>
        internal static DebugHost GetNewDebugHost(EAddInType AddInType, Int32 ClientID)
        {
            if (m_PoolHosts.Count == 0)
            {
                return new DebugHost(AddInType, ClientID);
            }
            DebugHost curHost = m_PoolHosts.Pop();
            // Reset reinitialises a reused host for the new type and client id, so nothing carries
            // over from its previous use.
            curHost.Reset(AddInType, ClientID);
            return curHost;
        }

        /// <summary>
        /// Puts a DebugHost back into the pool
        /// </summary>
        /// <param name="Host"></param>
        internal static void PutDebugHostIntoPool(DebugHost Host)
        {
            // The host is not reset here. It is reset only when it is handed out again.
            m_PoolHosts.Push(Host);
        }
    }
}
