/*
 * A COM-visible interface for querying a grid's layout internals: it hands out
 * GridBagLayoutManager objects for cell, header and summary areas, keyed by band, row,
 * hierarchical layout group or summary row. It also exposes editor-owner and summary-height
 * lookups, the DesignMode flag, the layout drag strategy, and hooks for data-structure extraction
 * and column-scroll-region metrics.
 */
using System.Runtime.InteropServices;
using Infragistics.Win.Layout;

namespace Infragistics.Win.UltraWinGrid.Design
{
    [ComVisible(true)]
    public interface IGridDesignInfo
    {
        GridBagLayoutManager GetCellAreaGridBagLayoutManager(UltraGridBand band);

        GridBagLayoutManager GetHeaderAreaGridBagLayoutManager(UltraGridBand band);

        GridBagLayoutManager GetSummaryAreaGridBagLayoutManager(UltraGridBand band);

        void EnsureColScrollRegionMetricsInitialized();

        void ExtractDataStructure(object dataSource, string dataMember);

        bool DesignMode { get; set; }

        /// <summary>
        /// This overload of the band-keyed cell-area lookup takes a single row instead of a band.
        /// </summary>
        GridBagLayoutManager GetCellAreaGridBagLayoutManager(UltraGridRow row);

        EmbeddableEditorOwnerBase GetEditorOwner(UltraGridRow row, UltraGridColumn column);

        int GetSummaryHeight(ILayoutItem summaryLayoutItem, int level);

        GridBagLayoutManager GetCellAreaHierarchicalGridBagLayoutManager(ILayoutGroup group);

        GridBagLayoutManager GetHeaderAreaHierarchicalGridBagLayoutManager(ILayoutGroup group);

        GridBagLayoutManager GetSummaryAreaHierarchicalGridBagLayoutManager(ILayoutGroup group);

        GridBagLayoutDragStrategy GridBagLayoutDragStrategy { get; set; }

        GridBagLayoutManager GetSummaryRowLayoutManager(UltraGridSummaryRow summaryRow);
    }
}
