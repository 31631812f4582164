/*
 * Token-engine server that tracks which engine type ids are valid, split into embedded and custom
 * lists with matching dictionaries. checkEngineTypeId validates an id against those lists and
 * treats a null embedded list as disposal. checkDisposed guards on the flag that Dispose sets.
 */
#define TRACE
using Zendelor.XClassify.CLIX.Config;
using Zendelor.XClassify.CLIX.Config.AutoLocationCfg;
using Zendelor.XClassify.CLIX.Config.Cec;
using Zendelor.XClassify.CLIX.Config.Common;
using Zendelor.XClassify.CLIX.Config.JobQueueCfg;
using Zendelor.XClassify.CLIX.Config.TableCfg;
using Zendelor.XClassify.CLIX.Config.XToken;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Zendelor.XClassify.CLIX
{
    public class XTokenServer : IDisposable 
    {
        private XTokenServer()
        {
        }

        private void release_internal()
        {
            this.m_bDisposed = true;
        }

        internal void checkEngineTypeId(int xtokenTypeId)
        {
            // Checks run in a fixed order: negative id, then missing embedded list, then
            // membership. An id of -1 fails at this first step with ArgumentException.
            if (xtokenTypeId < 0)
            {
                throw new ArgumentException("xtokenTypeId");
            }
            // A null embedded list is reported as disposal rather than as a bad argument.
            if (this._embeddedEngineIdList == null)
            {
                throw new ObjectDisposedException("XTokenServer");
            }
            else if ((!this._embeddedEngineIdList.Contains(xtokenTypeId) && !this._customEngineIdList.Contains(xtokenTypeId)))
            {
                // An id passes if either list contains it. The custom list is consulted only when
                // the embedded list lacks the id, and it must be non-null at that point.
                throw new ArgumentException("xtokenTypeId");
            }
        }

        internal unsafe void checkDisposed(sbyte* methodName)
        {
            if (this.m_bDisposed)
            {
                Trace.WriteLine("XTokenServer::" + new string(methodName) + ": ERROR - XTokenServer already disposed");
                throw new ObjectDisposedException("XTokenServer", new string(methodName));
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

        internal List<int> _embeddedEngineIdList;

        internal List<int> _customEngineIdList;

        internal Dictionary<int, ICustomXTokenEngine> _customEngineDictionary;

        internal Dictionary<int, IXTokenTypeDescriptor> _embeddedEngineTypeDescrDictionary;
    }
}
