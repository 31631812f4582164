/*
 * Declares a catalog of document visualization contexts and the shape of each entry. The catalog
 * holds a read-only list that is changed through AddDocVizContext and RemoveDocVizContext. It has
 * events named for creation and deletion, and keeps a current context with its action data; both
 * are set as a pair and cleared by ResetContextData.
 */
using System.Collections.ObjectModel;
using System;
using Microsoft.Practices.CompositeUI;
using Microsoft.Practices.CompositeUI.SmartParts;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Services
{
    public interface IDocVizContextCatalog
    {
        event EventHandler<DocVizContextLifetimeEventArgs> VizContextCreated;
        event EventHandler<DocVizContextLifetimeEventArgs> VizContextDeleted;

        ReadOnlyCollection<IDocVizInfo> DocVizContextList { get; }

        void AddDocVizContext(IDocVizInfo info);
        void RemoveDocVizContext(IDocVizInfo info);

        IDocVizInfo CurrentContext { get; }
        DocVizContextActionData CurrentActionData { get; }

        void ResetContextData();
        void SetContextData(IDocVizInfo currentContext, DocVizContextActionData data);
    }

    /// <summary>
    /// Each entry has a name, a WorkItem and a UIExtensionSite, flags for the context kinds it
    /// offers, and a RefreshCommandStates event.
    /// </summary>
    public interface IDocVizInfo
    {
        string ContextName { get; }
        WorkItem WorkItem { get; }

        bool ClassContextAvailable { get; }
        bool DocumentContextAvailable { get; }
        bool ImageContextAvailable { get; }
        bool WordContextAvailable { get; }
        bool BBoxContextAvailable { get; }

        UIExtensionSite UIExtensionSite { get; }

        event EventHandler<DocVizContextActionEventArgs> RefreshCommandStates;
    }
}
