/*
 * Declares a callback that resolves tooltip appearance for a control, passing appearance data and
 * requested-property flags by reference.
 */
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinToolTip
{
	internal delegate void ResolveToolTipAppearanceCallback(ref AppearanceData appearanceData, ref AppearancePropFlags requestedProperties, Control control);
}
