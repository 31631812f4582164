/*
 * Describes one progress event handed to IProgressDialogManager.OnProgressDialogEvent, with flags
 * for the kind of event, batch and run boundaries, run and step totals and positions, and display
 * names.
 */
using Microsoft.Practices.CompositeUI;
using Microsoft.Practices.CompositeUI.SmartParts;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.BusinessEntities
{
    public interface IProgressDialogEventArgs
    {
        /// <summary>
        /// This is the only member with a setter, so it is the one value a receiver can write back
        /// to the sender.
        /// </summary>
        bool Cancel { get; set; }
        bool IsInitEvent { get; }
        bool IsFinishEvent { get; }
        bool IsCancelEvent { get; }
        bool IsAbortEvent { get; }

        bool BatchStarted { get; }
        bool BatchFinished { get; }
        bool RunStarted { get; }
        bool RunFinished { get; }

        int TotalRuns { get; }
        int TotalSteps { get; }
        
        int CurrentRun { get; }
        int CurrentStep { get; }

        string RunName { get; }
        string StepName { get; }
        string StepItemName { get; }
        string StepInfo { get; }
    }
}
