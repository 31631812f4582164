/*
 * Wraps either a ToolBase or a placeholder implementing IProvideToolCustomizeInfo, so
 * drag-and-drop code can query owner, parent collection, UI element and insertion-mark direction
 * the same way for both. Each property checks isTool and forwards to the tool's internal members.
 * Otherwise it answers from the placeholder, either by type-testing its Owner or by reading its
 * own OwnerIsMenu, OwningMenu and OwningToolbar.
 */
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>
	/// Wraps either a real tool or a placeholder tool.
	/// </summary>
	internal class VirtualTool 
	{
		#region Private Vars

        private ToolBase tool;
        private IProvideToolCustomizeInfo placeholderTool;
		private bool isTool;

		#endregion //Private Vars

		#region Constructor

        /// <summary>
        /// obj must be a ToolBase or an IProvideToolCustomizeInfo, since the placeholder paths read
        /// placeholderTool without a null check. If obj is both, isTool is true and every property
        /// answers from the tool.
        /// </summary>
        internal VirtualTool( object obj )
        {
            this.tool = obj as ToolBase;
            this.placeholderTool = obj as IProvideToolCustomizeInfo;
            this.isTool = this.tool != null;
        }


		#endregion // Constructor

		#region Properties

		/// <summary>
		/// For a tool in a ribbon group, the mark is vertical when the group lays tools out
		/// horizontally. On a toolbar it is vertical when the toolbar is not vertical, e.g. a
		/// horizontal toolbar gives true. For any other owner it is false, and a placeholder always
		/// gives true.
		/// </summary>
		internal bool DrawInsertionPointVertically
		{
			get
			{
				if ( this.IsTool )
				{
					if ( this.OwnerIsRibbonGroup )
						return this.OwningRibbonGroup.LayoutDirection == RibbonGroupToolLayoutDirection.Horizontal;

					if ( this.OwnerIsToolbar )
						return this.OwningToolbar.IsVertical == false;

					return false;
				}
				
				return true;
			}
		}

		internal bool IsTool
		{
			get{ return this.isTool;}
		}

        internal bool OwnerIsApplicationMenuArea
        {
            get
            {
                if (this.isTool)
                    return this.tool.OwnerIsApplicationMenuArea;

                return this.placeholderTool.Owner is ApplicationMenuArea;
            }
        }

        internal bool OwnerIsMenu
        {
            get
            {
                if ( this.isTool )
                    return this.tool.OwnerIsMenuInternal;

                return this.placeholderTool.OwnerIsMenu;
            }
        }

		internal bool OwnerIsToolbar
		{
			get
			{
                if (this.isTool)
                    return this.tool.OwnerIsToolbarInternal;

                // A placeholder whose Owner is an UltraToolbarBase counts as on a toolbar even if
                // its own OwnerIsToolbar says otherwise.
                if (this.placeholderTool.Owner is UltraToolbarBase)
                    return true;

                return this.placeholderTool.OwnerIsToolbar;
			}
		}

		internal bool OwnerIsRibbonGroup
		{
			get
			{
                if (this.isTool)
					return this.tool.OwnerIsRibbonGroup;
				
                return this.placeholderTool.Owner is RibbonGroup;
			}
		}

        internal bool OwnerIsApplicationMenu2010NavigationMenu
        {
            get
            {
                if (this.isTool)
                    return this.tool.OwnerIsApplicationMenu2010NavigationMenu;

                return this.placeholderTool.Owner is NavigationMenu;
            }
        }

        internal NavigationMenu OwningApplicationMenu2010NavigationMenu
        {
            get
            {
                if (this.isTool)
                    return this.tool.OwningApplicationMenu2010NavigationMenu;

                return this.placeholderTool.Owner as NavigationMenu;
            }
        }

        internal ApplicationMenuArea OwningApplicationMenuArea
        {
            get
            {
                if (this.isTool)
                    return this.tool.OwningApplicationMenuArea;

                return this.placeholderTool.Owner as ApplicationMenuArea;
            }
        }
        
        internal PopupMenuTool OwningMenu
		{
			get
			{
				if ( this.isTool )
					return this.tool.OwningMenuInternal;

                return this.placeholderTool.OwningMenu;
			}
		}

		internal UltraToolbarBase OwningToolbar
		{
			get
			{
                if (this.isTool)
                    return this.tool.OwningToolbarInternal;

                // Prefers the Owner when it is an UltraToolbarBase, matching the order used by
                // OwnerIsToolbar.
                if (this.placeholderTool.Owner is UltraToolbarBase)
                    return this.placeholderTool.Owner as UltraToolbarBase;
                return this.placeholderTool.OwningToolbar;
			}
		}

		internal RibbonGroup OwningRibbonGroup
		{
			get
			{
				if ( this.isTool )
					return this.tool.OwningRibbonGroup;

                return this.placeholderTool.Owner as RibbonGroup;
			}
		}

		internal object Owner
		{
			get
			{
                if (this.isTool)
                    return this.tool.OwnerInternal;

                return this.placeholderTool.Owner;
			}
		}

		/// <summary>
		/// For placeholders, the tests run in order: menu, ribbon group, toolbar owner, application
		/// menu area, navigation menu. The placeholder's OwningToolbar is used only when none of
		/// these matched.
		/// </summary>
		internal ToolsCollectionBase ParentCollection
		{
			get
			{
				if ( this.isTool )
                    return this.tool.ParentCollection;

                if (this.placeholderTool.OwnerIsMenu)
                    return this.placeholderTool.OwningMenu.Tools;

                if (this.OwnerIsRibbonGroup)
                    return this.OwningRibbonGroup.Tools;

                if (this.Owner is UltraToolbarBase)
                    return ((UltraToolbarBase)this.Owner).Tools;

                if (this.OwnerIsApplicationMenuArea)
                    return this.OwningApplicationMenuArea.Tools;

                if (this.OwnerIsApplicationMenu2010NavigationMenu)
                    return this.OwningApplicationMenu2010NavigationMenu.Tools;

                return this.placeholderTool.OwningToolbar.Tools;
			}
		}
		
		internal ToolBase Tool
		{
			get 
			{ 
				return this.tool;
			}
		}

		internal UIElement UIElement
		{
			get
			{
				if ( this.isTool )
				{
                    return this.tool.UIElement;
				}
				
                return this.placeholderTool.UIElement;
			}
		}

		#endregion //Properties

        #region ToString
        /// <summary>
        /// Tests the fields directly instead of isTool, so it still returns the plain "VirtualTool"
        /// text when neither field was set.
        /// </summary>
        public override string ToString()
        {
            if (this.tool != null)
                return string.Format("VirtualTool - Tool='{0}'", this.tool);

            if (this.placeholderTool != null)
                return string.Format("VirtualTool - PlaceHolder='{0}'", this.placeholderTool);

            return "VirtualTool";
        }
        #endregion //ToString
    }
}
