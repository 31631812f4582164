/*
 * Event data for OnProgress, backed by a native callback object whose flags and counters are
 * fetched on each property read. ToString builds a one-line summary from those properties, or
 * reports Disposed once the pointer is cleared. Unsigned native counters are exposed as int, and
 * run and step ids are cast directly to the public enums by numeric value. Cancel comes from
 * CancelEventArgs, and Dispose destroys the native callback once.
 */
using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using Microsoft.VisualC;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace Zendelor.XClassify.CLIX
{
    public class ClixProgressEventArgs : CancelEventArgs, IDisposable 
    {
        private ClixProgressEventArgs()
        {
        }

        private unsafe void release_internal()
        {
            if (this.m_pCallBack != null)
            {
                Module1.DestroyCallBack(this.m_pCallBack, 1);
            }
            this.m_pCallBack = null;
        }

        public override unsafe string ToString()
        {
            string result = null;
            result = "ClixProgressEventArgs";

            // The null pointer is the only disposal marker. Testing it first keeps ToString from
            // reading a destroyed callback.
            if (this.m_pCallBack == null)
            {
                result = "ClixProgressEventArgs/Disposed";
            }
            else
            {
                // Flags are appended in a fixed order, each as a bracketed tag, and several can
                // appear together.
                if (this.IsInitEvent)
                {
                    result = result + " [IsInitEvent]";
                }
                if (this.IsFinishEvent)
                {
                    result = result + " [IsFinishEvent]";
                }
                if (this.IsCancelEvent)
                {
                    result = result + " [IsCancelEvent]";
                }
                if (this.IsAbortEvent)
                {
                    result = result + " [IsAbortEvent]";
                }
                if (this.BatchStarted)
                {
                    result = result + " [BatchStarted]";
                }
                if (this.BatchFinished)
                {
                    result = result + " [BatchFinished]";
                }
                if (this.RunStarted)
                {
                    result = result + " [RunStarted]";
                }
                if (this.RunFinished)
                {
                    result = result + " [RunFinished]";
                }
                // With current run 2 of 3 and step 5 of 10, the counter part reads " runs=2/3
                // steps=5/10".
                result = result + (" runs=" + this.CurrentRun + "/") + this.TotalRuns;
                result = result + (" steps=" + this.CurrentStep + "/") + this.TotalSteps;
                result = result + " runId=" + this.RunId.ToString();
                result = result + " stepId=" + this.StepId.ToString();
                result = result + " stepInfo=" + this.StepInfo;
            }
            return result;
        }

        public unsafe bool IsInitEvent
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return Module1.CallBackIsInit(this.m_pCallBack);
            }
        }

        public unsafe bool IsFinishEvent
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                bool flag = Module1.CallBackIsFinish(this.m_pCallBack);
                return flag;
            }
        }

        public unsafe bool IsCancelEvent
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                bool flag = Module1.CallBackIsCancel(this.m_pCallBack);
                return flag;
            }
        }

        public unsafe bool IsAbortEvent
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                bool flag = Module1.CallBackIsAbort(this.m_pCallBack);
                return flag;
            }
        }

        /// <summary>
        /// Reads the same native flag as IsInitEvent, so the two always return the same value.
        /// BatchFinished likewise mirrors IsFinishEvent.
        /// </summary>
        public unsafe bool BatchStarted
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return Module1.CallBackIsInit(this.m_pCallBack);
            }
        }

        public unsafe bool BatchFinished
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return Module1.CallBackIsFinish(this.m_pCallBack);
            }
        }

        public unsafe bool RunStarted
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return Module1.CallBackIsRunStarted(this.m_pCallBack);
            }
        }

        public unsafe bool RunFinished
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return Module1.CallBackIsRunFinished(this.m_pCallBack);
            }
        }

        public unsafe int TotalRuns
        {
            get
            {
                // The native count is unsigned. Casting to int in an unchecked context turns
                // values above int.MaxValue negative.
                return (int)Module1.CallBackGetTotalRuns(this.m_pCallBack);
            }
        }

        public unsafe int TotalSteps
        {
            get
            {
                return (int)Module1.CallBackGetTotalSteps(this.m_pCallBack);
            }
        }

        public unsafe int CurrentRun
        {
            get
            {
                return (int)Module1.CallBackGetCurrentRun(this.m_pCallBack);
            }
        }

        public unsafe int CurrentStep
        {
            get
            {
                return (int)Module1.CallBackGetCurrentStep(this.m_pCallBack);
            }
        }

        public unsafe ProgressRunId RunId
        {
            get
            {
                CDDInterface.ProgressCallBackRun p = Module1.CallBackGetRunId(this.m_pCallBack);
                // There is no translation table: the native value is reinterpreted as
                // ProgressRunId by number, so both enums rely on sharing the same numbering.
                return (ProgressRunId)p;
            }
        }

        public unsafe ProgressStepId StepId
        {
            get
            {
                CDDInterface.CallBackStep p = Module1.CallBackGetStepId(this.m_pCallBack);
                return (ProgressStepId)p;
            }
        }

        public unsafe ProgressStepId StepInfoId
        {
            get
            {
                // Uses the same enum type as StepId but reads from a different native getter.
                CDDInterface.CallBackStep p = Module1.CallBackGetStepInfoId(this.m_pCallBack);
                return (ProgressStepId)p;
            }
        }

        public unsafe int StepInfo
        {
            get
            {
                return Module1.CallBackGetStepInfo(this.m_pCallBack);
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
        /// Owned native callback, destroyed and set to null in release_internal.
        /// </summary>
        internal unsafe CDDInterface.CCallBack* m_pCallBack;
    }
}
