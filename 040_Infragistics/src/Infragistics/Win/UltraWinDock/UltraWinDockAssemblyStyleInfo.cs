using System.Collections;
using System.Runtime.InteropServices;

using Infragistics.Win.AppStyling.Definitions;

namespace Infragistics.Win.UltraWinDock
{
	/// <summary>
	/// Class which provides information about style components and roles defined in the <b>Infragistics.Win.UltraWinDock</b> assembly.
	/// </summary>
	[ComVisible(true)]
	public class UltraWinDockAssemblyStyleInfo : AssemblyStyleInfo
	{

		#region Base Class Overrides

		#region GetRoles

		/// <summary>
		/// Gets an array of <see cref="UIRoleDefinition"/> instances which
		/// represent <see cref="UIRole"/> instances defined in this assembly.
		/// </summary>
		/// <value>An array of <see cref="UIRoleDefinition"/> instances which
		/// represent <see cref="UIRole"/> defined in this assembly.</value>
		/// <remarks>
		/// <p class="body">The order of the roles defined by this method 
		/// is the order they will be displayed in the <b>Role</b> combobox
		/// in the <see cref="Design.AppStyling.Dialogs.StyleLibraryDesignerForm"/>.</p>
		/// </remarks>
		/// <seealso cref="AssemblyStyleInfo.GetRoles"/>
		/// <seealso cref="UltraWinDock.UIRoleNames"/>
		/// <seealso cref="UltraWinDock.StyleUtils.GetRoleDefinitions"/>
		/// <seealso cref="UIRoleDefinition"/>
		public override UIRoleDefinition[] GetRoles()
		{
			return StyleUtils.GetRoleDefinitions( );
		}

		#endregion GetRoles

		#region GetComponents

		/// <summary>
		/// Gets an array of <see cref="ComponentRoleDefinition"/> instances which
		/// represent each of the controls in the <b>Infragistics.Win.UltraWinDock</b> assembly.
		/// </summary>
		/// <value>An array of <see cref="ComponentRoleDefinition"/> instances 
		/// which represent each of the controls in the <b>Infragistics.Win.UltraWinDock</b>
		/// assembly.</value>
		/// <seealso cref="AssemblyStyleInfo.GetComponents"/>
		/// <seealso cref="ComponentRoleDefinition"/>
		public override ComponentRoleDefinition[] GetComponents( )
		{
			// NOTE: the order of the following components will control the order in which they 
			// appear in the Component combobox in the the StyleLibraryDesignerForm/StyleLibraryDesignerDialog.


			ComponentRoleDefinition pane = new ComponentRoleDefinition("UltraDockManager", typeof(UltraDockManager));

			// The related roles are the assembly's own role names followed by the spin button role
			// and the spin button roles for next or previous item navigation, in that order.
			ArrayList arRoles = new ArrayList( StyleUtils.GetRoleNames());
			arRoles.Add("SpinButton");
			arRoles.AddRange(Infragistics.Win.AppStyling.UIRoleNames.GetSpinButtonRoles(SpinButtonTypes.NextOrPreviousItem));

			// ArrayList.ToArray with typeof(string) yields a typed string array, so the cast
			// succeeds only while every added entry is a string.
			pane.RelatedRoles = (string[])arRoles.ToArray(typeof(string));
			pane.CustomProperties = StyleUtils.GetCustomProperties();
			pane.UsesToolTips = true;
			// Only these four component-level properties are offered for this component; any other
			// supported property stays unavailable.
			pane.SupportedProperties = SupportedComponentProperties.ButtonStyle |
				SupportedComponentProperties.UseOsThemes  |
				SupportedComponentProperties.UseFlatMode 
				| SupportedComponentProperties.ResolutionOrder;


			// UltraDockManager is the only component described, so it is the only entry the
			// Component combobox lists for this assembly.
			return new ComponentRoleDefinition[] { pane  };
		}

		#endregion GetComponents 

		#endregion Base Class Overrides
	}
}
