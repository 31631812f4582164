// Stand-in for the progress and callback event arguments of the mixed-mode CLIX engine (049),
// which read the native callback object; here they carry the values themselves.
using System;

namespace Zendelor.XClassify.CLIX
{
    public class ClixProgressEventArgs : EventArgs
    {
        internal ClixProgressEventArgs(ProgressRunId runId, ProgressStepId stepId, int currentStep, int totalSteps)
        {
            RunId = runId; StepId = stepId; CurrentStep = currentStep; TotalSteps = totalSteps;
        }

        public ProgressRunId RunId { get; private set; }
        public ProgressStepId StepId { get; private set; }
        public int CurrentStep { get; private set; }
        public int TotalSteps { get; private set; }
        public bool IsInitEvent { get; internal set; }
        public bool IsFinishEvent { get; internal set; }
        public bool IsCancelEvent { get; internal set; }
        public bool IsAbortEvent { get; internal set; }
        /// <summary>Set by a handler to stop the run.</summary>
        public bool Cancel { get; set; }

        public override string ToString()
        {
            return RunId + "/" + StepId + " " + CurrentStep + "/" + TotalSteps;
        }
    }

    public class ClixCallbackEventArgs : EventArgs
    {
        internal ClixCallbackEventArgs(CallBackRunId run, int classId, string className, int docId, string docName, uint totalDocs, uint actualDocs, uint docPages)
        {
            CallBackRun = run; ActualClassId = classId; ActualClassName = className; ActualDocId = docId;
            ActualDocName = docName; TotalDocs = totalDocs; ActualDocs = actualDocs; DocPages = docPages;
        }

        public CallBackRunId CallBackRun { get; private set; }
        public int ActualClassId { get; private set; }
        public string ActualClassName { get; private set; }
        public int ActualDocId { get; private set; }
        public string ActualDocName { get; private set; }
        public uint TotalDocs { get; private set; }
        public uint ActualDocs { get; private set; }
        public uint DocPages { get; private set; }
    }
}
