/*
 * Declares a check on whether a named action may run, given its WorkItem, caller and target.
 */
using Microsoft.Practices.CompositeUI;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Services
{
    public interface IActionCondition
    {
        bool CanExecute(string action, WorkItem context, object caller, object target);
    }
}
