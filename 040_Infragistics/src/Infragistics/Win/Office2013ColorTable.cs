/*
 * Supplies part of a color table class. It exposes a static scheme-change event backed by a shared
 * handler list. It listens for system color preference changes, and only when high contrast
 * switches on or off does it mark a refresh as needed and re-resolve values. It also tints scheme
 * palette colors toward the resolved custom blend color.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using System.Security.Permissions;
using Infragistics.Win.UltraWinToolbars;
using System.Drawing.Design;

using System.Drawing.Imaging;
using Infragistics.Win.Design;
using System.Security.Principal;
using System.Drawing.Drawing2D;
using System.Runtime.ConstrainedExecution;
using Infragistics.Win.Utilities;
using System.ComponentModel.Design;
using Infragistics.Shared;
using System.Windows.Forms.VisualStyles;
using Infragistics.Win.AppStyling;
using Infragistics.Win.AppStyling.Editors;
using Infragistics.Win.AppStyling.Runtime;
using Microsoft.Win32.SafeHandles;
using Microsoft.Win32;
using System.Runtime.Versioning;

namespace Infragistics.Win
{
	/// <summary>
	/// Provides a color table for use with Infragistics custom toolstrip and menu renderers.
	/// </summary>
	public sealed partial class Office2013ColorTable : MicrosoftColorTable
	{
		/// <summary>
		/// Event that occurs when the color scheme changes.
		/// </summary>
		public static event EventHandler ColorSchemeChanged
		{
			add
			{
				colorSchemeChanged.AddHandler(value);
			}
			remove
			{
				colorSchemeChanged.RemoveHandler(value);
			}
		}

		private static void OnUserPreferenceChanged(object sender, Microsoft.Win32.UserPreferenceChangedEventArgs e)
		{
			// Preference changes in any other category are ignored.
			if (e.Category == Microsoft.Win32.UserPreferenceCategory.Color)
			{
				// Setting this flag makes the high-contrast check on the next line reflect the new
				// system setting.
				Utilities.NeedRefreshHighContrast = true;

				// A color change that leaves high contrast unchanged only sets the refresh flag
				// above.
				if (Utilities.IsHighContrast != lastIsHighContrast)
				{
					lastIsHighContrast = Utilities.IsHighContrast;
					isNonThemeRefreshNeeded = true;

					UpdateResolvedValues(true, true);
				}
			}
		}



		private static Color AdjustColor(Color[] colorArray)
		{
			// The resolved scheme is a 1-based index, so a scheme value of 1 reads element 0.
			Color color = colorArray[(int)colorSchemeResolved - 1];

			Color customColor = customBlendColorResolved;

			// Without a custom blend color, the scheme color is returned untinted.
			if (customColor.IsEmpty)
				return color;

			int r = AdjustColor(color.R, customColor.R);
			int g = AdjustColor(color.G, customColor.G);
			int b = AdjustColor(color.B, customColor.B);

			// Alpha comes from the scheme color, and masking keeps each channel's low byte, so 256
			// becomes 0 and -1 becomes 255.
			return Color.FromArgb(color.A, r & 0xFF, g & 0xFF, b & 0xFF);
		}

		private static int AdjustColor(int startValue, int baseValue)
		{
			// Reuses the Office 2007 table's per-channel blend.
			return Office2007ColorTable.AdjustColor(startValue, baseValue);
		}
	}
}
