using System.Runtime.InteropServices;
using Infragistics.Shared;
using Infragistics.Win;

using Infragistics.Win.AppStyling;
using Infragistics.Win.AppStyling.Definitions;
using Infragistics.Win.UltraWinToolbars;

namespace Infragistics.Win.UltraWinToolbars
{
	/// <summary>
	/// Provides basic information about an assembly.
	/// </summary>
	[ComVisible(true)]
	public class UltraWinToolbarsAssemblyStyleInfo : AssemblyStyleInfo
	{
		/// <summary>
		/// Performs basic initialization.
		/// </summary>
		public UltraWinToolbarsAssemblyStyleInfo()
		{
		}


		/// <summary>
		/// Returns information about the Roles relevant to this assembly. For internal use only.
		/// </summary>
		/// <returns>An array of <see cref="UIRoleDefinition"/></returns>
		public override UIRoleDefinition[] GetRoles()
		{
			return StyleUtils.GetRoleDefinitions();
		}

		/// <summary>
		/// Returns information about the Components relevant to this assembly. For internal use only.
		/// </summary>
		/// <returns>An array of <see cref="ComponentRoleDefinition"/>.</returns>
		public override ComponentRoleDefinition[] GetComponents()
		{
			ComponentRoleDefinition ultraTooblarsManager

				= new ComponentRoleDefinition("UltraToolbarsManager", typeof(UltraToolbarsManager));

			// AllEditors lets styles for every editor type apply to this component.
			ultraTooblarsManager.EditorType = ComponentRoleDefinition.AllEditors;
			// The related role names come from the same StyleUtils source as GetRoles, so this
			// component points at the roles this assembly itself defines.
			ultraTooblarsManager.RelatedRoles = StyleUtils.GetRoleNames();
			ultraTooblarsManager.UsesScrollbars = true;
			ultraTooblarsManager.UsesToolTips = true;
			ultraTooblarsManager.CustomProperties = StyleUtils.GetCustomProperties();
			ultraTooblarsManager.SupportedProperties = SupportedComponentProperties.UseOsThemes |
				SupportedComponentProperties.UseFlatMode | SupportedComponentProperties.ResolutionOrder;

			// Assign with |= so the flags set just above stay in place; a plain = here would drop
			// the OS theme, flat mode and resolution order support.
			ultraTooblarsManager.SupportedProperties |= 
				SupportedComponentProperties.CheckBoxGlyphInfo;
			ultraTooblarsManager.SupportedProperties |=
				SupportedComponentProperties.RadioButtonGlyphInfo;

			// Only the one component definition is returned, so only UltraToolbarsManager is
			// registered with the styling system by this assembly.
			return new ComponentRoleDefinition[] { ultraTooblarsManager };
		}
	}
}
