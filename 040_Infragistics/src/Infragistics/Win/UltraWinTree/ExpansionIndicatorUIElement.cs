using System;
using System.Drawing;
using Infragistics.Win;
using Infragistics.Win.AppStyling;
using Infragistics.Win.Touch;

namespace Infragistics.Win.UltraWinTree
{
	/// <summary>
	/// UI Element for the expansion indicator.
	/// </summary>
[ System.Runtime.InteropServices.ComVisible(true) ]
	public class ExpansionIndicatorUIElement : Infragistics.Win.ExpansionIndicatorUIElement
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="ExpansionIndicatorUIElement"/> class.
		/// </summary>
		/// <param name="parent"></param>
		public ExpansionIndicatorUIElement( UIElement parent ) : base( parent )
		{
			// Asks the tree whether to register this indicator for animation; nothing happens
			// outside an UltraTree.
			UltraTree tree = this.Control as UltraTree;

			if ( tree != null )
				tree.AddExpansionIndicatorToAnimationListIfNeeded( this );
		}

		/// <summary>
		/// Resolves the appearance of the expansion indicator.
		/// </summary>
		/// <param name="appearance"></param>
		/// <param name="requestedProps"></param>
		protected override void InitAppearance( ref AppearanceData appearance, ref AppearancePropFlags requestedProps ) 
		{
			// Limits the request to background, foreground, border and image properties before the
			// node resolves them.
			requestedProps &= ApplicationStylingUtilities.BackgroundPropFlags | ApplicationStylingUtilities.ForegroundPropFlags | ApplicationStylingUtilities.BorderPropFlags | ApplicationStylingUtilities.ImagePropFlags;

			// Passes the hover state so the node can pick the hot-tracked appearance.
			this.Node.ResolveExpansionIndicatorAppearance( ref appearance, ref requestedProps, this.IsMouseOver );

			// We don't want the image to be used here.
			//
			requestedProps = requestedProps & ~ApplicationStylingUtilities.ImagePropFlags;
		}

		#region Node
		/// <summary>
		/// Returns the node that created the expansion indicator.
		/// </summary>
		public UltraTreeNode Node
		{ 
			// Null if the element has no node context, and IsOpen and Toggle then throw.
			get { return (UltraTreeNode)this.GetContext( typeof( UltraTreeNode ) ); }
		}
		#endregion //Node

		/// <summary>
		/// Toggles the expansion state of the node that this indicator belongs to.
		/// </summary>
		protected override void Toggle( ) 		    
		{
			UltraTreeNode node = this.Node;
			UltraTree tree = null != node ? node.Control : null;
			// Set only when an edit is ended here, because only then does the UI need rebuilding.
			bool refresh = false;

			if ( null != tree )
			{
				// End any label or cell edit operation before toggling, because the editor
				// isn't aware of the node's position being animated.
				// 
				UltraTreeNode activeNode = tree.ActiveNode;
				if ( null != activeNode )
				{
					// When an edit is lost as a result of the toggle, refresh the UI explicitly
					// before the animation starts.
					// 
					refresh = activeNode.IsEditing || tree.IsCellInEditMode;

					// Passing false means the edit is committed, not cancelled; a handler can
					// still refuse and keep the edit open.
					if ( activeNode.IsEditing )
						activeNode.EndEdit( false );
					else if ( tree.IsCellInEditMode )
						activeNode.EndCellEdit( false );

					// If a label edit operation or a cell edit is cancelled, return.
					// 
					if ( activeNode.IsEditing || tree.IsCellInEditMode )
						return;
				}
			}

			// Only let the user expand/collapse nodes if the node is enabled.
			// 
			if ( this.Node.EnabledResolved )
				this.Node.Toggle( );

			// tree is non-null here because refresh is only set inside the tree branch.
			if ( refresh )
			{
				// Dirty then verify, so the elements are rebuilt right away rather than at the
				// next paint.
				tree.UIElement.DirtyChildElements( true );
				tree.UIElement.VerifyChildElements( );
			}
		}

		/// <summary>
		/// Indicates whether the element is open.
		/// </summary>
		public override bool IsOpen
		{
			get
			{
				// The indicator draws as open exactly when its node is expanded.
				return this.Node.Expanded;
			}
		}

		/// <summary>
		/// Gives other tree code access to the protected Toggle.
		/// </summary>
		internal void ToggleInternal( )
		{
			this.Toggle( );
		}

		/// <summary>
		/// Returns the <see cref="UIRole"/> corresponsding to the element. May be null if the element does not have a <see cref="UIRole"/> associated with it.
		/// </summary>
		/// <remarks>
		/// <p class="body">Element's that don't have a role set on them themselves may inherit their role from their
		/// ancestor elements. If there is no role for this instance of the element then null is returned. You
		/// should use ApplicationStyle that was returned by <see cref="UIRoleBase.StyleSetResolved"/> to find out
		/// the default <see cref="UIRoleBase"/> for this element.</p>
		/// </remarks>
		public override UIRole UIRole
		{
			get
			{
				UltraTree tree = this.Control as UltraTree;
				UltraTreeRole role = null != tree ? tree.ComponentRole as UltraTreeRole : null;

				if ( null == role )
					return null;

				// Null when the tree has no styling role, which lets the element fall back to
				// inherited roles.
				return role.GetRole( UltraTreeRoleInfo.ToInteger( UltraTreeApplicationStylingRole.TreeNodeExpansionIndicator ) );
			}
		}

		/// <summary>
		/// Returns a boolean indicating whether the specified point(Point object) lies within the elements clipping rectangle.
		/// </summary>
		/// <remarks>
		/// <p class="body">This method will call the ContainsHelper method on each child element until this method returns true. If it is not contained within any of the child element's rect then we call the ContainsHelper method on the current instance of the element and return the value.</p>
		/// </remarks>
		/// <param name="point">A Point object that you would like to find out whether it is contained within the element's clipping rect.</param>
		/// <param name="ignoreClipping">A boolean flag that indicated whether the element's clipping rect should be considered.</param>
		/// <returns>A Boolean indicating if the point was contained within the elements clipping rect.</returns>
		public override bool Contains(Point point, bool ignoreClipping)
		{
			// The enlarged touch target applies only when clipping is ignored; other hit tests use
			// the normal rectangle.
			if ( this.AreTouchMetricsEnabled && ignoreClipping )
			{
				Size size = TouchUtilities.GetTouchElementSize( );
				Rectangle rect = this.DrawingRect;
				// The target is centred on the indicator's centre. For example, a 20x20 touch
				// size and a drawing rect of (100,50,10,10) give the rectangle (95,45,20,20).
				Rectangle touchTargetRect = new Rectangle( rect.X + rect.Width / 2 - size.Width / 2,
					rect.Y + rect.Height / 2 - size.Height / 2, size.Width, size.Height );

				return touchTargetRect.Contains( point );
			}

			return base.Contains( point, ignoreClipping );
		}
	}
}
