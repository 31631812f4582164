#region Using directives

using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using Infragistics.Shared;
using System.Security;
using System.Security.Permissions;
using System.Text;
using Infragistics.Shared.Serialization;
using Infragistics.Win.Layout;

#endregion // Using directives

namespace Infragistics.Win.UltraWinTree
{
    #region UltraTreeNodeLayoutInfo

    /// <summary>
    /// Stores properties to affect the layout a node's cell and label areas in each column.
    /// </summary>
    [System.ComponentModel.TypeConverter(typeof(System.ComponentModel.ExpandableObjectConverter))]
    [Serializable()]
    [ComVisible(true)]
    public class UltraTreeNodeLayoutInfo : Infragistics.Shared.SubObjectBase, System.Runtime.Serialization.ISerializable, System.Runtime.Serialization.IDeserializationCallback, ILayoutItem, IGridBagConstraint
    {
        #region Private Variables

		private UltraTreeNodeColumn owningColumn = null;
        private LayoutSizing	   allowCellSizing	 = LayoutSizing.Default;
        private LayoutSizing       allowLabelSizing  = LayoutSizing.Default;
        private Infragistics.Win.Layout.Insets          cellInsets        = null;
        private Infragistics.Win.Layout.Insets          labelInsets       = null;
        private NodeLayoutLabelPosition labelPosition     = NodeLayoutLabelPosition.Default;
        private int                labelSpan         = LABEL_SPAN_DEFAULT;
        private Size               minimumCellSize   = new Size(0, 0);
	    private Size               minimumLabelSize  = new Size(0, 0);
        private int                originX           = ORIGIN_DEFAULT;
        private int                originY           = ORIGIN_DEFAULT;  
        private Size               preferredCellSize = new Size(0, 0);
	    private Size               preferredLabelSize= new Size(0, 0);
        private int                spanX             = SPAN_DEFAULT;
        private int                spanY             = SPAN_DEFAULT;
        private float              weightX           = WEIGHT_DEFAULT;
        private float              weightY           = WEIGHT_DEFAULT;

        private LayoutPositionInfo cachedLayoutPositionInfo = null;

        private bool shouldPositionLabelElement = false;
        private bool shouldPositionCellElement = false;
        #endregion // Private Variables

        #region Constructors

        /// <summary>
        /// UltraTreeNodeLayoutInfo constructor.
        /// </summary>
        public UltraTreeNodeLayoutInfo()
        {
        }

        /// <summary>
        /// Used when a column creates its own layout info; the public constructor leaves
        /// owningColumn null until InitColumn sets it.
        /// </summary>
        internal UltraTreeNodeLayoutInfo(UltraTreeNodeColumn owningColumn)
        {
            this.owningColumn = owningColumn;
        }


        #endregion // Constructors

        #region Public Properties

        #region AllowCellSizing

        /// <summary>
        /// Returns or sets whether the cell element of the owning node can be resized.
        /// </summary>
        /// <remarks>
        /// <p class="body">Use the <b>AllowCellSizing</b> property to allow interactive resizing of the cell areas of a node.</p>
        /// <p class="body">The <b>AllowCellSizing</b> property determines if the user can select and drag a border of a node's cell area to resize the width or height of the cell.</p>
        /// <p class="note"><b>Note: </b>Node cell sizing is only supported when the label style is set to <b>Separate</b>.</p>
        /// </remarks>
        [LocalizedCategory("LC_Behavior")]
        [LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_AllowCellSizing")]
        public LayoutSizing AllowCellSizing
        {
            get { return this.allowCellSizing; }
            set
            {
                // Only an actual change raises a notification, so setting the same value again
                // does not trigger a relayout.
                if (value != this.allowCellSizing)
                {
                    this.allowCellSizing = value;
                    this.NotifyPropChange(PropertyIds.AllowCellSizing);
                }
            }
        }

		/// <summary>
		/// Returns true if the AllowCellSizing property should be serialized.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		protected bool ShouldSerializeAllowCellSizing()
		{
			return this.allowCellSizing != LayoutSizing.Default;
		}

		/// <summary>
		/// Resets the AllowCellSizing property to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetAllowCellSizing()
		{
			this.AllowCellSizing = LayoutSizing.Default;
		}

        #endregion // AllowCellSizing
        
        #region AllowLabelSizing

        /// <summary>
        /// Returns or sets whether the label element of the owning node can be resized.
        /// </summary>
        /// <remarks>
        /// <p class="body">Use the <b>AllowLabelSizing</b> property to allow interactive resizing of the label areas of a node.</p>
        /// <p class="body">The <b>AllowLabelSizing</b> property determines if the user can select and drag a border of a node's label area to resize the width or height of the label.</p>
        /// <p class="note"><b>Note: </b>Node label sizing is only supported when the label style is set to <b>Separate</b>.</p>
        /// </remarks>
        [LocalizedCategory("LC_Behavior")]
        [LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_AllowLabelSizing")]
        public LayoutSizing AllowLabelSizing
        {
            get { return this.allowLabelSizing; }
            set
            {
                if (value != this.allowLabelSizing)
                {
                    this.allowLabelSizing = value;
                    this.NotifyPropChange(PropertyIds.AllowLabelSizing);
                }
            }
        }

		/// <summary>
		/// Returns true if the AllowLabelSizing property should be serialized.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		protected bool ShouldSerializeAllowLabelSizing()
		{
			return this.allowLabelSizing != LayoutSizing.Default;
		}

		/// <summary>
		/// Resets the AllowLabelSizing property to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetAllowLabelSizing()
		{
			this.AllowLabelSizing = LayoutSizing.Default;
		}

        #endregion // AllowLabelSizing

        #region CellInsets

        /// <summary>
        /// Returns or sets the insets of the cell.
        /// </summary>
        /// <remarks>
        /// <p class="body">The <b>Cell Insets</b> define the amount of space between the interior cell border and the exterior border that surrounds the node.</p>
        /// </remarks>
        [LocalizedCategory("LC_Behavior")]
        [LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_CellInsets")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public Infragistics.Win.Layout.Insets CellInsets
        {
            // Created on demand and hooked to change notification, so edits to the inset values
            // raise a LayoutInfo change through OnSubObjectPropChanged.
            get 
            {
                if (this.cellInsets == null)
                {
                    this.cellInsets = new Infragistics.Win.Layout.Insets();

                    this.cellInsets.SubObjectPropChanged += SubObjectPropChangeHandler;
                }

                return this.cellInsets;
            }
        }

		/// <summary>
		/// Returns true if this property should be serialized.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		protected bool ShouldSerializeCellInsets()
		{
			// Testing the field instead of the property avoids creating insets just to check them.
			return this.cellInsets != null && this.cellInsets.ShouldSerialize();
		}

        /// <summary>
        /// Resets this property to its default values.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public void ResetCellInsets()
        {
            // Resets values in place rather than dropping the object, so the event hook and any
            // outside references stay valid.
            if ( this.cellInsets != null )
                this.cellInsets.Reset();
        }
	
        #endregion // CellInsets

        #region Column

        /// <summary>
        /// Returns the <see cref="UltraTreeNodeColumn"/> object associated with this <see cref="UltraTreeNodeLayoutInfo"/> object.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public UltraTreeNodeColumn Column
        {
            get { return this.owningColumn; }
        }
        #endregion // Column

        #region LabelInsets

        /// <summary>
        /// Returns or sets the insets of the label.
        /// </summary>
        /// <remarks>
        /// <p class="body">The <b>Label Insets</b> define the amount of space between the interior label border and the exterior border that surrounds the label area.</p>
        /// </remarks>
        [LocalizedCategory("LC_Behavior")]
        [LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_LabelInsets")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public Infragistics.Win.Layout.Insets LabelInsets
        {
            // Created on demand and hooked to change notification, so edits to the inset values
            // raise a LayoutInfo change through OnSubObjectPropChanged.
            get 
            {
                if (this.labelInsets == null)
                {
                    this.labelInsets = new Infragistics.Win.Layout.Insets();

                    this.labelInsets.SubObjectPropChanged += SubObjectPropChangeHandler;
                }
                return this.labelInsets;
            }
        }

		/// <summary>
		/// Returns true if this property should be serialized.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		protected bool ShouldSerializeLabelInsets()
		{
			return this.labelInsets != null && this.labelInsets.ShouldSerialize();
		}

        /// <summary>
        /// Resets this property to its default values.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public void ResetLabelInsets()
        {
            if ( this.labelInsets != null )
                this.labelInsets.Reset();
        }
	
        #endregion // LabelInsets

        #region LabelPosition

        /// <summary>
        /// Returns or sets where the label should be positioned relative to the cell.
        /// </summary>
        [LocalizedCategory("LC_Behavior")]
        [LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_LabelPosition")]
        public NodeLayoutLabelPosition LabelPosition
        {
            get { return this.labelPosition; }
            set
            {
                if (value != this.labelPosition)
                {
                    this.labelPosition = value;
                    this.NotifyPropChange(PropertyIds.LabelPosition);
                }
            }
        }

		/// <summary>
		/// Returns true if the LabelPosition property should be serialized.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		protected bool ShouldSerializeLabelPosition()
		{
			return this.LabelPosition != NodeLayoutLabelPosition.Default;
		}

		/// <summary>
		/// Resets the LabelPosition property to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetLabelPosition()
		{
			this.LabelPosition = NodeLayoutLabelPosition.Default;
		}

        #endregion // LabelPosition

        #region LabelSpan

        /// <summary>
        /// Returns or sets how many cell units the label should span.
        /// </summary>
        /// <remarks>
        /// <p class="body">Use the <b>LabelSpan</b> property to determine how many cell units the label should span.</p>
        /// <p class="note"><b>Note: </b>The amount of space that the label spans will always be limited by the amount of space the cells in the same column span.</p>
        /// </remarks>
        [LocalizedCategory("LC_Behavior")]
        [LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_LabelSpan")]
        public int LabelSpan
        {
            get { return this.labelSpan; }
            set
            {
                if (value != this.labelSpan)
                {
                    this.labelSpan = value;
                    this.NotifyPropChange(PropertyIds.LabelSpan);
                }
            }
        }

		/// <summary>
		/// Returns true if the LabelSpan property should be serialized.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		protected bool ShouldSerializeLabelSpan()
		{
			return this.LabelSpan != LABEL_SPAN_DEFAULT;
		}

		/// <summary>
		/// Resets the LabelSpan property to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetLabelSpan()
		{
			this.LabelSpan = LABEL_SPAN_DEFAULT;
		}

        /// <summary>
        /// Caps the label span by the node span along the axis the label sits on. For example, with
        /// a Left label, SpanX 3 and LabelSpan 5, the result is 3. With a Top or Bottom label SpanY
        /// is the cap instead, and for any other position maxSpan stays 0, so LabelSpan is returned
        /// as set.
        /// </summary>
        internal int LabelSpanResolved
        {
            get
            {
                // Uses the column set's resolved label position, not this object's LabelPosition,
                // and needs owningColumn and its ColumnSet to be set.
                NodeLayoutLabelPosition labelPos = this.owningColumn.ColumnSet.SettingsResolved.LabelPosition;
                int maxSpan = 0;

                if ( labelPos == NodeLayoutLabelPosition.Left || labelPos == NodeLayoutLabelPosition.Right )
                    maxSpan = this.SpanX;
                else if ( labelPos == NodeLayoutLabelPosition.Top || labelPos == NodeLayoutLabelPosition.Bottom )
                    maxSpan = this.SpanY;

                // A zero or negative span (Remainder or Relative) gives no usable cap, so the
                // label span passes through unchanged.
                if (maxSpan <= 0)
                    return this.LabelSpan;
                
                return Math.Min(maxSpan, this.LabelSpan);
            }
        }

        #endregion // LabelSpanResolved

        #region MinimumCellSize

        /// <summary>
        /// Returns or sets the minimum cell size.
        /// </summary>
        /// <remarks>
        /// <p class="body">The <b>MinimumCellSzie</b> property determines the minimum size of the cell area.</p>
        /// </remarks>
        [LocalizedCategory("LC_Behavior")]
        [LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_MinimumCellSize")]
        public Size MinimumCellSize
        {
            get { return this.minimumCellSize; }
            set
            {
				if ( value != this.minimumCellSize )
				{
					this.minimumCellSize = value;
					this.NotifyPropChange(PropertyIds.MinimumCellSize);
				}
            }
        }

		/// <summary>
		/// Returns true if the MinimumCellSize property should be serialized.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		protected bool ShouldSerializeMinimumCellSize()
		{
			return this.minimumCellSize != Size.Empty;
		}

		/// <summary>
		/// Resets the MinimumCellSize property to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetMinimumCellSize()
		{
			this.MinimumCellSize = Size.Empty;
		}
	
        #endregion // MinimumCellSize

        #region MinimumLabelSize

        /// <summary>
        /// Returns or sets the minimum label size.
        /// </summary>
        /// <remarks>
        /// <p class="body">The <b>MinimumLabelSize</b> property determines the minimum size of the label area.</p>
        /// </remarks>
        [LocalizedCategory("LC_Behavior")]
        [LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_MinimumLabelSize")]
        public Size MinimumLabelSize
        {
            get { return this.minimumLabelSize; }
            set
            {
                if ( value != this.minimumLabelSize )
				{
					this.minimumLabelSize = value;
					this.NotifyPropChange(PropertyIds.MinimumLabelSize);
				}
            }
        }

		/// <summary>
		/// Returns true if the MinimumLabelSize property should be serialized.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		protected bool ShouldSerializeMinimumLabelSize()
		{
			return this.minimumLabelSize != Size.Empty;
		}

		/// <summary>
		/// Resets the MinimumLabelSize property to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetMinimumLabelSize()
		{
			this.MinimumLabelSize = Size.Empty;
		}

        #endregion // MinimumLabelSize

        #region OriginX

        /// <summary>
        /// Returns or sets the horizontal position where the node will be placed in the grid (column).
        /// </summary>
        /// <remarks>
        /// <p class="body">The <b>OriginX</b> property determines the horizontal grid (column) position where the node will be placed.</p>
        /// <p class="note"><b>Note: </b>A value of -1 indicates to have the node positioned in the next available horizontal location.</p>
        /// </remarks>
        [LocalizedCategory("LC_Behavior")]
        [LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_OriginX")]
        public int OriginX
        {
            get { return this.originX; }
            set
            {
                if (value != this.originX)
                {
                    this.originX = value;
                    this.NotifyPropChange(PropertyIds.OriginX);
                }
            }
        }

		/// <summary>
		/// Returns true if the OriginX property should be serialized.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		protected bool ShouldSerializeOriginX()
		{
			return this.OriginX != ORIGIN_DEFAULT;
		}

		/// <summary>
		/// Resets the OriginX property to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetOriginX()
		{
			this.OriginX = ORIGIN_DEFAULT;
		}

        /// <summary>
        /// Gets the resolved origin x value.
        /// </summary> 
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable( false )]
        public int OriginXResolved 
        {
            get 
            {
                // An explicit origin wins; -1 falls back to the position the layout manager
                // computed.
                if (this.originX != ORIGIN_DEFAULT)
                    return this.originX;

                return this.LayoutPositionInfo.OriginX;
            }
        }

        #endregion // OriginX

        #region OriginY

        /// <summary>
        /// Returns or sets the vertical position where the node will be placed in the grid (row).
        /// </summary>
        /// <remarks>
        /// <p class="body">The <b>OriginY</b> property determines the vertical grid (row) position where the node will be placed.</p>
        /// <p class="note"><b>Note: </b>A value of -1 indicates to have the node positioned in the next available vertical location.</p>
        /// </remarks>
        [LocalizedCategory("LC_Behavior")]
        [LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_OriginY")]
        public int OriginY
        {
            get { return this.originY; }
            set
            {
                if (value != this.originY)
                {
                    this.originY = value;
                    this.NotifyPropChange(PropertyIds.OriginY);
                }
            }
        }

		/// <summary>
		/// Returns true if the OriginY property should be serialized.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		protected bool ShouldSerializeOriginY()
		{
			return this.OriginY != ORIGIN_DEFAULT;
		}

		/// <summary>
		/// Resets the OriginY property to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetOriginY()
		{
			this.OriginY = ORIGIN_DEFAULT;
		}

        /// <summary>
        /// Gets the resolved origin y value.
        /// </summary> 
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable( false )]
        public int OriginYResolved 
        {
            get 
            {
                // An explicit origin wins; -1 falls back to the position the layout manager
                // computed.
                if (this.originY != ORIGIN_DEFAULT)
                    return this.originY;
                UltraTreeColumnSet columnSet = this.Column.ColumnSet;
                return this.LayoutPositionInfo.OriginY;
            }
        }

        #endregion // OriginY
        
        #region PreferredCellSize

        /// <summary>
        /// Returns or sets the preferred cell size.
        /// </summary>
        /// <remarks>
        /// <p class="body">The <b>PreferredCellSize</b> property determines the size of the cell area.</p>
        /// </remarks>
        [LocalizedCategory("LC_Behavior")]
        [LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_PreferredCellSize")]
        public Size PreferredCellSize
        {
            get { return this.preferredCellSize; }
            set
            {
                this.SetPreferredCellSizeHelper(value);
            }
        }

        internal void SetPreferredCellSizeHelper(Size value)
        {
            this.SetPreferredCellSizeHelper( value, false );
        }

        /// <summary>
        /// With autoSize true the size is stored and a change is raised even if it is equal to the
        /// current size. A negative width or height throws before any state changes.
        /// </summary>
        internal void SetPreferredCellSizeHelper(Size value, bool autoSize)
        {
            if ( value != this.preferredCellSize || autoSize )
            {
                // Zero is allowed, because Size.Empty is the "not set" value that Reset uses.
                if ( value.Width < 0 || value.Height < 0 )
                    throw new ArgumentException( SR.GetString("UltraTreeNodeLayoutInfo_Exception_InvalidSize") );

				this.preferredCellSize = value;

                UltraTreeNodeColumn column = this.Column;
                
                // When the label does not determine the width, the cell size drives it, so this
                // column is marked as the last one resized.
                if (column != null && 
					false == column.SettingsResolved.LabelDeterminesWidth &&
					null != column.ColumnSet )
                    column.ColumnSet.LayoutManager.LastResizedColumn = column;

                this.NotifyPropChange(PropertyIds.PreferredCellSize);
            }
        }

		/// <summary>
		/// Returns true if the PreferredCellSize property should be serialized.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		protected bool ShouldSerializePreferredCellSize()
		{
			return this.preferredCellSize != Size.Empty;
		}

		/// <summary>
		/// Resets the PreferredCellSize property to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetPreferredCellSize()
		{
			this.PreferredCellSize = Size.Empty;
		}
	
        #endregion // PreferredCellSize

        #region PreferredLabelSize

        /// <summary>
        /// Returns or sets the preferred label size.
        /// </summary>
        /// <remarks>
        /// <p class="body">The <b>PreferredLabelSize</b> property determines the size of the label area.</p>
        /// </remarks>
        [LocalizedCategory("LC_Behavior")]
        [LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_PreferredLabelSize")]
        public Size PreferredLabelSize
        {
            get { return this.preferredLabelSize; }
            set 
            {
                this.SetPreferredLabelSizeHelper(value);
            }
        }

        internal void SetPreferredLabelSizeHelper(Size value)
        {
            this.SetPreferredLabelSizeHelper( value, false );
        }

        /// <summary>
        /// Like SetPreferredCellSizeHelper: autoSize forces the update even for an equal value, and
        /// a negative width or height throws before anything is stored.
        /// </summary>
        internal void SetPreferredLabelSizeHelper(Size value, bool autoSize)
        {
            if ( value != this.preferredLabelSize || autoSize )
            {
                if ( value.Width < 0 || value.Height < 0 )
                    throw new ArgumentException( SR.GetString("UltraTreeNodeLayoutInfo_Exception_InvalidSize") );

				this.preferredLabelSize = value;

				UltraTreeNodeColumn column = this.Column;
                
                // The reverse of the cell case: the label size marks the column as last resized
                // only when the label determines the width.
                if ( column != null && 
					column.SettingsResolved.LabelDeterminesWidth &&
					null != column.ColumnSet )
                    column.ColumnSet.LayoutManager.LastResizedColumn = column;

                this.NotifyPropChange(PropertyIds.PreferredLabelSize);
            }
        }

		/// <summary>
		/// Returns true if the PreferredLabelSize property should be serialized.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		protected bool ShouldSerializePreferredLabelSize()
		{
			return this.preferredLabelSize != Size.Empty;
		}

		/// <summary>
		/// Resets the PreferredLabelSize property to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetPreferredLabelSize()
		{
			this.PreferredLabelSize = Size.Empty;
		}

        #endregion // PreferredLabelSize

        #region ShouldPositionCellElement

        internal bool ShouldPositionCellElement
        {
            get { return this.shouldPositionCellElement; }
            set { this.shouldPositionCellElement = value; }
        }
        #endregion // ShouldPositionCellElement

        #region ShouldPositionLabelElement

        internal bool ShouldPositionLabelElement
        {
            get { return this.shouldPositionLabelElement; }
            set { this.shouldPositionLabelElement = value; }
        }
        #endregion // ShouldPositionLabelElement

        #region SpanX

        /// <summary>
        /// Returns or sets how many grid (row) cell units the node should span.
        /// </summary>
        /// <remarks>
        /// <p class="body">Use the <b>SpanX</b> property to determine how many grid (column) cell units the node should span.</p>
        /// <p class="note"><b>Note: </b>-1 = Relative, 0 = Remainder, >0 = Explicit</p>
        /// </remarks>
        [LocalizedCategory("LC_Behavior")]
        [LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_SpanX")]
        public int SpanX
        {
            // An unset span (SPAN_DEFAULT, -2) reads back as 2, so callers never see -2 here;
            // SpanXResolved reads the raw field and uses the cached layout position instead.
            get { return this.spanX == SPAN_DEFAULT ? 2 : this.spanX; }
            set
            {
                if (value != this.spanX)
                {
                    this.spanX = value;
                    this.NotifyPropChange(PropertyIds.SpanX);
                }
            }
        }

		/// <summary>
		/// Returns true if the SpanX property should be serialized.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		protected bool ShouldSerializeSpanX()
		{
			return this.spanX != SPAN_DEFAULT;
		}

		/// <summary>
		/// Resets the SpanX property to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetSpanX()
		{
			// Assigns -2 through the setter; the getter then reports 2 again, while
			// ShouldSerializeSpanX returns false because it checks the field.
			this.SpanX = SPAN_DEFAULT;
		}

        internal int SpanXResolved
        {
            get
            {
                // An explicit span wins; SPAN_DEFAULT falls back to the span the layout manager
                // computed.
                if (this.spanX != SPAN_DEFAULT)
                    return this.spanX;

                return this.LayoutPositionInfo.SpanX;
            }
        }

        #endregion // SpanX

        #region SpanY

        /// <summary>
        /// Returns or sets how many grid (column) cell units the node should span.
        /// </summary>
        /// <remarks>
        /// <p class="body">Use the <b>SpanY</b> property to determine how many grid (row) cell units the node should span.</p>
        /// <p class="note"><b>Note: </b>-1 = Relative, 0 = Remainder, >0 = Explicit</p>
        /// </remarks>
        [LocalizedCategory("LC_Behavior")]
        [LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_SpanY")]
        public int SpanY
        {
            // An unset span (SPAN_DEFAULT, -2) reads back as 2, so callers never see -2 here;
            // SpanYResolved reads the raw field and uses the cached layout position instead.
            get { return this.spanY == SPAN_DEFAULT ? 2 : this.spanY; }
            set
            {
                if (value != this.spanY)
                {
                    this.spanY = value;
                    this.NotifyPropChange(PropertyIds.SpanY);
                }
            }
        }

		/// <summary>
		/// Returns true if the SpanY property should be serialized.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		protected bool ShouldSerializeSpanY()
		{
			return this.spanY != SPAN_DEFAULT;
		}

		/// <summary>
		/// Resets the SpanY property to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetSpanY()
		{
			// Assigns -2 through the setter; the getter then reports 2 again, while
			// ShouldSerializeSpanY returns false because it checks the field.
			this.SpanY = SPAN_DEFAULT;
		}

        internal int SpanYResolved
        {
            get
            {
                // An explicit span wins; SPAN_DEFAULT falls back to the span the layout manager
                // computed.
                if (this.spanY != SPAN_DEFAULT)
                    return this.spanY;

                return this.LayoutPositionInfo.SpanY;
            }
        }
	
        #endregion // SpanY

        #region WeightX

        /// <summary>
        /// Returns or sets the relative width of a node in relation to the other nodes in a column.
        /// </summary>
        /// <remarks>
        /// <p class="body">Use the <b>WeightX</b> property to determine the relative width of the cells of a node relative to the other nodes in the column.</p>
        /// <p class="note"><b>Note: </b>Weight will only have an affect when the column is spanning more cell units than the node needs.</p>
        /// </remarks>
        [LocalizedCategory("LC_Behavior")]
        [LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_WeightX")]
        public float WeightX
        {
            get { return this.weightX; }
            set
            {
                if (value != this.weightX)
                {
                    this.weightX = value;
                    this.NotifyPropChange(PropertyIds.WeightX);
                }
            }
        }

		/// <summary>
		/// Returns true if the WeightX property should be serialized.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		protected bool ShouldSerializeWeightX()
		{
			return this.WeightX != WEIGHT_DEFAULT;
		}

		/// <summary>
		/// Resets the WeightX property to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetWeightX()
		{
			this.WeightX = WEIGHT_DEFAULT;
		}

        #endregion // WeightX

        #region WeightY

        /// <summary>
        /// Returns or sets the relative height of a node in relation to the other nodes in a row.
        /// </summary>
        /// <remarks>
        /// <p class="body">Use the <b>WeightY</b> property to determine the relative height of the cells of a node relative to the other nodes in the row.</p>
        /// <p class="note"><b>Note: </b>Weight will only have an affect when the row is spanning more cell units than the node needs.</p>
        /// </remarks>
        [LocalizedCategory("LC_Behavior")]
        [LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_WeightY")]
        public float WeightY
        {
            get { return this.weightY; }
            set
            {
                if (value != this.weightY)
                {
                    this.weightY = value;
                    this.NotifyPropChange(PropertyIds.WeightY);
                }
            }
        }

		/// <summary>
		/// Returns true if the WeightY property should be serialized.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		protected bool ShouldSerializeWeightY()
		{
			return this.WeightY != WEIGHT_DEFAULT;
		}

		/// <summary>
		/// Resets the WeightY property to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetWeightY()
		{
			this.WeightY = WEIGHT_DEFAULT;
		}

        #endregion // WeightY
        #endregion // Public Properties

        #region Internal Properties

        /// <summary>
        /// Creates the cache on first use with origin -1 and span 2 on each axis, then asks the
        /// layout manager to verify node positions on every read so the values returned are
        /// current. Without a column set the cached values come back unverified.
        /// </summary>
        internal LayoutPositionInfo LayoutPositionInfo
        {
            get
            {
                if (this.cachedLayoutPositionInfo == null)
                    this.cachedLayoutPositionInfo = new LayoutPositionInfo(ORIGIN_DEFAULT, ORIGIN_DEFAULT, 2, 2);
				
				// Column must not be null here; only the column set may be missing.
				UltraTreeColumnSet columnset = Column.ColumnSet;
				if(columnset != null)
	                columnset.LayoutManager.VerifyNodeLayoutPositionInfo();

                return this.cachedLayoutPositionInfo;
            }
        }

        /// <summary>
        /// Called to store computed grid positions. It writes the cache directly, without raising a
        /// property change, because these are derived values and not user settings.
        /// </summary>
        internal void SetLayoutPositionInfo(int originX, int originY, int spanX, int spanY)
        {
            if (this.cachedLayoutPositionInfo == null)
                this.cachedLayoutPositionInfo = new LayoutPositionInfo(ORIGIN_DEFAULT, ORIGIN_DEFAULT, 2, 2);

            this.cachedLayoutPositionInfo.OriginX = originX;
            this.cachedLayoutPositionInfo.OriginY = originY;
            this.cachedLayoutPositionInfo.SpanX = spanX;
            this.cachedLayoutPositionInfo.SpanY = spanY;
        }
        #endregion // Internal Properties

        #region Methods

        /// <summary>
        /// Resets all of the property values to their defaults.
        /// </summary>
        public void Reset()
        {
            // Each reset goes through its property setter, so every property that actually changes
            // raises its own notification.
            this.ResetAllowCellSizing();
            this.ResetAllowLabelSizing();
            this.ResetCellInsets();
            this.ResetLabelInsets();
            this.ResetLabelPosition();
            this.ResetLabelSpan();
            this.ResetMinimumCellSize();
            this.ResetMinimumLabelSize();
            this.ResetOriginX();
            this.ResetOriginY();
            this.ResetPreferredCellSize();
            this.ResetPreferredLabelSize();
            this.ResetSpanX();
            this.ResetSpanY();
            this.ResetWeightX();
            this.ResetWeightY();
			
			this.ResetTag();
        }

		/// <summary>
		/// Returns true of any of the properties of this object should be serialized.
		/// </summary>
		public bool ShouldSerialize()
		{
			return 
				this.ShouldSerializeAllowCellSizing() ||
				this.ShouldSerializeAllowLabelSizing() ||
				this.ShouldSerializeCellInsets() ||
				this.ShouldSerializeLabelInsets() ||
				this.ShouldSerializeLabelPosition() ||
				this.ShouldSerializeLabelSpan() ||
				this.ShouldSerializeMinimumCellSize() ||
				this.ShouldSerializeMinimumLabelSize() ||
				this.ShouldSerializeOriginX() ||
				this.ShouldSerializeOriginY() ||
				this.ShouldSerializePreferredCellSize() ||
				this.ShouldSerializePreferredLabelSize() ||
				this.ShouldSerializeSpanX() ||
				this.ShouldSerializeSpanY() ||
				this.ShouldSerializeWeightX() ||
				this.ShouldSerializeWeightY() ||
				this.ShouldSerializeTag();
		}

        #endregion // Methods

        #region Base Class Overrides

        #region ToString

        /// <summary>
        /// Returns an empty string. 
        /// </summary>
        /// <remarks>
        /// <p class="body">The default implementation of <b>ToString</b> returns an empty string.</p>
        /// </remarks>
        public override string ToString()
        {
            // An empty string keeps the expandable property grid row blank rather than showing the
            // type name.
            return string.Empty;
        }

        #endregion // ToString
        #endregion // Base Class Overrides

        #region Internal

        /// <summary>
        /// Attaches the owning column afterwards, for instances made with the public constructor or
        /// by deserialization.
        /// </summary>
        internal void InitColumn(UltraTreeNodeColumn owningColumn)
        {
            this.owningColumn = owningColumn;
        }

        /// <summary>
        /// Applies a drag resize to the label. Only the axis being dragged takes the new value; the
        /// other keeps the column's resolved size. For example, a Horizontal drag to 120x40 with a
        /// current size of 80x20 stores 120x20.
        /// </summary>
        internal void SetLabelSize(Size newSize, LayoutItemResizeDirection direction)
        {
            Size currSize = this.owningColumn.SettingsResolved.PreferredLabelSize;
            Size resolvedSize = 
                direction == LayoutItemResizeDirection.Diagnonal ? new Size(newSize.Width, newSize.Height) :
                direction == LayoutItemResizeDirection.Horizontal ? new Size(newSize.Width, currSize.Height) :
                new Size(currSize.Width, newSize.Height);
			
			this.PreferredLabelSize = resolvedSize;
            
            // When headers sit in a separate area, labels and cells share a width, so a change in
            // width is mirrored onto the cell. A Vertical drag leaves the cell alone.
            if ( LayoutItemResizeDirection.Diagnonal == direction || 
                LayoutItemResizeDirection.Horizontal == direction )
            {
                if ( this.owningColumn.ColumnSet != null &&
                     this.owningColumn.ColumnSet.SettingsResolved.HeadersInSeparateArea )
                {
					this.PreferredCellSize = new Size(
						resolvedSize.Width, 
						this.owningColumn.SettingsResolved.PreferredCellSize.Height);
                }
            }
        }

        /// <summary>
        /// The same as SetLabelSize with the roles swapped: the cell takes the drag and, when
        /// headers sit in a separate area, the label takes the new width.
        /// </summary>
        internal void SetCellSize(Size newSize, LayoutItemResizeDirection direction)
        {
            Size currSize = this.owningColumn.SettingsResolved.PreferredCellSize;
            Size resolvedSize = 
                direction == LayoutItemResizeDirection.Diagnonal ? new Size(newSize.Width, newSize.Height) :
                direction == LayoutItemResizeDirection.Horizontal ? new Size(newSize.Width, currSize.Height) :
                new Size(currSize.Width, newSize.Height);
			
			this.PreferredCellSize = resolvedSize;
			            
            if ( LayoutItemResizeDirection.Diagnonal == direction || 
                LayoutItemResizeDirection.Horizontal == direction )
            {
                if ( this.owningColumn.ColumnSet != null &&
                    this.owningColumn.ColumnSet.SettingsResolved.HeadersInSeparateArea )
                {
                    this.PreferredLabelSize = new Size(
						resolvedSize.Width, 
						this.owningColumn.SettingsResolved.PreferredLabelSize.Height);
                }
            }
        }

        /// <summary>
        /// Returns an empty range when there is no column set, so callers get no adjustment bars
        /// and zero limits.
        /// </summary>
        internal void GetAdjustmentRange(UIElement element,Point point,LayoutItemResizeDirection resizeDirection, out UIElementAdjustmentRangeParams range)
        {
            range = new UIElementAdjustmentRangeParams();
            UltraTreeColumnSet columnSet=this.owningColumn?.ColumnSet;
            if (columnSet == null)
                return;
            UltraTree tree = this.owningColumn.Control;
            Rectangle trClient = tree.ClientRectangle;
            Rectangle deskTopBounds = UIElement.GetDeskTopWorkArea(tree.RectangleToScreen(trClient));
            Rectangle elementBounds = element.DrawingRect;
            Rectangle elementBoundsScreenCords = tree.RectangleToScreen(elementBounds);
            bool separateLabel = columnSet.SettingsResolved.LabelStyle == NodeLayoutLabelStyle.Separate;
            LayoutItemType type = element is UltraTreeNodeCellUIElement ? LayoutItemType.Cell : LayoutItemType.Header;
            ILayoutItem item = null;
            if (type == LayoutItemType.Cell)
                item = this.owningColumn.CellLayoutItem;
            else
                item = this.owningColumn.HeaderLayoutItem;
            // A header in Separate label style is measured against the header area; everything
            // else is measured against the preferred node size.
            Size elementSize = type == LayoutItemType.Header && separateLabel ? this.owningColumn.ColumnSet.LayoutManager.HeaderAreaSize : this.owningColumn.ColumnSet.LayoutManager.PreferredNodeSize;
            int widthSingleUnit = 0;
            int heightSingleUnit = 0;
            this.Column.ColumnSet.LayoutManager.GetLayoutItemResizeRange(item, elementSize, ref widthSingleUnit, ref heightSingleUnit);
            Size maxSingleUnitSize = new Size(widthSingleUnit, heightSingleUnit);
            bool supportHorizontalResize = resizeDirection == LayoutItemResizeDirection.Horizontal || resizeDirection == LayoutItemResizeDirection.Diagnonal;
            bool supportVerticalResize = resizeDirection == LayoutItemResizeDirection.Vertical || resizeDirection == LayoutItemResizeDirection.Diagnonal;
            if (supportHorizontalResize)
            {
                range.leftRightAdjustmentBar = new Rectangle(point.X, trClient.Top, 1, trClient.Height);
                // Shrinking stops at one grid unit. For example, a 100 px element with a 30 px
                // unit can move left by at most 70, which is stored as -70.
                range.maxDeltaLeft = (elementBounds.Width - maxSingleUnitSize.Width) * -1;
                // Growing is limited by the desktop work area edge in screen coordinates, so the
                // element bounds are converted before the difference is taken.
                range.maxDeltaRight = deskTopBounds.Right - elementBoundsScreenCords.Right;
            }
            if (supportVerticalResize)
            {
                range.upDownAdjustmentBar = new Rectangle(trClient.Left, point.Y, trClient.Width, 1);
                // Same rule vertically: shrink down to one unit of height, grow only as far as the
                // bottom of the work area.
                range.maxDeltaUp = (elementBounds.Height - maxSingleUnitSize.Height) * -1;
                range.maxDeltaDown = deskTopBounds.Bottom- elementBoundsScreenCords.Bottom;
            }
        }

        #endregion // Internal

        #region Internal Static
        /// <summary>
        /// Shared by every instance and returned from IGridBagConstraint.Insets, so it must not be
        /// changed.
        /// </summary>
        internal static readonly Win.Layout.Insets emptyInsets = new Win.Layout.Insets(0, 0, 0, 0);

        /// <summary>
        /// Items that are neither a header nor a cell item get Size.Empty, meaning no minimum.
        /// </summary>
        internal static Size GetResolvedMinimumSize(ILayoutItem layoutItem)
        {
            HeaderLayoutItem headerLayoutItem = layoutItem as HeaderLayoutItem;
            CellLayoutItem cellLayoutItem = layoutItem as CellLayoutItem;

            if (headerLayoutItem != null)
                return headerLayoutItem.OwningColumn.SettingsResolved.MinimumLabelSize;

            else if (cellLayoutItem != null)
                return cellLayoutItem.OwningColumn.SettingsResolved.MinimumCellSize;

            return Size.Empty;
        }

        /// <summary>
        /// layoutItem must implement IGridBagConstraint; otherwise the cast yields null and reading
        /// Insets throws. A null Insets falls back to the shared zero insets.
        /// </summary>
        internal static Win.Layout.Insets GetResolvedInsets(ILayoutItem layoutItem)
        {
            IGridBagConstraint gridBagConstraint = layoutItem as IGridBagConstraint;

            Win.Layout.Insets insets = UltraTreeNodeLayoutInfo.emptyInsets;

            if (gridBagConstraint.Insets != null)
                insets = gridBagConstraint.Insets;

            return insets;
        }

        #endregion // Internal Static

		#region SubObject Overrides

		#region OnSubObjectPropChanged

		/// <summary>
		/// Called when a property on a subobject has been changed and change notifications have not been suspended.
		/// </summary>
		/// <param name="propChangeInfo">Change notification information.</param>
		protected override void OnSubObjectPropChanged(PropChangeInfo propChangeInfo)
		{
            // Notify the owner of the property change
            //
            this.NotifyPropChange(PropertyIds.LayoutInfo, propChangeInfo);
		}
		#endregion // OnSubObjectPropChanged

		#endregion // SubObject Overrides	

		#region ISerializable Implementation
        [SecurityPermissionAttribute(SecurityAction.LinkDemand, Flags=SecurityPermissionFlag.SerializationFormatter)]
        void System.Runtime.Serialization.ISerializable.GetObjectData(
			System.Runtime.Serialization.SerializationInfo info,
			System.Runtime.Serialization.StreamingContext context)
		{
			// Only values that differ from their defaults are written, so missing entries simply
			// keep the defaults set in the deserialization constructor.
			if (this.ShouldSerializeAllowCellSizing())
				Utils.SerializeProperty(info, "AllowCellSizing", this.AllowCellSizing );

			if (this.ShouldSerializeAllowLabelSizing())
				Utils.SerializeProperty(info, "AllowLabelSizing", this.AllowLabelSizing );

			if (this.ShouldSerializeCellInsets())
				Utils.SerializeProperty(info, "CellInsets", this.CellInsets );

			if (this.ShouldSerializeLabelInsets())
				Utils.SerializeProperty(info, "LabelInsets", this.LabelInsets );

			if (this.ShouldSerializeLabelPosition())
				Utils.SerializeProperty(info, "LabelPosition", this.LabelPosition );

			if (this.ShouldSerializeLabelSpan())
				Utils.SerializeProperty(info, "LabelSpan", this.LabelSpan );

			if (this.ShouldSerializeMinimumCellSize())
				Utils.SerializeProperty(info, "MinimumCellSize", this.MinimumCellSize );

			if (this.ShouldSerializeMinimumLabelSize())
				Utils.SerializeProperty(info, "MinimumLabelSize", this.MinimumLabelSize );

			if (this.ShouldSerializeOriginX())
				Utils.SerializeProperty(info, "OriginX", this.OriginX );

			if (this.ShouldSerializeOriginY())
				Utils.SerializeProperty(info, "OriginY", this.OriginY );

			if (this.ShouldSerializePreferredCellSize())
				Utils.SerializeProperty(info, "PreferredCellSize", this.PreferredCellSize );

			if (this.ShouldSerializePreferredLabelSize())
				Utils.SerializeProperty(info, "PreferredLabelSize", this.PreferredLabelSize );

			if (this.ShouldSerializeSpanX())
				Utils.SerializeProperty(info, "SpanX", this.SpanX );

			if (this.ShouldSerializeSpanY())
				Utils.SerializeProperty(info, "SpanY", this.SpanY );

			if (this.ShouldSerializeWeightX())
				Utils.SerializeProperty(info, "WeightX", this.WeightX );

			if (this.ShouldSerializeWeightY())
				Utils.SerializeProperty(info, "WeightY", this.WeightY );

			if (this.ShouldSerializeTag())
				this.SerializeTag(info, UltraTreeNodeLayoutInfo.TagSerializationName);

			//	Call the protected GetObjectData(), which could not be directly
			//  implemented from the ISerializable. because of a circular reference 
			//	serialization problem.
			//
			this.GetObjectData( info, context );
		}

		/// <summary>
		/// Constructor used when deserialization is necessary.
		/// </summary>
		/// <param name="info">The serialization info.</param>
		/// <param name="context">The steaming context.</param>
		protected UltraTreeNodeLayoutInfo(
			System.Runtime.Serialization.SerializationInfo info,
			System.Runtime.Serialization.StreamingContext context)
		{
			// Restores the field defaults by hand, because field initializers are not relied on
			// for a deserialization constructor; Reset then puts the public properties and Tag
			// back to their defaults before the stored entries are read.
			this.labelSpan         = UltraTreeNodeLayoutInfo.LABEL_SPAN_DEFAULT;
			this.minimumCellSize   = new Size(0, 0);
			this.minimumLabelSize  = new Size(0, 0);
			this.originX           = UltraTreeNodeLayoutInfo.ORIGIN_DEFAULT;
			this.originY           = UltraTreeNodeLayoutInfo.ORIGIN_DEFAULT;
			this.preferredCellSize = new Size(0, 0);
			this.preferredLabelSize= new Size(0, 0);
			this.spanX             = UltraTreeNodeLayoutInfo.SPAN_DEFAULT;
			this.spanY             = UltraTreeNodeLayoutInfo.SPAN_DEFAULT;

			this.Reset();

			System.Runtime.Serialization.SerializationInfoEnumerator e = info.GetEnumerator();

			while (e.MoveNext())
			{
				System.Runtime.Serialization.SerializationEntry currentEntry = e.Current;

				switch (currentEntry.Name)
				{
					case "AllowCellSizing":
                        this.allowCellSizing = (LayoutSizing)Utils.DeserializeProperty( currentEntry,
							typeof(LayoutSizing), this.allowCellSizing );
						break;

					case "AllowLabelSizing":
                        this.allowLabelSizing = (LayoutSizing)Utils.DeserializeProperty( currentEntry,
							typeof(LayoutSizing), this.allowLabelSizing );
						break;

					// Insets read back here have no change handler yet; OnDeserialization hooks
					// them up once the object graph is complete.
					case "CellInsets":
                        this.cellInsets = (Win.Layout.Insets)Utils.DeserializeProperty( currentEntry,
							typeof(Win.Layout.Insets), this.cellInsets );
						break;

					case "LabelInsets":
                        this.labelInsets = (Win.Layout.Insets)Utils.DeserializeProperty( currentEntry,
							typeof(Win.Layout.Insets), this.labelInsets );
						break;

					case "LabelPosition":
						this.labelPosition = (NodeLayoutLabelPosition)Utils.DeserializeProperty( currentEntry,
							typeof(NodeLayoutLabelPosition), this.labelPosition );
						break;

					case "LabelSpan":
						this.labelSpan = (int)Utils.DeserializeProperty( currentEntry,
							typeof(int), this.labelSpan );
						break;

					case "MinimumCellSize":
						this.minimumCellSize = (Size)Utils.DeserializeProperty( currentEntry,
							typeof(Size), this.minimumCellSize );
						break;

					case "MinimumLabelSize":
						this.minimumLabelSize = (Size)Utils.DeserializeProperty( currentEntry,
							typeof(Size), this.minimumLabelSize );
						break;

					case "OriginX":
						this.originX = (int)Utils.DeserializeProperty( currentEntry,
							typeof(int), this.originX );
						break;

					case "OriginY":
						this.originY = (int)Utils.DeserializeProperty( currentEntry,
							typeof(int), this.originY );
						break;

					case "PreferredCellSize":
						this.preferredCellSize = (Size)Utils.DeserializeProperty( currentEntry,
							typeof(Size), this.preferredCellSize );
						break;

					case "PreferredLabelSize":
						// Reads into preferredLabelSize but passes preferredCellSize as the
						// fallback, so a failed read of this entry yields the cell size that was
						// already restored, not the label size.
						this.preferredLabelSize = (Size)Utils.DeserializeProperty( currentEntry,
							typeof(Size), this.preferredCellSize );
						break;

					case "SpanX":
						this.spanX = (int)Utils.DeserializeProperty( currentEntry,
							typeof(int), this.spanX );
						break;

					case "SpanY":
						this.spanY = (int)Utils.DeserializeProperty( currentEntry,
							typeof(int), this.spanY );
						break;

					case "WeightX":
						this.weightX = (float)Utils.DeserializeProperty( currentEntry,
							typeof(float), this.weightX );
						break;

					case "WeightY":
						this.weightY = (float)Utils.DeserializeProperty( currentEntry,
							typeof(float), this.weightY );
						break;

					case UltraTreeNodeLayoutInfo.TagSerializationName:
						this.DeserializeTag(info, UltraTreeNodeLayoutInfo.TagSerializationName);
						break;
				}
			}
		}

		[System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.LinkDemand, SerializationFormatter=true )]
		protected virtual void GetObjectData(
			System.Runtime.Serialization.SerializationInfo info,
			System.Runtime.Serialization.StreamingContext context)
		{
		}
		#endregion // ISerializable Implementation

		#region IDeserializationCallback Implementation

		/// <summary>
		/// Reconnects change notification for insets restored from the stream, which bypassed the
		/// lazy getters that normally attach it.
		/// </summary>
		void System.Runtime.Serialization.IDeserializationCallback.OnDeserialization(object sender)
		{
            // hook up the Insets extenders
            if (this.cellInsets != null)
                this.cellInsets.SubObjectPropChanged += SubObjectPropChangeHandler;

            if (this.labelInsets != null)
                this.labelInsets.SubObjectPropChanged += SubObjectPropChangeHandler;


            this.OnDeserialization();
		}

		/// <summary>
		/// Called after the object has been deserialized.
		/// </summary>
		protected virtual void OnDeserialization()
		{

		}
		#endregion // IDeserializationCallback Implementation
		
		#region Dispose

		/// <summary>
		/// Called when this object is being disposed.
		/// </summary>
		protected override void OnDispose()
		{
			// Release any of the owned objects that are SubObjectBase derived
			//objects.
			//
			if ( null != this.cellInsets )
			{
				// The handler is unhooked before disposing so a disposed inset cannot raise
				// changes back into this object; the field is then cleared so a later get creates
				// a fresh instance.
				this.cellInsets.SubObjectPropChanged -= SubObjectPropChangeHandler;
				this.cellInsets.Dispose();				
				this.cellInsets = null;
			}

			if ( null != this.labelInsets )
			{
				// The handler is unhooked before disposing so a disposed inset cannot raise
				// changes back into this object; the field is then cleared so a later get creates
				// a fresh instance.
				this.labelInsets.SubObjectPropChanged -= SubObjectPropChangeHandler;
				this.labelInsets.Dispose();				
				this.labelInsets = null;
			}
		}
		#endregion // Dispose

        #region ILayoutItem Interface

        bool ILayoutItem.IsVisible
        {
            get
            {
                // Visibility follows the owning column's resolved setting; Column must be set.
                return this.Column.SettingsResolved.Visible;
            }
        }

        /// <summary>
        /// This object is only a constraint holder, so it reports no size of its own; the cell and
        /// header items carry the real sizes.
        /// </summary>
        Size ILayoutItem.MinimumSize
        {
            get { return Size.Empty; }
        }

        Size ILayoutItem.PreferredSize
        {
            get { return Size.Empty; }
        }

        #endregion // ILayoutItem Interface

        #region IGridBagConstraint Interface

        AnchorType IGridBagConstraint.Anchor
        {
            get { return AnchorType.Center; }
        }

        FillType IGridBagConstraint.Fill
        {
            get { return FillType.Both; }
        }

        /// <summary>
        /// Always reports zero insets to the grid bag layout; CellInsets and LabelInsets are
        /// applied elsewhere, not through this constraint.
        /// </summary>
        Win.Layout.Insets IGridBagConstraint.Insets
        {
            get { return UltraTreeNodeLayoutInfo.emptyInsets; }
        }

        int IGridBagConstraint.OriginX
        {
            get { return this.OriginX; }
        }

        int IGridBagConstraint.OriginY
        {
            get { return this.OriginY; }
        }

        int IGridBagConstraint.SpanX
        {
            get { return this.SpanX; }
        }

        int IGridBagConstraint.SpanY
        {
            get { return this.SpanY; }
        }

        float IGridBagConstraint.WeightX
        {
            get { return this.WeightX; }
        }

        float IGridBagConstraint.WeightY
        {
            get { return this.WeightY; }
        }

		#endregion // IGridBagConstraint Interface

        #region Member Variables

        private const int LABEL_SPAN_DEFAULT = 1;
        /// <summary>
        /// -1 lets the layout place the node at the next free position.
        /// </summary>
        private const int ORIGIN_DEFAULT = -1;
        /// <summary>
        /// -2 is used as "unset" because -1 (Relative) and 0 (Remainder) are meaningful span
        /// values.
        /// </summary>
        private const int SPAN_DEFAULT = -2;
        private const float WEIGHT_DEFAULT = 0;

        #region Relative

        /// <summary>
        /// Size the node to just accommodate the node (lastIndex - 1).
        /// </summary>
        public const int Relative = -1;

        #endregion // Relative

        #region Remainder

        /// <summary>
        /// Indicates that this is the last node in a column or row.
        /// </summary>
        public const int Remainder = 0;

        #endregion // Remainder

        #endregion // Member Variables

	}
	#endregion // UltraTreeNodeLayoutInfo
}
