/*
 * Declares a service that starts processing a WorkPiece with four callbacks, for start, progress,
 * cancel and finish, and that cancels one work piece or all of them.
 */
namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Services
{
    public interface IBackgroundService
    {
        void BeginProcessing(WorkPiece workPiece,
                             WorkPieceProcessingStarted callbackProcessingStarted,
                             WorkPieceReportProgress callbackReportProgress,
                             WorkPieceProcessingCanceled callbackProcessingCanceled,
                             WorkPieceProcessingFinished callbackProcessingFinished);

        void CancelProcessing(WorkPiece workPiece);

        void CancelAll();
    }
}
