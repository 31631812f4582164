using System;
using System.Drawing;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.Services;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.BusinessEntities;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.Services;
using System.Collections.Generic;
using System.Windows.Forms;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews
{
    // ReSharper disable InconsistentNaming
    public interface IDocumentImageView
    {
        void ResetViewToEmpty();
        void ShowDocument(IViewableDocument document, int pageIndex);
        void NavigatePages(bool toNext);
        void NavigateToPage(int pageIndex);
        /// <summary>
        /// Hiding and highlighting take the same CustomRegions type, so one region set can be shown
        /// or hidden.
        /// </summary>
        void ViewHideCustomRegions(CustomRegions regions);
        void ViewHighlightCustomRegions(CustomRegions regions, bool refersh);
        void FitToWindow();
        void ScaleWidth();
        void VScrollTo(Rectangle rect);
        void SetViewerFocus();
        /// <summary>
        /// Registers a named context and its refresh callback. UnregisterVisualizationContext takes
        /// no name, so it removes whatever this view registered.
        /// </summary>
        void RegisterVisualizationContext(string contextName, Action<DocVizContextActionData> refreshContextActionData);
        void UnregisterVisualizationContext();
        /// <summary>
        /// Read-only: callers get the menu itself but cannot replace it.
        /// </summary>
        ContextMenuStrip ImageContextMenu { get; }

        /// <summary>
        /// Gets the list of document regions that are selected at the specified point.
        /// </summary>
        /// <param name="point">The point to test for regions.</param>
        /// <returns>The list of selected document regions.</returns>
        List<Zendelor.XClassify.Configurator.Infrastructure.CommonViews.BusinessEntities.DocImageViewEventArgs.DocumentRegion> GetSelectedDocumentRegions(Point point);
    }
    // ReSharper restore InconsistentNaming
}
