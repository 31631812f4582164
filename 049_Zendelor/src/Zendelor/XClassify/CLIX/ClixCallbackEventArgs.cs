/*
 * Event data for OnCallback. Every value is read on demand from a native callback object through
 * Module1 accessors, and the class adds CancelEventArgs' Cancel flag. Counters come in
 * total/actual pairs for runs, classes, documents and pages, alongside current ids, names, run
 * time and a finished flag. CallBackRun translates the native run phase into the public
 * CallBackRunId. Dispose destroys the native callback once and clears the pointer.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.ComponentModel;
using System.Runtime.InteropServices;
using Microsoft.VisualC;
using System.Runtime.CompilerServices;

namespace Zendelor.XClassify.CLIX
{
    public class ClixCallbackEventArgs : CancelEventArgs, IDisposable 
    {
        /// <summary>
        /// The constructor is private, so instances cannot be created with new from outside this
        /// class.
        /// </summary>
        private ClixCallbackEventArgs()
        {
        }

        private unsafe void release_internal()
        {
            // The null check, together with clearing the pointer afterwards, makes a second
            // Dispose a no-op instead of a second native destroy.
            if (this.m_pCallBack != null)
            {
                Module1.DestroyCallBack(this.m_pCallBack, 1);
            }
            this.m_pCallBack = null;
        }

        public unsafe uint TotalRuns
        {
            get
            {
                // Each getter calls into the native object on every read. A value therefore
                // reflects the callback's state at the moment of access, not at the moment the
                // event was raised.
                return Module1.CallBackGetTotalRuns(this.m_pCallBack);
            }
        }

        public unsafe uint ActualRun
        {
            get
            {
                return Module1.CallBackGetActualRun(this.m_pCallBack);
            }
        }

        public unsafe CallBackRunId CallBackRun
        {
            get
            {
                CallBackRunId result = 0;
                CDDInterface.CallBackRun p = Module1.CallBackGetRun(this.m_pCallBack);

                // Maps the six native phases one to one. Any other native value yields Nothing, so
                // the result is always a named CallBackRunId member; for example, the native
                // counting phase gives Counting.
                switch (p)
                {
                    case CDDInterface.CallBackRun.nothing:
                        result = CallBackRunId.Nothing;
                        break;
                    case CDDInterface.CallBackRun.counting:
                        result = CallBackRunId.Counting;
                        break;
                    case CDDInterface.CallBackRun.importing:
                        result = CallBackRunId.Importing;
                        break;
                    case CDDInterface.CallBackRun.training:
                        result = CallBackRunId.Training;
                        break;
                    case CDDInterface.CallBackRun.voting:
                        result = CallBackRunId.Voting;
                        break;
                    case CDDInterface.CallBackRun.clustering:
                        result = CallBackRunId.Clustering;
                        break;
                    default:
                        result = CallBackRunId.Nothing;
                        break;
                }
                return result;
            }
        }

        public unsafe int ActualEngineId
        {
            get
            {
                return Module1.CallBackGetActualEngineId(this.m_pCallBack);
            }
        }

        public unsafe uint TotalClasses
        {
            get
            {
                return Module1.CallBackGetTotalClasses(this.m_pCallBack);
            }
        }

        public unsafe uint ActualClasses
        {
            get
            {
                return Module1.CallBackGetActualClasses(this.m_pCallBack);
            }
        }

        public unsafe int ActualClassId
        {
            get
            {
                return Module1.CallBackGetActualClassId(this.m_pCallBack);
            }
        }

        public unsafe string ActualClassName
        {
            get
            {
                // The native name pointer is converted with Module1.ToManagedString on every read.
                return Module1.ToManagedString(Module1.CallBackGetActualClassName(this.m_pCallBack));
            }
        }

        public unsafe uint TotalDocs
        {
            get
            {
                return Module1.CallBackGetTotalDocs(this.m_pCallBack);
            }
        }

        public unsafe uint ActualDocs
        {
            get
            {
                return Module1.CallBackGetActualDocs(this.m_pCallBack);
            }
        }

        public unsafe int ActualDocId
        {
            get
            {
                return Module1.CallBackGetActualDocId(this.m_pCallBack);
            }
        }

        public unsafe string ActualDocName
        {
            get
            {
                return Module1.ToManagedString(Module1.CallBackGetActualDocName(this.m_pCallBack));
            }
        }

        public unsafe uint TotalPages
        {
            get
            {
                return Module1.CallBackGetTotalPages(this.m_pCallBack);
            }
        }

        public unsafe uint ActualPages
        {
            get
            {
                return Module1.CallBackGetActualPages(this.m_pCallBack);
            }
        }

        public unsafe uint ActualPageIndex
        {
            get
            {
                return Module1.CallBackGetActualPageIndex(this.m_pCallBack);
            }
        }

        public unsafe uint DocPages
        {
            get
            {
                return Module1.CallBackGetDocPages(this.m_pCallBack);
            }
        }

        public unsafe double RunTime
        {
            get
            {
                return Module1.CallBackGetRunTime(this.m_pCallBack);
            }
        }

        public unsafe bool RunFinished
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                // Reads the same native finished flag as ClixProgressEventArgs.RunFinished.
                return Module1.CallBackIsRunFinished(this.m_pCallBack);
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

        /// <summary>
        /// Native callback owned by this object; it is destroyed with flag 1 and set to null by
        /// release_internal.
        /// </summary>
        internal unsafe CDDInterface.CCallBack* m_pCallBack;
    }
}
