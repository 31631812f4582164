// Parts of the interface layer that its files use but that are declared in no folder, written from their callers.
using System;
using System.Diagnostics;
using System.Drawing;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Services
{
    /// <summary>Trace output of a component; a child writes under its own switch name and title.</summary>
    public interface ITraceService
    {
        ITraceService CreateChild(string switchName, string title);
        void trace(string source);
        void trace(string source, string message);
        void trace(string source, string format, params object[] args);
        void trace(string source, TraceEventType eventType, string message);
        void trace(string source, TraceEventType eventType, string format, params object[] args);
    }

    public interface IThumbnailItem
    {
        string FileName { get; }
        int PageIndex { get; }
        string Title { get; set; }
        string Tooltip { get; set; }
        bool Selected { get; set; }
        Color HighlightColor { get; set; }
    }

    public interface IActionCatalogService { }

    public enum ShellWorkspaceType { }
    public enum SettingsDialogPanePriority { }
    public enum MessageEntryType { }

    public delegate void WorkPieceProcessingStarted(WorkPiece workPiece);
    public delegate void WorkPieceReportProgress(WorkPiece workPiece, int percent);
    public delegate void WorkPieceProcessingCanceled(WorkPiece workPiece);
    public delegate void WorkPieceProcessingFinished(WorkPiece workPiece, object result);
}
