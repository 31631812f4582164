using System.ComponentModel;
using System.Windows.Forms;
using Infragistics.Win.UltraWinListView;
using Infragistics.Win;
using System.Xml.XPath;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinTabControl;

using Infragistics.Win.Printing;
using System.Drawing.Printing;
using Infragistics.Win.UltraWinGrid;

using Infragistics.Win.UltraWinGrid.Design;
using BRAROZO.Law.TrademarkSearchList;
using Bradato.TaClassify;
using BRAROZO.Law.ClassifyResult;
using BRAROZO.Law.WebUserControlBase;
using NLog;

using System.Dynamic;
using DataAccessLayer;

namespace Bradato.XClassify.UI
{
	[System.ComponentModel.Browsable(false)]
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public partial class FreeTextView
	{
    }
}
