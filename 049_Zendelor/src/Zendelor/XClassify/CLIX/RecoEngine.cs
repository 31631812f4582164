/*
 * Managed wrapper around a native engine holder pointer. The constructor does not take ownership,
 * so disposal normally just marks the object. Only when _own_engine is true does release_internal
 * delete the engine and then destroy the holder. DReaderModeV2 reads a flag byte directly from the
 * holder's memory.
 */
#define TRACE
using Zendelor.XClassify.CLIX.Config;
using Zendelor.XClassify.CLIX.Config.Cec;
using Zendelor.XClassify.CLIX.Config.DReaderCfg;
using Zendelor.XClassify.CLIX.Config.FPCfg;
using Zendelor.XClassify.CLIX.Config.XToken;
using System;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.VisualC;

namespace Zendelor.XClassify.CLIX
{
    public class RecoEngine : IDisposable 
    {
        internal unsafe RecoEngine(CRecoEngineHolder* pRecoEngineHolder)
        {
            this.m_bDisposed = false;
            this.m_pRecoEngineHolder = pRecoEngineHolder;
            // Without ownership, Dispose leaves the holder and its engine alive.
            this._own_engine = false;
        }

        private unsafe void release_internal()
        {
            if (this._own_engine && (this.m_pRecoEngineHolder != null))
            {
                // The holder is passed as a CRecoEnginePtr*, so its first bytes are treated as the
                // engine pointer. The engine is deleted before its holder is destroyed.
                Module1.deleteRecoEngine((CDDInterface.CRecoEnginePtr*)this.m_pRecoEngineHolder);
                if (this.m_pRecoEngineHolder != null)
                {
                    Module1.DestroyRecoEngineHolder(this.m_pRecoEngineHolder, 1);
                }
                this.m_pRecoEngineHolder = null;
            }
            // The flag is set in every case, whether or not this object owned the engine.
            this.m_bDisposed = true;
        }

        public unsafe bool DReaderModeV2
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                bool result = false;
                if (this.m_bDisposed)
                {
                    result = false;
                }
                else
                {
                    // CRecoEnginePtr is four bytes, so offset 4 is the first byte after it within
                    // the holder. Any nonzero byte there means true.
                    result = *((byte*)this.m_pRecoEngineHolder + 4) != 0;
                }
                return result;
            }
        }

        public string Test_CrashOnFileName
        {
            get
            {
                string result = string.Empty;
                if (this.m_bDisposed)
                {
                    result = string.Empty;
                }
                else
                {
                    // Returns the stored field, which is null if it was never assigned.
                    result = this.m_Test_CrashOnFileName;
                }
                return result;
            }
        }

        internal unsafe void checkDisposed(sbyte* methodName)
        {
            if (this.m_bDisposed)
            {
                Trace.WriteLine("RecoEngine::" + new string(methodName) + ": ERROR - RecoEngine already disposed");
                throw new ObjectDisposedException("RecoEngine", new string(methodName));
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

        internal unsafe CRecoEngineHolder* m_pRecoEngineHolder;

        internal bool _own_engine;

        internal string m_Test_CrashOnFileName;
    }
}
