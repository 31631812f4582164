/*
 * Public root object of the classification API. It exposes the sub-servers held in its fields
 * (custom rules, fingerprint clustering, fingerprint rules, token server), plus folder and
 * database paths, names and two event channels. Progress and callback handlers are kept in private
 * delegate fields whose accessors are synchronized on the instance, and the raise methods snapshot
 * a field before invoking it. Engine-backed properties check m_bDisposed first and fall back to 0
 * or false. Dispose(true) runs release_internal.
 */
using Zendelor.Configuration.Framework;
using Zendelor.XClassify.CLIX.Config;
using Zendelor.XClassify.CLIX.Config.ClusterCfg;
using Microsoft.VisualC;
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Zendelor.XClassify.CLIX
{
    public partial class CLIXRoot : IPersistObject, IDisposable 
    {
        /// <summary>
        /// Multicast list behind the private _onProgress event. The public OnProgress event reaches
        /// it only through that private event's accessors.
        /// </summary>
        private CLIXRoot.ClixProgressEventHandler _onProgressHandler;

        private CLIXRoot.CallbackEventHandler _onCallbackHandler;

        /// <summary>
        /// Synchronized instance accessors lock on this object, so concurrent subscribe and
        /// unsubscribe calls cannot lose a handler between reading and writing the combined
        /// delegate.
        /// </summary>
        private event CLIXRoot.ClixProgressEventHandler _onProgress
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                this._onProgressHandler = (CLIXRoot.ClixProgressEventHandler)Delegate.Combine(this._onProgressHandler, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                this._onProgressHandler = (CLIXRoot.ClixProgressEventHandler)Delegate.Remove(this._onProgressHandler, value);
            }
        }

        [SpecialName]
        protected void raise__onProgress(object value0, ClixProgressEventArgs value1)
        {
            // Copying the field to a local first means a handler removed on another thread after
            // the null check cannot cause a null invocation. The same pattern is used in
            // raise_OnCallback.
            CLIXRoot.ClixProgressEventHandler eClixProgressEventHandler = this._onProgressHandler;
            if (eClixProgressEventHandler != null)
            {
                eClixProgressEventHandler.Invoke(value0, value1);
            }
        }

        public event CLIXRoot.ClixProgressEventHandler OnProgress
        {
            add
            {
                this._onProgress += value;
            }
            remove
            {
                this._onProgress -= value;
            }
        }

        public event CLIXRoot.CallbackEventHandler OnCallback
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                this._onCallbackHandler = (CLIXRoot.CallbackEventHandler)Delegate.Combine(this._onCallbackHandler, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                this._onCallbackHandler = (CLIXRoot.CallbackEventHandler)Delegate.Remove(this._onCallbackHandler, value);
            }
        }

        [SpecialName]
        protected void raise_OnCallback(object value0, ClixCallbackEventArgs value1)
        {
            CLIXRoot.CallbackEventHandler eCallbackEventHandler = this._onCallbackHandler;
            if (eCallbackEventHandler != null)
            {
                eCallbackEventHandler.Invoke(value0, value1);
            }
        }

        public string BaseFolder
        {
            get
            {
                return this._baseFolder;
            }
        }

        public string UniverseName
        {
            get
            {
                return this._universeName;
            }
            set
            {
                // Both null and the empty string are rejected with an ArgumentNullException whose
                // parameter name is universeName. A name made only of whitespace is accepted.
                if ((value == null) || string.IsNullOrEmpty(value))
                {
                    throw new ArgumentNullException("universeName");
                }
                this._universeName = value;
            }
        }

        public CustomRules CustomRulesEngine
        {
            get
            {
                return this._customRules;
            }
        }

        public FingerprintClusterServer FingerprintClusterServer
        {
            get
            {
                return this._fpClusterServer;
            }
        }

        public FingerprintRules FingerprintRulesEngine
        {
            get
            {
                return this._fingerprintRules;
            }
        }

        public XTokenServer XTokenServer
        {
            get
            {
                return this._xtokenServer;
            }
        }

        public string RecoId
        {
            get
            {
                return this._recoId;
            }
        }

        public string FreetextName
        {
            get
            {
                return this._freetextName;
            }
        }

        public unsafe int MaxDocPages
        {
            get
            {
                int result = 0;
                // After disposal the native interface is not queried, and 0 is returned.
                if (this.m_bDisposed)
                {
                    result = 0;
                }
                else
                {
                    result = Module1.GetMaxDocPages(this.m_pDDInterface);
                }
                return result;
            }
        }

        public string DatabasePath
        {
            get
            {
                return this._databasePath;
            }
        }

        public bool DatabaseAvailable
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                int p;

                // Only the path string is tested, not whether a database exists there: any
                // non-empty path, such as "x", gives true.
                if (!string.IsNullOrEmpty(this._databasePath))
                {
                    p = 1;
                }
                else
                {
                    p = 0;
                }
                return (byte)p != 0;
            }
        }

        public bool DReaderModeV2
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                bool result = false;
                // Returns the cached m_bNewDReaderMode field without touching native code, or
                // false once disposed.
                if (this.m_bDisposed)
                {
                    result = false;
                }
                else
                {
                    result = this.m_bNewDReaderMode;
                }
                return result;
            }
        }

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool bDisposing)
        {
            if (bDisposing)
            {
                // Calling with bDisposing false releases nothing here.
                this.release_internal();
            }
        }

        public void Dispose()
        {
            this.Dispose(true);
            // Finalization is suppressed because release_internal has already run.
            GC.SuppressFinalize(this);
        }

        internal bool m_bLoaded;

        internal bool m_bDisposed;

        internal bool m_bNewDReaderMode;

        /// <summary>
        /// Native interface that MaxDocPages queries; it is read only while m_bDisposed is false.
        /// </summary>
        internal unsafe CDDInterface* m_pDDInterface;

        internal bool m_bProgressEventRegistered;

        internal unsafe CCallBackGateway* m_pCallBackGateway;

        internal unsafe CRecoEngineHolder* m_pRecoEngineHolder;

        internal CustomRules _customRules;

        internal FingerprintClusterServer _fpClusterServer;

        internal FingerprintRules _fingerprintRules;

        internal XTokenServer _xtokenServer;

        internal unsafe CDDInterface.CDocSet* m_pTrainSet;

        internal unsafe CDDInterface.CDocSet* m_pVotingSet;

        internal string _recoId;

        internal string _freetextName;

        internal string _matchCfg;

        internal string _baseFolder;

        internal string _universeName;

        internal DocSet m_TrainSet;

        internal DocSet m_VotingSet;

        internal string _databasePath;

        internal unsafe CDDInterface.CMatchCfg* m_pTrainCfg;

        internal unsafe CDDInterface.CMatchCfg* m_pMatchCfg;

        internal bool _autoGenerateVS;

        public delegate void CallbackEventHandler(object sender, ClixCallbackEventArgs eventArgs);

        public delegate void ClixProgressEventHandler(object sender, ClixProgressEventArgs eventArgs);
    }
}
