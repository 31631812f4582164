/*
 * Creates a progress dialog manager from a title, operation name, key and start delay, and exposes
 * the current manager.
 */
using System;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.BusinessEntities;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Services
{
    public interface IProgressDialogService
    {
        IProgressDialogManager CreateManager(string title, string operationName, string key, TimeSpan startDelay);

        IProgressDialogManager CurrentManager { get; }
    }
}
