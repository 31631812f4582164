/*
 * Declares a controller with a single entry point, Run, which takes no arguments and returns
 * nothing.
 */
using Microsoft.Practices.CompositeUI.Commands;
using Microsoft.Practices.CompositeUI.SmartParts;
using Microsoft.Practices.CompositeUI.UIElements;
namespace Zendelor.XClassify.Configurator.Infrastructure.Interface
{
    public interface IWorkItemController
    {
        void Run();
    }
}
