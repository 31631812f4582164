namespace BRAROZO.X4D.FSController
{
    /// <summary>What processJob decides for a job, and the commands the controller writes on jobs.</summary>
    public enum EPROCESSJOB
    {
        eProcessError,
        eSendJob,
        eFreeJob,
        eHoldJob,
        eStopWorkflow,
        eCancelJob,
        eSendToSupervisor,
        eSendToDefaultSupervisor,
        eSendToTrash,
        eIsDeleted,
        eReadJob,
        eCutted,
        eCutError
    }

    /// <summary>Outcome of cutting a batch.</summary>
    public enum EResult
    {
        eOK,
        eFailed,
        eNothingToDo,
        eDeleted,
        eSendToSupervisor
    }
}
