/*
 * Holds a back-reference to its CLIXRoot and a disposed flag. Disposing only sets the flag, and
 * checkDisposed turns that flag into a trace line followed by an ObjectDisposedException.
 */
#define TRACE
using System;
using System.Runtime.InteropServices;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;

namespace Zendelor.XClassify.CLIX
{
    public class CustomRules : IDisposable 
    {
        internal CustomRules(CLIXRoot clix)
        {
            this.m_bDisposed = false;
            this._root = clix;
        }

        private CustomRules()
        {
        }

        private void release_internal()
        {
            // Only marks this object as disposed; the root is left untouched.
            this.m_bDisposed = true;
        }

        /// <summary>
        /// methodName is a null-terminated 8-bit string that names the caller in both the trace
        /// line and the exception.
        /// </summary>
        internal unsafe void checkDisposed(sbyte* methodName)
        {
            if (this.m_bDisposed)
            {
                Trace.WriteLine("CustomRules::" + new string(methodName) + ": ERROR - CustomRules already disposed");
                throw new ObjectDisposedException("CustomRules", new string(methodName));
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
    }
}
