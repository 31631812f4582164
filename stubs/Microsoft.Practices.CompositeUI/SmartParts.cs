// Stand-in for the Composite UI Application Block's smart-part contracts: the [SmartPart] mark, smart-part infos and workspaces.
using System;
using System.Collections.ObjectModel;

namespace Microsoft.Practices.CompositeUI.SmartParts
{
    [AttributeUsage(AttributeTargets.Class)]
    public class SmartPartAttribute : Attribute { }

    public interface ISmartPartInfo
    {
        string Title { get; set; }
        string Description { get; set; }
    }

    public class SmartPartInfo : ISmartPartInfo
    {
        public SmartPartInfo() { }
        public SmartPartInfo(string title, string description) { Title = title; Description = description; }
        public string Title { get; set; }
        public string Description { get; set; }
    }

    public class WorkspaceEventArgs : EventArgs
    {
        public WorkspaceEventArgs(object smartPart) { SmartPart = smartPart; }
        public object SmartPart { get; }
    }

    public interface IWorkspace
    {
        ReadOnlyCollection<object> SmartParts { get; }
        object ActiveSmartPart { get; }
        void Show(object smartPart);
        void Show(object smartPart, ISmartPartInfo smartPartInfo);
        void Activate(object smartPart);
        void Hide(object smartPart);
        void Close(object smartPart);
        /// <summary>
        /// Closing cannot be cancelled in this stub: CAB's SmartPartClosing carries
        /// WorkspaceCancelEventArgs.
        /// </summary>
        event EventHandler<WorkspaceEventArgs> SmartPartClosing;
        event EventHandler<WorkspaceEventArgs> SmartPartActivated;
    }
}
