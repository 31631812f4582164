/*
 * Declares a disposable manager for one progress dialog. It takes events through
 * OnProgressDialogEvent and has events for changes to the message text and the integer progress
 * value. It also exposes the form's state, cancel and completion flags, and the overall progress.
 */
using System;
using Microsoft.Practices.CompositeUI;
using Microsoft.Practices.CompositeUI.Utility;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.BusinessEntities
{
    public interface IProgressDialogManager : IDisposable
    {
        string Title { get; }
        string OperationName { get; }
        string Key { get; }
        
        event EventHandler<DataEventArgs<string>> ProgressMessageChanged;
        event EventHandler<DataEventArgs<int>> ProgressValueChanged;
        void OnProgressDialogEvent(object sender, IProgressDialogEventArgs e);

        ProgressDialogState FormState { get; }
        void Close();

        bool Canceled { get; }
        bool Completed { get; }
        int OverallProgress { get; }
        string ProgressMessage { get; }
    }
}
