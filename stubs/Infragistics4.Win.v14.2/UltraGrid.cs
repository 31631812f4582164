// Stand-in for the Infragistics grid (Infragistics.Win.UltraWinGrid.UltraGrid) on the Windows Forms DataGridView.
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinGrid
{
    public class UltraGrid : DataGridView
    {
        public UltraGrid() { AllowUserToAddRows = false; AllowUserToDeleteRows = false; RowHeadersVisible = false; }
    }
}
