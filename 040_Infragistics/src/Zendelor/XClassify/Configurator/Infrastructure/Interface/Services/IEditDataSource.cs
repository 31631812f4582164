/*
 * Declares a copy and cut source with a check and an execute method for each, plus two callbacks
 * that receive an EditPasteFinished.
 */
namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Services
{
    public interface IEditDataSource
    {
        bool CanCopy(ActionTarget actionTarget);
        bool CanCut(ActionTarget actionTarget);
        bool ExecuteCopy(ActionTarget actionTarget);
        bool ExecuteCut(ActionTarget actionTarget);
        void EditPasteFinished(EditPasteFinished editPasteFinished);
        void EditPasteCutActionSuppressed(EditPasteFinished editPasteFinished);
    }
}
