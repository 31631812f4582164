/*
 * A COM-visible interface returning the columns shown for a given list view style and a column's
 * resolved width.
 */
using System.Runtime.InteropServices;

namespace Infragistics.Win.UltraWinListView.Design
{
    [ComVisible(true)]
    public interface IListViewDesignInfo
    {
        UltraListViewColumnBase[] GetColumns(UltraListViewStyle view);

        int GetColumnWidthResolved(UltraListViewColumnBase listColumn);
    }
}
