/*
 * Fingerprint rules object that keeps its CLIXRoot and a disposed flag. Dispose sets the flag and
 * releases nothing else.
 */
using System;
using System.Runtime.InteropServices;
using System.Diagnostics.CodeAnalysis;
using Zendelor.XClassify.CLIX.Config;
using System.Xml.Serialization;
using System.Runtime.CompilerServices;
using Zendelor.XClassify.CLIX.Config.FPCfg;

namespace Zendelor.XClassify.CLIX
{
    public class FingerprintRules : IDisposable 
    {
        internal FingerprintRules(CLIXRoot clix)
        {
            this.m_bDisposed = false;
            this._root = clix;
        }

        private FingerprintRules()
        {
        }

        private void release_internal()
        {
            this.m_bDisposed = true;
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
    }
}
