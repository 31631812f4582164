/*
 * Declares a paste target that answers whether it can paste and then performs the paste.
 */
namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Services
{
    public interface IEditDataDestination
    {
        bool CanPaste(EditPasteAction actionTarget);
        bool ExecutePaste(EditPasteAction actionTarget);
    }
}
