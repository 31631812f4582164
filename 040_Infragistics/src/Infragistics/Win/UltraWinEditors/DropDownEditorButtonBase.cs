using System;
using System.Text;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel.Design;
using System.ComponentModel;
using System.Drawing.Design;
using Infragistics.Shared;
using System.Runtime.InteropServices;
using Infragistics.Win.CalcEngine;

using Infragistics.Win.UIAutomation.Stubs;

namespace Infragistics.Win.UltraWinEditors
{	
	#region DropDownEditorButtonBase Class

	/// <summary>
	/// Base class for all editor button classes containing a drop-down.
	/// </summary>
	[ ComVisible( true ) ]
    public abstract class DropDownEditorButtonBase : EditorButton
	{
		#region Private Vars

		/// <summary>
		/// Starts as DefaultableBoolean.Default, the enum's zero-initialized value, matching the
		/// DefaultValue attribute on the property.
		/// </summary>
		private DefaultableBoolean rightAlignDropDown;
		
        /// <summary>
        /// Backing fields for the explicit event accessors below; they stay null until a handler is
        /// attached.
        /// </summary>
        private EditorButtonEventHandler afterCloseUpDelegate = null;
        private BeforeEditorButtonDropDownEventHandler beforeDropDownDelegate = null;

		#endregion // Private Vars

        #region Abstract Property

        /// <summary>
        /// Returns a boolean indicating if the associated dropdown is displayed.
        /// </summary>
		[ Browsable( false ) ]
		[ DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden ) ]
        public abstract bool IsDroppedDown{ get; }
        #endregion // Abstract Property

        #region Abstract Methods

        /// <summary>
		/// Returns a copy of this instance.
		/// </summary>
        public abstract override object Clone();

        /// <summary>
        /// Returns an <see cref="System.ComponentModel.Design.Serialization.InstanceDescriptor"/> for the instance.
        /// </summary>
        /// <param name="context">The context</param>
        protected abstract override System.ComponentModel.Design.Serialization.InstanceDescriptor CreateInstanceDescriptor(System.ComponentModel.ITypeDescriptorContext context);

        /// <summary>
        /// Closes up the drop down associated with the button.
        /// </summary>
        public abstract void CloseUp( );

		/// <summary>
		/// Displays the dropdown.
		/// </summary>
		public abstract void DropDown( );

        #endregion // Abstract Methods

		#region CreateUIAutomationProvider

		/// <summary>
		/// Returns an instance of a AccessibilityObject for the EditorButtonBase object.
		/// </summary>
		/// <param name="parent">Parent item</param>
		/// <param name="fragmentRoot">Root item</param>
		/// <returns>A AccessibleObject-derived instance.</returns>
		public override EditorButtonBaseUIAProviderStub CreateUIAutomationProvider(FragmentUIAProviderStub parent, FragmentRootUIAProviderStub fragmentRoot)
		{
			// Each call returns a new provider bound to this button and the given parent and root.
			return new DropDownEditorButtonUIAProviderStub(this, parent, fragmentRoot);
		}
		#endregion //CreateUIAutomationProvider	
    
		#region DoDefaultAction

		/// <summary>
		/// DoDefaultAction
		/// </summary>
		/// <param name="button">DropDownEditorButtonBase</param>
		/// <param name="parent">EmbeddableEditorBase</param>
		protected override void DoDefaultAction(EditorButtonBase.EditorButtonBaseUIAProviderStub button, EmbeddableEditorBase.EmbeddableEditorUIAProviderStub parent)
		{
			// Both the provider and its parent must be present; with either missing the action is
			// silently ignored rather than throwing.
			if (button == null ) 
			{
				return;
			}
			if (parent == null ) 
			{
				return;
			}
			// Acts as a toggle: an open drop-down is closed only while the editor is in edit mode;
			// in every other case the button first tries to enter edit mode and opens the
			// drop-down only if that succeeds.
			if (parent.IsInEditMode && this.IsDroppedDown)
			{
				this.CloseUp();
			}			
			else
			{
				// If the editor refuses to enter edit mode, nothing is opened, so a drop-down
				// never appears over an editor that is not editing.
				if (!parent.EnterEditMode( ))
				{
					return;
				}
				this.DropDown( );
			}
		}
		#endregion //DoDefaultAction

		#region Constructor

		/// <summary>
		/// Initializes a new DropDownEditorButtonBase.
		/// </summary>
        protected DropDownEditorButtonBase()
		{
		}
        
		/// <summary>
        /// Initializes a new DropDownEditorButtonBase.
		/// </summary>
		/// <param name="key">A unique key.</param>
        protected DropDownEditorButtonBase(string key)
			: base(key)
		{
		}

		#endregion // Constructor

		#region Properties

        #region RightAlignDropDown

		/// <summary>
		/// Returns or sets whether the dropdown should be right-aligned with the control
		/// instead of left-aligned. This is useful for buttons that are right-aligned
		/// and whose dropdowns contain buttons.
		/// </summary>
		/// <remarks>
		/// <para>
		/// This property determines whether the associated dropdown is aligned to the right edge of the control or its 
		/// left edge. The alignment is calculated based on the lefthand side of the dropdown. In addition, the width of 
		/// the dropdown is taken into account when calculating where its left edge is positioned. The resulting left 
		/// edge value is adjusted to ensure that the dropdown is positioned entirely onscreen
		/// </para>
		/// <para>
		/// This property can be used to ensure that the dropdown does not overlap buttons that are located on the righthand
		/// side of the control. The RightAlignDropDown should only be set to true for text buttons which are displayed on 
        /// the right edge of the editor's button area or image button that have the
		/// <see cref="Alignment"/> property set to <b>Right</b>. In all other cases the dropdown will obscure the
		/// subsequent button or the editors text areaas the dropdown's lefthand edge will be aligned with the lefthand side 
		/// of the control.
		/// </para>
		/// <para>
        /// For the default button (see <see cref="EditorButtonSettings.DisplayOption"/>), Default setting means 
        /// <b>True</b> if the button is located at the right side of the editor's button area.
		/// </para>
		/// <para>
		/// The default RightAlignDropDown setting is 'Default'.
		/// </para>
		/// </remarks>
		/// <seealso cref="Alignment"/>		
		[ DefaultValue( DefaultableBoolean.Default ) ]
        [LocalizedDescription("LD_DropDownEditorButtonBase_P_RightAlignDropDown")]
		[LocalizedCategory("LC_Appearance")]		 
        public DefaultableBoolean RightAlignDropDown
		{
			get
			{
				return this.rightAlignDropDown;
			}
		
			set
			{
				// Assigning the current value returns early so listeners are not notified of a
				// change that did not happen.
				if ( value == rightAlignDropDown )
					return;

				// Rejects undefined numeric values cast to DefaultableBoolean before they are
				// stored, keeping the field within the enum's named members.
				if ( ! Enum.IsDefined( typeof( DefaultableBoolean ), value ) )
					throw new InvalidEnumArgumentException( "value", (int)value, typeof( DefaultableBoolean ) );

				this.rightAlignDropDown = value;
				
				// Notification happens only after the new value is stored, so listeners read the
				// updated setting.
				this.NotifyPropChange( EditorButtonPropertyId.RightAlignDropDown );
			}
		}
        #endregion //RightAlignDropDown	
    
        #endregion //Properties
    
        #region Base Class Overrides

		#region AccessibleRole	
	
		/// <summary>
		/// Returns the AccessibleRole which represents the button.
		/// </summary>
		protected override AccessibleRole AccessibleRole 
		{ 
			get 
			{
				// Reports the button as a drop-down button so accessibility tools present it as
				// opening a list or panel.
				return AccessibleRole.ButtonDropDown;
			}
		}
		#endregion //AccessibleRole
    
		#region GetDefaultAction
		/// <summary>
		/// Returns the default action on the associated accessible object.
		/// </summary>
		/// <param name="buttonAccessibleObject"><see cref="AccessibleObject"/> associated with button</param>
		/// <returns>Default action</returns>
		protected override string GetDefaultAction(AccessibleObject buttonAccessibleObject)
		{
			EditorButtonBase.EditorButtonBaseAccessibleObject buttonAccessibility = 
				AccessibleObjectWrapper.FromAccessibleObject(buttonAccessibleObject) as EditorButtonBase.EditorButtonBaseAccessibleObject;

			// A null result means the object is not an editor button accessible object, so no
			// default action is reported.
			if (buttonAccessibility == null)
			{
				return null;
			}

			EmbeddableEditorBase.EmbeddableEditorAccessibleObject embeddableEditorAccessibility = buttonAccessibility.InternalParent;
			// Without an editor parent there is no edit state to check, so no action name is
			// given.
			if (embeddableEditorAccessibility == null)
			{
				return null;
			}

			// The action name must agree with DoDefaultAction: report "close up" only in the exact
			// case where invoking the action would close the drop-down.
			if (embeddableEditorAccessibility.IsInEditMode && this.IsDroppedDown)
			{		
				return SR.GetString("AccessibleActionCloseUp"); 
			}
			else
			{
				return SR.GetString("AccessibleActionDropDown"); 
			}
		}
		#endregion //GetDefaultAction

		#region UIRoleName
		
		/// <summary>
		/// The component name for the Appearance UI element roles
		/// </summary>
		protected internal override string UIRoleName { get { return "DropDownEditorButton"; } }
		#endregion //UIRoleName	

		#region InitializeFrom

		/// <summary>
		/// Initialize the properties from another instance.
		/// </summary>
		/// <param name="button">The instance to initialize from.</param>
		protected internal override void InitializeFrom(EditorButtonBase button)
		{
			// make sure we call the base class first since it may
			// end up setting our own properties
			//
			base.InitializeFrom(button);

			DropDownEditorButtonBase source = button as DropDownEditorButtonBase;

			// Buttons that are not drop-down buttons carry no alignment setting, so only the
			// base-class state is copied.
			if ( null == source )
				return;

			// Copies the field directly rather than using the property setter, so copying settings
			// raises no property-change notification.
			this.rightAlignDropDown = source.rightAlignDropDown;
		}
		#endregion //InitializeFrom

		#endregion // Base Class Overrides

		#region Methods

		#region Virtual

		#region OnAfterCloseUp

        /// <summary>
        /// Invoked when the associated dropdown has been closed.
        /// </summary>
        /// <param name="e">An <see cref="EditorButtonEventArgs"/> instance.</param>
        protected virtual void OnAfterCloseUp(EditorButtonEventArgs e)
        {
            // Raises the event only when at least one handler is attached. Derived classes that
            // override this should call the base to keep AfterCloseUp firing.
            if (null != this.afterCloseUpDelegate)
                this.afterCloseUpDelegate(this, e);
        }
		#endregion // OnAfterCloseUp

		#region OnBeforeDropDown

        /// <summary>
        /// Invoked before the associated dropdown is dropped down.
        /// </summary>
        /// <param name="e">An <see cref="BeforeEditorButtonDropDownEventArgs"/> instance.</param>
        protected virtual void OnBeforeDropDown(BeforeEditorButtonDropDownEventArgs e)
        {
            // Handlers run before the drop-down opens, so they can inspect or adjust the event
            // arguments first. Overrides should call the base to keep BeforeDropDown firing.
            if (null != this.beforeDropDownDelegate)
                this.beforeDropDownDelegate(this, e);
        }
		#endregion //OnBeforeDropDown

		#endregion // Virtual

		#region Protected
        
		#region CalculatePreferredSize

		/// <summary>
		/// Returns the preferred size of the button.
		/// </summary>
		/// <param name="buttonInfo">Information about the button and owner</param>
		/// <returns>Size object representing the preferred size of the button.</returns>
		protected override Size CalculatePreferredSize( EditorButtonInfo buttonInfo )
		{
			Size size = base.CalculatePreferredSize( buttonInfo );

			if ( this.HasText || this.HasImage )
			{
				// Extra width is added only when the button shows text or an image, leaving room
				// for the drop-down arrow beside the content; for example a base width of 40
				// becomes 50. A button with neither keeps the base size.
				size.Width += 10;
			}

			return size;
		}
		#endregion //CalculatePreferredSize

        #endregion // Protected

        #region Private
		#region DoDefaultAction

		/// <summary>
		/// Executes the editor button default action.
		/// </summary>
		/// <param name="buttonAccessibleObject">An automation peer that represents EditorButton</param>
		protected override void DoDefaultAction(AccessibleObject buttonAccessibleObject)
		{
			EditorButtonBase.EditorButtonBaseAccessibleObject buttonAccessibility =
				AccessibleObjectWrapper.FromAccessibleObject(buttonAccessibleObject) as EditorButtonBase.EditorButtonBaseAccessibleObject;

			if (buttonAccessibility == null)
			{
				return;
			}

			EmbeddableEditorBase.EmbeddableEditorAccessibleObject embeddableEditorAccessibility = buttonAccessibility.InternalParent;
			if (embeddableEditorAccessibility == null)
			{
				return;
			}
			
			// Same toggle rule as the UI Automation overload, keyed off the accessible parent's
			// edit state so both accessibility paths behave alike.
			if (embeddableEditorAccessibility.IsInEditMode && this.IsDroppedDown)
			{
				this.CloseUp();
			}			
			else
			{
				// DropDown is reached only after edit mode is entered; a refused edit mode leaves
				// the button as it was.
				if (!embeddableEditorAccessibility.EnterEditMode())
					return;
				
				this.DropDown();
			}
		}
		#endregion //DoDefaultAction

        #endregion // Private

        #endregion // Methods

        #region Events

        #region AfterCloseUp

		/// <summary>
		/// Occurs after the associated dropdown has been closed up.
		/// </summary>
		public event EditorButtonEventHandler       AfterCloseUp
		{
			// Handlers are combined into the private field so OnAfterCloseUp can invoke them
			// directly.
			add    { this.afterCloseUpDelegate += value; }
			remove { this.afterCloseUpDelegate -= value; }
		}
		#endregion //AfterCloseUp

		#region BeforeDropDown

        /// <summary>
		/// Occurs before the associated dropdown is dropped down.
		/// </summary>
		public event BeforeEditorButtonDropDownEventHandler       BeforeDropDown
		{
			// Handlers are combined into the private field so OnBeforeDropDown can invoke them
			// directly.
			add    { this.beforeDropDownDelegate += value; }
			remove { this.beforeDropDownDelegate -= value; }
		}
		#endregion //BeforeDropDown

		#endregion // Events
    }
	#endregion // DropDownEditorButtonBase Class
}
