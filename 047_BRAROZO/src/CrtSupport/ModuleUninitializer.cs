/*
 * Keeps a process-wide stack of cleanup handlers and runs them when the application domain unloads
 * or the process exits. AddHandler pushes handlers under a shared static lock.
 * SingletonDomainUnload walks the stack under the same lock, so registration and running never
 * interleave. Because Stack enumerates from the top, handlers run in reverse order of
 * registration.
 */
using System;
using System.Runtime;
using System.Runtime.CompilerServices;
using System.Runtime.ConstrainedExecution;
using System.Collections;
using System.Threading;

namespace CrtSupport {
    class ModuleUninitializer: Stack {
        [System.Security.SecuritySafeCritical]
        internal void AddHandler(EventHandler handler)
        {
            bool acquired = false;
            RuntimeHelpers.PrepareConstrainedRegions();
            try {
                RuntimeHelpers.PrepareConstrainedRegions();
                // This overload sets acquired only once the lock is held, so the finally block
                // exits only a lock that was actually taken.
                Monitor.Enter(@lock, ref acquired);

                // Prepares the handler in advance so it is ready to run inside the unload
                // callback.
                RuntimeHelpers.PrepareDelegate(handler);

                Push(handler);
            } finally {
                if (acquired) {
                    Monitor.Exit(@lock);
                }
            }
        }
        /// <summary>
        /// Initialized before the singleton below, because static field initializers run in textual
        /// order.
        /// </summary>
        static object @lock = new object();

        internal static ModuleUninitializer _ModuleUninitializer = new ModuleUninitializer();

        [System.Security.SecurityCritical]
        static ModuleUninitializer()
        {
            return;
        }


        [System.Security.SecuritySafeCritical]
        private ModuleUninitializer()
        {
            // One delegate serves both events.
            EventHandler eventHandler = new EventHandler(SingletonDomainUnload);
            AppDomain.CurrentDomain.DomainUnload += eventHandler;
            AppDomain.CurrentDomain.ProcessExit += eventHandler;
        }

        [System.Security.SecurityCritical]
        [PrePrepareMethod]
        void SingletonDomainUnload(object source, EventArgs arguments)
        {
            System.Collections.IEnumerator enumerator;
            System.IDisposable disposable;
            bool acquired = false;
            
            RuntimeHelpers.PrepareConstrainedRegions();
            try {

                RuntimeHelpers.PrepareConstrainedRegions();
                Monitor.Enter(@lock, ref acquired);

                enumerator = this.GetEnumerator();

                try {

                    // Runs handlers last-registered first. If one throws, the rest are skipped,
                    // but the enumerator is still disposed and the lock released.
                    while (enumerator.MoveNext()) {
                        ((EventHandler)enumerator.Current)(source, arguments);
                    }

                }
                finally {
                    disposable = (IDisposable)(enumerator as IDisposable);

                    if (disposable != null) {
                        disposable.Dispose();
                    }

                }

            }
            finally {                
                if (acquired) {
                    Monitor.Exit(@lock);
                }
            }
            
            return;
        }
    }

}
