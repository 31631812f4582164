/*
 * Declares a manager that attaches edit sources and paste destinations to a target object within a
 * WorkItem, and binds copy, cut and paste tool strip items to that target. It refreshes state
 * either with no argument or for one target, detaches a target, and registers a deferred cut
 * action that can be suppressed.
 */
using Microsoft.Practices.CompositeUI;
using System.Windows.Forms;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Services
{
    #region EditAction callback delegates

    public delegate void ActionDelegate(object caller, object target);
    public delegate bool DelegateForEach(object refState, object state);
    #endregion

    public interface IEditManager
    {
        void AttachDataSource(object target, WorkItem workItem, IEditDataSource source);
        void AttachDataTarget(object target, WorkItem workItem, IEditDataDestination destination);

        void DetachTarget(object target);

        void AttachCopyToolStripItem(object target, ToolStripItem tsItem);
        void AttachCutToolStripItem(object target, ToolStripItem tsItem);
        void AttachPasteToolStripItem(object target, ToolStripItem tsItem);

        void RefreshState();
        void RefreshState(object target);

        void RegisterDeferredCutAction(IEditActionData actiondata, object customData);

        void SuppressDeferredCutAction();

    }
}
