using System;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using System.Drawing;
using System.Collections;
using System.Reflection;
using System.Security.Permissions;
using System.Runtime.InteropServices;
using Infragistics.Shared;
using Infragistics.Shared.Serialization;
using System.Runtime.Serialization;
using System.Windows.Forms;
using System.Security;
using System.Drawing.Design;

namespace Infragistics.Win.UltraWinTree
{
	/// <summary>
	/// Used for overriding default properties at the 
	/// collection or node level.
	/// </summary>
	/// <remarks>
	/// <p class="body">Specifies the default settings for nodes in the tree. The default properties specified here are the default for every node unless you specifically provide settings for individual nodes or child nodes. The Override object as well as the Override.Appearance object provide an additional series of collections that helps override different properties depending on the node state. The Override.ExpandedNodeAppearance property references an AppearanceBase object which sets the appearance properties such as font color, font size, and background color to be used when the node is in an expanded state. The Override.NodeAppearance property references an AppearanceBase object which sets the appearance properties such as font color, font size, and background color to be used by default for a collection of nodes or nodes in general even though more specific appearance override properties may be set.</p>
	/// <p class="body">For example, overriding settings for collection of nodes are ultimately overruled by more specific settings for a given node. In this case, if property settings are specified in the node's Appearance object, those properties will be used instead of the settings in the Override object.</p>
	/// <p class="body">The Override.Appearance property allows you to set the default visual properties by referencing an AppearanceBase object. The Override object also allows you to set tree specific behavioral properties such as Override.SelectType, Override.HotTracking, and Override.LabelEdit. While many of these behavioral properties are similar to those which define the UltraTree using the due to their inheritance hierarchy, serveral properties can now be modified based upon the node state.</p>
	/// <p class="body">For a hierarchical tree, the Override object can be used to modify the display of nodes at a specific level. These operations can be performed using either the OverrideChanged event or if you want something that is dependent upon the settings stored in the tree by default, you can use the InitializeLayout event.</p>
	/// </remarks>
	[
	Serializable(),
	TypeConverter(typeof(Override.OverrideTypeConverter)),
	ComVisible( true )
	]
	public class Override	:	SubObjectBase,  
								ISerializable,
								IDeserializationCallback
	{
		/// <summary>
		/// This equals the highest OverrideAppearanceIndex value. The holder array and
		/// AppearancePropIds both have this many entries plus one, currently 6.
		/// </summary>
		private const int LastOverrideAppearanceIndex = 5;

		#region private fields

		private AppearanceHolder[]	appearanceHolders	 					= null;
		private UltraTree		treeControl						= null;
		private UIElementBorderStyle	borderStyleNode					= UIElementBorderStyle.Default;
		private int				itemHeight						= -1;
		private DefaultableBoolean	labelEdit							= DefaultableBoolean.Default;
		private DefaultableBoolean	reserveCheckBoxSpace				= DefaultableBoolean.Default;
		private DefaultableBoolean	reserveImageSpace					= DefaultableBoolean.Default;
		private SortType				sort								= SortType.Default;
		private NodeStyle				nodeStyle							= NodeStyle.Default;
		private SelectType				selectType						= SelectType.Default;
		private IComparer				sortComparer						= null;
		private ShowExpansionIndicator	showExpansionIndicator			= ShowExpansionIndicator.Default;
		private DefaultableBoolean		hotTracking						= DefaultableBoolean.Default;
		private NodeDoubleClickAction	nodeDoubleClickAction			= NodeDoubleClickAction.Default;
		private DefaultableBoolean		allowDelete						= DefaultableBoolean.Default;
		private DefaultableBoolean		allowCut							= DefaultableBoolean.Default;
		private DefaultableBoolean		allowCopy							= DefaultableBoolean.Default;
		private DefaultableBoolean		allowPaste						= DefaultableBoolean.Default;
		private AllowAutoDragExpand		allowAutoDragExpand				= AllowAutoDragExpand.Default;
		private TipStyleNode			tipStyleNode						= TipStyleNode.Default;
		private DefaultableBoolean		drawImageBackground				= DefaultableBoolean.Default;

		private Size				imageSize						= new Size(-1, -1);

		private Infragistics.Win.EmbeddableEditorBase editor = null;

		private System.Windows.Forms.Control editorControl = null;

		private string editorControlName	= null;

		private DefaultableBoolean		multiline						= DefaultableBoolean.Default;
		private DefaultableBoolean		useEditor						= DefaultableBoolean.Default;
		private ShowEditorButtons		showEditorButtons				= ShowEditorButtons.Default;
		private int						nodeSpacingBefore				= -1;
		private int						nodeSpacingAfter				= -1;
		private int						maxLabelWidth					= -1;
		private int						maxLabelHeight					= -1;
		private int						glyphPadding					= -1;
		private UltraTreeColumnSet		columnSet						= null;
		private int						columnSetIndex					= -1;
        private DefaultableBoolean      showColumns                     = DefaultableBoolean.Default;

		private CellClickAction cellClickAction = CellClickAction.Default;
		private System.ComponentModel.Component editorComponent = null;

		private string editorComponentName		= null;

		private static readonly PropertyIds[] AppearancePropIds;

		/// <remarks>
		/// <p class="body">Describes the states or conditions that the appearance is used for.</p>
		/// </remarks>
		internal enum OverrideAppearanceIndex
		{
			/// <summary>
			///Constant that returns a value equivalent to returning the UltraTreeNode.
			/// </summary>
			ActiveNode = 0,
			/// <summary>
			///Constant which returns a value equivalent to an expanded node.
			/// </summary>
			ExpandedNode = 1,
			/// <summary>
			///Constant which returns a value equivalent to the tree's active node which is currently being hot tracked.
			/// </summary>
			HotTrackingNode = 2,
			/// <summary>
			///Holds individual node appearance properties.
			/// </summary>
			Node = 3,
			/// <summary>
			///Constant which returns a value equivalent to a Node that has been selected.
			/// </summary>
			SelectedNode = 4,
			/// <summary>
			///Constant that returns a value equivalent to a Node that has been selected for LabelEdit.
			/// </summary>
			LabelEdit = 5
		}

		#endregion private fields

		#region Constructors

		/// <summary>
		/// Initializes a new Override. By default the property settings are those defined by the tree's collection.
		/// </summary>
		public Override()
		{
			// Reset is called here so that every setting starts at its "use the default" value.
			this.Reset();
		}
		
		/// <summary>
		/// Initializes a new Override associated with the specified tree.
		/// </summary>
		/// <param name="treeControl">The owning tree.</param>
		public Override(UltraTree treeControl)
		{
			// The tree is assigned before Reset, so any holder bound during construction can use
			// the tree's appearance collection.
			this.treeControl = treeControl;
			this.Reset();
		}
		#endregion Constructors

		#region ShouldSerialize

		/// <summary>
		/// Indicates whether any property of the Override should be persisted.
		/// </summary>
		/// <returns>True if any setting should be persisted.</returns>
		public bool ShouldSerialize()
		{
			// Returns true as soon as any single setting differs from its default, so an override
			// with all settings at default is not persisted.
			return this.ShouldSerializeActiveNodeAppearance() ||
				this.ShouldSerializeAllowAutoDragExpand() ||
				this.ShouldSerializeDrawImageBackground() ||
				this.ShouldSerializeGlyphPadding() ||
				this.ShouldSerializeLabelEditAppearance() ||
				this.ShouldSerializeAllowDelete() ||
				this.ShouldSerializeAllowCopy() ||
				this.ShouldSerializeAllowCut() ||
				this.ShouldSerializeAllowPaste() ||
				this.ShouldSerializeBorderStyleNode() ||
				this.ShouldSerializeEditorControl() ||
				this.ShouldSerializeEditorComponent() ||
				this.ShouldSerializeExpandedNodeAppearance() ||
				this.ShouldSerializeHotTracking() ||
				this.ShouldSerializeHotTrackingNodeAppearance() ||
				this.ShouldSerializeImageSize() ||
				this.ShouldSerializeItemHeight() ||
				this.ShouldSerializeLabelEdit() ||
				this.ShouldSerializeNodeAppearance() ||
				this.ShouldSerializeNodeDoubleClickAction() ||
				this.ShouldSerializeNodeSpacingAfter() ||
				this.ShouldSerializeNodeSpacingBefore() ||
				this.ShouldSerializeMaxLabelWidth() ||
				this.ShouldSerializeMaxLabelHeight() ||
				this.ShouldSerializeMultiline() ||
				this.ShouldSerializeShowEditorButtons() ||
				this.ShouldSerializeUseEditor() ||
				this.ShouldSerializeNodeStyle() ||
				this.ShouldSerializeReserveCheckBoxSpace() ||
				this.ShouldSerializeReserveImageSpace() ||
				this.ShouldSerializeSelectedNodeAppearance() ||
				this.ShouldSerializeSelectionType() ||
				this.ShouldSerializeShowExpansionIndicator() ||
				this.ShouldSerializeSort() ||
				this.ShouldSerializeSortComparer() ||
				this.ShouldSerializeTag() ||
				this.ShouldSerializeTipStyleNode() ||
				this.ShouldSerializeColumnSet() ||
				this.ShouldSerializeShowColumns() ||
				this.ShouldSerializeCellClickAction();
		}

		#endregion ShouldSerialize

		#region Reset

		/// <summary>
		/// Resets all properties back to their default state.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void Reset()
		{
			// Several of these resets assign through property setters and raise change
			// notifications, while the others assign fields silently.
			this.ResetItemHeight();
			this.ResetActiveNodeAppearance();
			this.ResetExpandedNodeAppearance();
			this.ResetHotTrackingNodeAppearance();
			this.ResetNodeAppearance();
			this.ResetSelectedNodeAppearance();
			// ResetAppearances raises a notification for each filled slot. ResetAppearanceHolders
			// then resets the same holders again without notifying.
			this.ResetAppearances();
			this.ResetAppearanceHolders();
			this.ResetSelectionType();
			this.ResetNodeStyle();
			this.ResetBorderStyleNode();
			this.ResetImageSize();
			this.ResetLabelEdit();
			this.ResetReserveCheckBoxSpace();
			this.ResetReserveImageSpace();
			this.ResetSortComparer();
			this.ResetShowExpansionIndicator();
			this.ResetHotTracking();
			this.ResetNodeDoubleClickAction();
			this.ResetSort();
			this.ResetAllowAutoDragExpand();
			this.ResetTipStyleNode();
			this.ResetDrawImageBackground();
			this.ResetAllowDelete();
			this.ResetAllowCopy();
			this.ResetAllowCut();
			this.ResetAllowPaste();
			this.ResetEditor();
			this.ResetEditorControl();
			this.ResetEditorComponent();
			this.ResetNodeSpacingAfter();
			this.ResetNodeSpacingBefore();
			this.ResetMaxLabelWidth();
			this.ResetMaxLabelHeight();
			this.ResetMultiline();
			this.ResetShowEditorButtons();
			this.ResetUseEditor();
			this.ResetColumnSet();
			this.ResetShowColumns();
			this.ResetCellClickAction();
		}

		#endregion Reset

		#region Base class overrides

		#region ISerializable.GetObjectData (override)

		/// <summary>
		/// Used to serialize property values to a SerializationInfo object.
		/// </summary>
		/// <remarks>
		/// <p class="body">This method is intended to support the .NET serialization architecture and is not expected to be called directly from your code. Implementing the ISerializable interface in this object allows for the object to be serialized similar to an abstract class object allowing the programmer to retain data integrity through the design-time and run-time property. The implementation of the ISerializable interface however is unique to each individual property and object which is serialized.</p>
		/// <p class="body">In general. the purpose in serializing is to preserve changes to specific object properties. Ultimately, the serializable properties will be saved into code dynamically which allows for a greater data integrity of the object than if changes so specific settings as column widths and header visibility were saved into the applications .config or .ini file. This would allow the programmer to easily customize an object through the UI and save it into the code directly.</p>
		/// <p class="body">The purpose of preserving changes to specific object properties is so that when component run-time settings are overwritten at design-time, those values can be ported back into code for portability. This specific technique is used to preserve the custom state of a Windows control object for portability.</p>
		/// </remarks>
		[SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.SerializationFormatter)]
		void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
		{
			if ( this.ShouldSerializeBorderStyleNode() )
				Utils.SerializeProperty(info, 
					"BorderStyleNode", 
					this.BorderStyleNode);

			if ( this.ShouldSerializeImageSize() )
				Utils.SerializeProperty(info, 
					"ImageSize", 
					this.ImageSize);

			if ( this.ShouldSerializeItemHeight() )
				Utils.SerializeProperty(info, 
					"ItemHeight", 
					this.itemHeight);

			if ( this.ShouldSerializeLabelEdit() )
				Utils.SerializeProperty(info, 
					"LabelEdit", 
					this.LabelEdit);

			if ( this.ShouldSerializeNodeStyle() )
				Utils.SerializeProperty(info, 
					"NodeStyle", 
					this.NodeStyle);

			if ( this.ShouldSerializeReserveCheckBoxSpace() )
				Utils.SerializeProperty(info, 
					"ReserveCheckBoxSpace", 
					this.ReserveCheckBoxSpace);

			if ( this.ShouldSerializeReserveImageSpace() )
				Utils.SerializeProperty(info, 
					"ReserveImageSpace", 
					this.ReserveImageSpace);

			if ( this.ShouldSerializeSelectionType() )
				Utils.SerializeProperty(info, 
					"SelectionType", 
					this.SelectionType);

			if ( this.ShouldSerializeSort() )
				Utils.SerializeProperty(info, 
					"Sort", 
					this.Sort);

			// The Tag is written by the base class and read back through TagSerializationName.
			this.SerializeTag(info);

			if ( this.ShouldSerializeHotTracking() )
				Utils.SerializeProperty(info,
					"HotTracking",
					this.HotTracking);

			if ( this.ShouldSerializeAllowDelete() )
				Utils.SerializeProperty(info,
					"AllowDelete",
					this.AllowDelete);

			if ( this.ShouldSerializeAllowCopy() )
				Utils.SerializeProperty(info,
					"AllowCopy",
					this.allowCopy);

			if ( this.ShouldSerializeAllowCut() )
				Utils.SerializeProperty(info,
					"AllowCut",
					this.allowCut);

			if ( this.ShouldSerializeAllowPaste() )
				Utils.SerializeProperty(info,
					"AllowPaste",
					this.allowPaste );

			// Each holder that has settings is written under its array index as the entry name,
			// which the deserialization constructor parses back with Int32.Parse.
			if ( this.appearanceHolders != null )
			{
				for ( int i = 0; i < this.appearanceHolders.Length; i++ )
				{
					if ( null != this.appearanceHolders[i] &&
						 this.appearanceHolders[i].ShouldSerialize() ) 
					{
						Utils.SerializeProperty( info, 
							i.ToString(), 
							this.appearanceHolders[i] );
					}
				}
			}

			if ( this.ShouldSerializeAllowAutoDragExpand() )
				Utils.SerializeProperty(info,
					"AllowAutoDragExpand",
					this.AllowAutoDragExpand);			

			if ( this.ShouldSerializeDrawImageBackground() )
				Utils.SerializeProperty(info,
					"DrawImageBackground",
					this.DrawImageBackground);			

			if ( this.ShouldSerializeNodeDoubleClickAction() )
				Utils.SerializeProperty(info,
					"NodeDoubleClickAction",
					this.NodeDoubleClickAction);

			if ( this.ShouldSerializeShowExpansionIndicator() )
				Utils.SerializeProperty(info,
					"ShowExpansionIndicator",
					this.ShowExpansionIndicator);

			if ( this.ShouldSerializeTipStyleNode() )
				Utils.SerializeProperty(info,
					"TipStyleNode",
					this.TipStyleNode);

			// A control that is attached is stored by its Name. Otherwise a name that was
			// deserialized but never resolved is written again, so the reference survives a load
			// and save cycle without a tree.
			if ( this.ShouldSerializeEditorControl( ) )
				Utils.SerializeProperty( info, "EditorControlName", this.EditorControl.Name );
			else if ( null != this.editorControlName && this.editorControlName.Length > 0 )
				Utils.SerializeProperty( info, "EditorControlName", this.editorControlName );
            
			// The component is stored as a name, never as an object. A Control supplies its Name,
			// another component its INamedComponent.Name, and failing both the pending name is
			// reused.
			Component theComp = this.EditorComponent;
			INamedComponent comp = theComp as INamedComponent;
			System.Windows.Forms.Control theCtl = theComp as System.Windows.Forms.Control;
			if ( null != theCtl )
				Utils.SerializeProperty( info, "EditorComponentName", theCtl.Name );
			else if ( null != comp )
				Utils.SerializeProperty( info, "EditorComponentName", comp.Name );
			else if ( null != this.editorComponentName )
				Utils.SerializeProperty( info, "EditorComponentName", this.editorComponentName );

			if ( this.ShouldSerializeNodeSpacingBefore() )
				Utils.SerializeProperty(info,
					"NodeSpacingBefore",
					this.nodeSpacingBefore);

			if ( this.ShouldSerializeNodeSpacingAfter() )
				Utils.SerializeProperty(info,
					"NodeSpacingAfter",
					this.nodeSpacingAfter);

			if ( this.ShouldSerializeGlyphPadding() )
				Utils.SerializeProperty(info,
					"GlyphPadding",
					this.glyphPadding );

			if ( this.ShouldSerializeMaxLabelWidth() )
				Utils.SerializeProperty(info,
					"MaxLabelWidth",
					this.maxLabelWidth);

			if ( this.ShouldSerializeMaxLabelHeight() )
				Utils.SerializeProperty(info,
					"MaxLabelHeight",
					this.maxLabelHeight );

			if ( this.ShouldSerializeMultiline() )
				Utils.SerializeProperty(info,
					"Multiline",
					this.multiline );

			if ( this.ShouldSerializeShowEditorButtons() )
				Utils.SerializeProperty(info,
					"ShowEditorButtons",
					this.showEditorButtons );

			if ( this.ShouldSerializeUseEditor() )
				Utils.SerializeProperty(info,
					"UseEditor",
					this.useEditor );

			
			if ( this.ShouldSerializeColumnSet() )
				Utils.SerializeProperty(info, 
					"ColumnSet", 
					this.columnSet);

			if ( this.ShouldSerializeShowColumns() )
				Utils.SerializeProperty(info,
					"ShowColumns",
					this.showColumns);

			if ( this.ShouldSerializeCellClickAction() )
				Utils.SerializeProperty( info,
					"CellClickAction",
					this.cellClickAction );

			// Derived types append their own entries after the base entries.
			this.GetObjectData(info, context);
		}
		#endregion ISerializable.GetObjectData (override)

		#region constructor for deserialization
		/// <summary>
		/// Deserialization constructor
		/// </summary>
		/// <param name="info">The SerializationInfo</param>
		/// <param name="context">The StreamingContext</param>
		/// 
		protected Override(SerializationInfo info, StreamingContext context)
		{
			//	Initialize any values that are non-default after the reset() so
			//	they will be properly translated if any warn properties were
			//	previously set.
			this.imageSize					= new Size(-1, -1);
			// Integer settings use -1 to mean "not set", and ShouldSerialize for each of them
			// tests for a value of 0 or more.
			this.nodeSpacingBefore			= -1;
			this.nodeSpacingAfter			= -1;
			this.maxLabelWidth				= -1;
			this.maxLabelHeight				= -1;
			this.columnSetIndex				= -1;
			this.glyphPadding               = -1;	

			// Reset runs before any entry is read, so every property absent from the stream keeps
			// its default.
			this.Reset();

			SerializationInfoEnumerator infoEnum = info.GetEnumerator();

			while (infoEnum.MoveNext())
			{
				SerializationEntry entry = infoEnum.Current;

				// Holders are matched by the entry's type rather than its name, because their
				// names are numeric indexes and cannot appear as switch cases.
				if ( entry.ObjectType == typeof(AppearanceHolder ) )
				{  
					// translate from string to index
					int index = System.Int32.Parse( entry.Name );

					// deserialize the AppearanceHolder
					AppearanceHolder aholder = (AppearanceHolder)Utils.DeserializeProperty( entry,
						typeof(AppearanceHolder), null);

					// Add it to the array of appearance holders.
					if ( null != aholder &&
						( index >= 0 && index < this.AppearanceHolders.Length ) )
						this.AppearanceHolders[ index ] = aholder;

				}
				else
				{

					switch(entry.Name)
					{
						case "BorderStyleNode":
							this.borderStyleNode = (UIElementBorderStyle)Utils.DeserializeProperty( entry, 
								typeof(UIElementBorderStyle), this.borderStyleNode);
							break;

						case "EditorControlName":
						{
				
							this.editorControlName = (string)Utils.DeserializeProperty( entry, 
								typeof(string), this.editorControlName );
							break;
						}
						
						case "EditorComponentName":
						{
							this.editorComponentName = (string)Utils.DeserializeProperty( entry, 
								typeof(string), this.editorComponentName );
							break;
						}
						case "ShowEditorButtons":
							this.showEditorButtons = (ShowEditorButtons)Utils.DeserializeProperty( entry, 
								typeof(ShowEditorButtons), this.showEditorButtons );
							break;

						case "UseEditor":
							this.useEditor = (DefaultableBoolean)Utils.DeserializeProperty( entry, 
								typeof(DefaultableBoolean), this.useEditor );
							break;

						case "ImageSize":
							this.imageSize = (Size)Utils.DeserializeProperty( entry, 
								typeof(Size), this.imageSize);
							break;

						case "ItemHeight":
							this.itemHeight = (int)Utils.DeserializeProperty(entry, 
								typeof(int), this.itemHeight);
							break;

						case "LabelEdit":
							this.labelEdit = (DefaultableBoolean)Utils.DeserializeProperty( entry, 
								typeof(DefaultableBoolean), this.labelEdit);
							break;

						case "MaxLabelWidth":
							this.maxLabelWidth = (int)Utils.DeserializeProperty(entry, 
								typeof(int), this.maxLabelWidth);
							break;

						case "MaxLabelHeight":
							this.maxLabelHeight = (int)Utils.DeserializeProperty(entry, 
								typeof(int), this.maxLabelHeight);
							break;

						case "Multiline":
							this.multiline = (DefaultableBoolean)Utils.DeserializeProperty( entry, 
								typeof(DefaultableBoolean), this.multiline );
							break;

						case "NodeSpacingBefore":
							this.nodeSpacingBefore = (int)Utils.DeserializeProperty(entry, 
								typeof(int), this.nodeSpacingBefore);
							break;

						case "NodeSpacingAfter":
							this.nodeSpacingAfter = (int)Utils.DeserializeProperty(entry, 
								typeof(int), this.nodeSpacingAfter);
							break;

						case "GlyphPadding":
							this.glyphPadding = (int)Utils.DeserializeProperty(entry, 
								typeof(int), this.glyphPadding );
							break;

						case "NodeStyle":
							this.nodeStyle = (NodeStyle)Utils.DeserializeProperty(entry, 
								typeof(NodeStyle), this.nodeStyle );
							break;

						case "ReserveCheckBoxSpace":
							this.reserveCheckBoxSpace = (DefaultableBoolean)Utils.DeserializeProperty( entry, 
								typeof(DefaultableBoolean), this.reserveCheckBoxSpace);
							break;

						case "ReserveImageSpace":
							this.reserveImageSpace = (DefaultableBoolean)Utils.DeserializeProperty( entry, 
								typeof(DefaultableBoolean), this.reserveImageSpace);
							break;

						case "SelectionType":
							this.selectType = (SelectType)Utils.DeserializeProperty(entry, 
								typeof(SelectType), this.selectType);
							break;

						case "Sort":
							this.sort = (SortType)Utils.DeserializeProperty(entry, 
								typeof(SortType), this.sort);
							break;

						case TagSerializationName:
							this.DeserializeTag(entry);
							break;

						case "HotTracking":
							this.hotTracking = (DefaultableBoolean)Utils.DeserializeProperty(entry, 
								typeof(DefaultableBoolean), this.hotTracking);
							break;

						case "AllowDelete":
							this.allowDelete = (DefaultableBoolean)Utils.DeserializeProperty(entry, 
								typeof(DefaultableBoolean), this.allowDelete);
							break;

						case "AllowCopy":
							this.allowCopy = (DefaultableBoolean)Utils.DeserializeProperty(entry, 
								typeof(DefaultableBoolean), this.allowCopy);
							break;

						case "AllowCut":
							this.allowCut = (DefaultableBoolean)Utils.DeserializeProperty(entry, 
								typeof(DefaultableBoolean), this.allowCut);
							break;

						case "AllowPaste":
							this.allowPaste = (DefaultableBoolean)Utils.DeserializeProperty(entry, 
								typeof(DefaultableBoolean), this.allowPaste);
							break;

						case "AllowAutoDragExpand":
							this.allowAutoDragExpand = (AllowAutoDragExpand)Utils.DeserializeProperty(entry, 
								typeof(AllowAutoDragExpand), this.allowAutoDragExpand);
							break;

						case "DrawImageBackground":
							this.drawImageBackground = (DefaultableBoolean)Utils.DeserializeProperty(entry, 
								typeof(DefaultableBoolean), this.drawImageBackground );
							break;						

						case "NodeDoubleClickAction":
							this.nodeDoubleClickAction = (NodeDoubleClickAction)Utils.DeserializeProperty(entry, 
								typeof(NodeDoubleClickAction), this.nodeDoubleClickAction );
							break;

						case "ShowExpansionIndicator":
							this.showExpansionIndicator = (ShowExpansionIndicator)Utils.DeserializeProperty(entry, 
								typeof(ShowExpansionIndicator), this.showExpansionIndicator );
							break;

						case "TipStyleNode":
							this.tipStyleNode = (TipStyleNode)Utils.DeserializeProperty(entry, 
								typeof(TipStyleNode), this.tipStyleNode);
							break;

						case "ColumnSet":
							this.columnSet = (UltraTreeColumnSet)Utils.DeserializeProperty( entry, 
								typeof(UltraTreeColumnSet), this.columnSet);
							break;

						case "ShowColumns":
							this.showColumns = (DefaultableBoolean)Utils.DeserializeProperty(entry, 
								typeof(DefaultableBoolean), this.showColumns);
							break;

						case "CellClickAction":
							this.cellClickAction = (CellClickAction)Utils.DeserializeProperty(entry, 
								typeof(CellClickAction), this.cellClickAction );
							break;

						// Unknown entry names are skipped, so a stream that carries extra entries
						// still loads.
						default:
							break;
					}
				}
			}

			// Just in case there was no editor control serialized but the editor component name. or it is invalid.
			//
			if ( null == this.editorComponentName || 0 == this.editorComponentName.Length )
			{
				// When only a control name was stored, it moves into editorComponentName and
				// editorControlName is cleared. The EditorComponent getter resolves
				// editorComponentName only, so a layout that stored a name under
				// "EditorControlName" alone still finds its editor component.
				this.editorComponentName = this.editorControlName;
				this.editorControlName	= null;
			}
		}
		#endregion constructor for deserialization
		

		#region BorderStyleNode

		/// <summary>
		/// Determines the border style of the nodes.
		/// </summary>
		[
		LocalizedDescription("LD_Override_P_BorderStyleNode"),
		LocalizedCategory("LC_Appearance")
		]
		public UIElementBorderStyle BorderStyleNode
		{
			get { return this.borderStyleNode; }
			set
			{
				if ( value != this.borderStyleNode )
				{
					// Only values declared in the enum are accepted, which guards against casts
					// from arbitrary integers.
					if ( !Enum.IsDefined( typeof( UIElementBorderStyle ), value ) )
						throw new ArgumentException( SR.GetString( "LE_ArgumentException_9" ) );

					this.borderStyleNode = value;
					this.NotifyPropChange( PropertyIds.BorderStyleNode );
				}
			}
		}

		/// <summary>
		/// Indicates whether the setting of the BorderStyleNode should be persisted
		/// </summary>
		/// <returns>True if the setting should be persisted.</returns>
		public bool ShouldSerializeBorderStyleNode()
		{
			return UIElementBorderStyle.Default != this.borderStyleNode;
		}

		/// <summary>
		/// Resets the BorderStyleNode back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetBorderStyleNode()
		{
			this.BorderStyleNode = UIElementBorderStyle.Default;
		}
		#endregion BorderStyleNode

		#region NodeStyle

		/// <summary>
		/// Determines the node style used by the derived node.
		/// </summary>
		[
		LocalizedDescription("LD_Override_P_NodeStyle"),
		LocalizedCategory("LC_Behavior")
		]
		public NodeStyle NodeStyle
		{
			get { return this.nodeStyle; }
			set 
			{ 
				if ( this.nodeStyle != value )
				{
					this.nodeStyle = value;
					this.NotifyPropChange( PropertyIds.NodeStyle );
				}
			}
		}

		/// <summary>
		/// Indicates whether the setting of the NodeStyle should be persisted
		/// </summary>
		/// <returns>True if the setting should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeNodeStyle()
		{
			return NodeStyle.Default != this.nodeStyle;
		}

		/// <summary>
		/// Resets the NodeStyle back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetNodeStyle()
		{
			this.nodeStyle = NodeStyle.Default;
		}
		#endregion NodeStyle

		#region ImageSize

		/// <summary>
		/// The Size for the node's image in pixels.
		/// </summary>
		[
		LocalizedDescription("LD_Override_P_ImageSize"),
		LocalizedCategory("LC_Appearance")
		]
		public Size ImageSize
		{
			get { return this.imageSize; }
			set
			{
				if ( this.imageSize != value )
				{
					this.imageSize = value;

					this.NotifyPropChange( PropertyIds.ImageSize );
				}
			}
		}

		/// <summary>
		/// Indicates whether the setting of the ImageSize should be persisted
		/// </summary>
		/// <returns>True if the setting should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeImageSize()
		{
			// A size counts as set if either dimension differs from -1. For example, (16, -1) is
			// persisted.
			return	( -1 != this.imageSize.Height )
					||
					( -1 != this.imageSize.Width );
		}

		/// <summary>
		/// Resets the ImageSize back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetImageSize()
		{
			// Both dimensions go back to -1, the "not set" marker that ShouldSerializeImageSize
			// tests for.
			this.imageSize = new Size(-1, -1);
		}
		#endregion (NodeImageSize)

		#region LabelEdit

		/// <summary>
		/// Determines whether nodes in the override allow user to change the label. User manipulation of the Label property can be disallowed for specific Override.
		/// </summary>
		[
		LocalizedDescription("LD_Override_P_LabelEdit"),
		LocalizedCategory("LC_Behavior")
		]
		public DefaultableBoolean LabelEdit
		{
			get { return this.labelEdit; }
			set 
			{ 
				if ( this.labelEdit != value )
				{
					this.labelEdit = value;
					this.NotifyPropChange( PropertyIds.LabelEdit );
				}
			}
		}

		/// <summary>
		/// Indicates whether the setting of the LabelEdit should be persisted
		/// </summary>
		/// <returns>True if the setting should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeLabelEdit()
		{
			return DefaultableBoolean.Default != this.labelEdit;
		}

		/// <summary>
		/// Resets the LabelEdit back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetLabelEdit()
		{
			this.labelEdit = DefaultableBoolean.Default;
		}
		#endregion (LabelEdit)

		#region ReserveCheckBoxSpace

		/// <summary>
		/// Determines whether derived nodes reserve room for a CheckBox.
		/// </summary>
		[
		LocalizedDescription("LD_Override_P_ReserveCheckBoxSpace"),
		LocalizedCategory("LC_Appearance")
		]
		public DefaultableBoolean ReserveCheckBoxSpace
		{
			get { return this.reserveCheckBoxSpace; }
			set 
			{ 
				if ( this.reserveCheckBoxSpace != value )
				{
					this.reserveCheckBoxSpace = value;
					this.NotifyPropChange( PropertyIds.ReserveCheckBoxSpace );
				}
			}
		}

		/// <summary>
		/// Indicates whether the setting of the ReserveCheckBoxSpace should be persisted
		/// </summary>
		/// <returns>True if the setting should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeReserveCheckBoxSpace()
		{
			return DefaultableBoolean.Default != this.reserveCheckBoxSpace;
		}

		/// <summary>
		/// Resets the ReserveCheckBoxSpace back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetReserveCheckBoxSpace()
		{
			this.reserveCheckBoxSpace = DefaultableBoolean.Default;
		}
		#endregion (ReserveCheckBoxSpace)

		#region DrawImageBackground
		/// <summary>
		/// Determines whether the node should reserve space to draw the image background
		/// </summary>
		[
		LocalizedDescription("LD_Override_P_DrawImageBackground"),
		LocalizedCategory("LC_Behavior")
		]
		public DefaultableBoolean DrawImageBackground
		{
			get { return this.drawImageBackground; }
			set
			{
				if ( this.drawImageBackground != value )
				{
					this.drawImageBackground = value;

					this.NotifyPropChange( PropertyIds.DrawImageBackground );
				}
			}
		}

		/// <summary>
		/// Indicates whether the setting of the DrawImageBackground should be persisted
		/// </summary>
		/// <returns>True if the setting should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeDrawImageBackground()
		{
			return this.drawImageBackground != DefaultableBoolean.Default;
		}

		/// <summary>
		/// Resets the DrawImageBackground back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetDrawImageBackground()
		{
			this.drawImageBackground = DefaultableBoolean.Default;
		}
		#endregion (DrawImageBackground)

		#region ReserveImageSpace

		/// <summary>
		/// Determines whether derived nodes reserve room for a Image.
		/// </summary>
		[
		LocalizedDescription("LD_Override_P_ReserveImageSpace"),
		LocalizedCategory("LC_Appearance")
		]
		public DefaultableBoolean ReserveImageSpace
		{
			get { return this.reserveImageSpace; }
			set 
			{ 
				if ( this.reserveImageSpace != value )
				{
					this.reserveImageSpace = value;
					this.NotifyPropChange( PropertyIds.ReserveImageSpace );
				}
			}
		}

		/// <summary>
		/// Indicates whether the setting of the ReserveImageSpace should be persisted
		/// </summary>
		/// <returns>True if the setting should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeReserveImageSpace()
		{
			return this.reserveImageSpace != DefaultableBoolean.Default;
		}

		/// <summary>
		/// Resets the ReserveImageSpace back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetReserveImageSpace()
		{
			this.reserveImageSpace = DefaultableBoolean.Default;
		}
		#endregion (ReserveImageSpace)

		#region Sort

		/// <summary>
		/// Gets or sets the order in which the derived node should be sorted.
		/// </summary>
		/// <value>A SortType enum indicating the sort type.</value>
		/// <remarks>
		/// <p class="body">The Sort property determines the order in which the derived node will be sorted when it contains child nodes.</p>
		/// <p class="body">By default nodes are not sorted. Setting the property to one of the valid SortType enums will sort child nodes.</p>
		/// </remarks>
		[
		LocalizedDescription("LD_Override_P_Sort"),
		LocalizedCategory("LC_Behavior")
		]
		public SortType Sort
		{
			get { return this.sort; }
			set
			{ 
				if ( this.sort != value )
				{
					this.sort = value;
					this.NotifyPropChange( PropertyIds.Sort );
				}
			}
		}

		/// <summary>
		/// Indicates whether the setting of the Sort should be persisted
		/// </summary>
		/// <returns>True if the setting should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeSort()
		{
			return SortType.Default != this.Sort;
		}

		/// <summary>
		/// Resets the Sort back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetSort()
		{
			this.sort = SortType.Default;
		}
		#endregion (Sort)

        #region SortComparer
        /// <summary>
        /// Gets or sets a IComparer object which the UltraTree will use to order nodes. 
        /// </summary>
        [    
        LocalizedDescription("LD_Override_P_SortComparer"),
        LocalizedCategory("LC_Behavior")
        ]
        public IComparer SortComparer
        {
            get { return this.sortComparer; }
            set
            {
                if( this.sortComparer != value )
                {
                    this.sortComparer = value;

                    this.NotifyPropChange( PropertyIds.SortComparer );
                }
            }
        }

		/// <summary>
		/// Indicates whether the setting of the SortComparer should be persisted
		/// </summary>
		/// <returns>True if the setting should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeSortComparer()
        {
            // Any comparer counts as set, but GetObjectData writes no comparer entry.
            return null != this.sortComparer;
		}

		/// <summary>
		/// Resets the SortComparer back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetSortComparer()
        {
			this.sortComparer = null;
		}
        
        #endregion

        /// <summary>
        /// Only replaces the tree reference. Binding appearance holders and the column set is left
        /// to InitControl.
        /// </summary>
        internal void InternalSetOwningControl( UltraTree owningControl )
		{
			this.treeControl = owningControl;
		}

		/// <summary>
		/// Called when a sub-object property has changed.
		/// </summary>
		/// <param name="propChange">Encapsulates information about the property change.</param>
		protected override void OnSubObjectPropChanged(Infragistics.Shared.PropChangeInfo propChange)
		{
			if ( this.appearanceHolders != null )
			{
				for ( int i = 0; i < this.appearanceHolders.Length; i++ )
				{
					// Only a holder that actually has an appearance is matched against the change
					// source. The first match is forwarded under that slot's property id, and the
					// method returns without checking the column set.
					if ( null != this.appearanceHolders[i] &&
						 this.appearanceHolders[i].HasAppearance &&
						 propChange.Source == this.appearanceHolders[i].RootAppearance ) 
					{
						// AppearancePropIds is indexed in the same order as
						// OverrideAppearanceIndex. Adding a slot means extending both the enum and
						// the static constructor.
						this.NotifyPropChange( Override.AppearancePropIds[i], propChange );
						return;
					}
				}
			}

			if ( propChange.Source == (object)this.columnSet )
				this.NotifyPropChange( PropertyIds.ColumnSet, propChange );
		}

		/// <summary>
		/// Attaches the tree and then binds already-created holders and any column set with
		/// settings to it.
		/// </summary>
		internal void InitControl( UltraTree treeControl )
		{
			this.treeControl = treeControl;
			this.InitAppearanceHolders( );

			// HasColumnSet is true only for a column set that has settings to persist, so an empty
			// column set is not bound here.
			if ( this.HasColumnSet && null == this.ColumnSet.Control )
				this.ColumnSet.InitControl( this.treeControl );
		}

		internal void InitAppearanceHolders( )
		{
			// Does nothing until both the holders and the tree exist. GetAppearance and
			// SetAppearance bind holders created later.
			if ( this.appearanceHolders != null &&
				this.treeControl != null )
			{
				for ( int i = 0; i < this.appearanceHolders.Length; i++ )
				{
					if ( null != this.appearanceHolders[i] )
						this.appearanceHolders[i].Collection = this.treeControl.Appearances;
				}
			}
		}

		#region ToString
		/// <summary>
		/// Returns a string representation of the object.
		/// </summary>
		public override string ToString()
		{
			// Returns an empty string, so a property grid shows no summary text next to the
			// expandable Override.
			return String.Empty;
		}
		#endregion ToString

		#region OnDispose

		/// <summary>
		/// Releases the appearance holders and the column set.
		/// </summary>
		protected override void OnDispose()
		{
			if ( this.appearanceHolders != null )
			{
				for ( int i = 0; i < this.appearanceHolders.Length; i++ )
				{
					if ( null != this.appearanceHolders[i] )
					{
						// The handler is detached before the holder is reset, so the reset raises
						// no change notification through this override while it is being disposed.
						this.appearanceHolders[i].SubObjectPropChanged -= this.SubObjectPropChangeHandler;
						this.appearanceHolders[i].Reset();
						this.appearanceHolders[i] = null;
					}
				}
			}

			if ( null != this.columnSet )
			{
				this.columnSet.SubObjectPropChanged -= this.SubObjectPropChangeHandler;
				this.columnSet = null;
			}

			base.OnDispose();
		}

		#endregion OnDispose
		

		#region ShowExpansionIndicator

		/// <summary>
		/// Determines whether nodes display an expansion indicator.
		/// </summary>
		[
		LocalizedDescription("LD_Override_P_ShowExpansionIndicator"),
        LocalizedCategory("LC_Behavior")
		]
		public ShowExpansionIndicator ShowExpansionIndicator
		{
			get { return this.showExpansionIndicator; }
			set 
			{ 
				if ( this.showExpansionIndicator != value )
				{
					this.showExpansionIndicator = value;
					this.NotifyPropChange( PropertyIds.ShowExpansionIndicator );
				}
			}
		}

		/// <summary>
		/// Indicates whether the setting of the ShowExpansionIndicator should be persisted
		/// </summary>
		/// <returns>True if the setting should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeShowExpansionIndicator()
		{
			return Infragistics.Win.UltraWinTree.ShowExpansionIndicator.Default != this.showExpansionIndicator;
		}
		
		/// <summary>
		/// Resets the ShowExpansionIndicator back to its default state.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetShowExpansionIndicator()
		{
			this.showExpansionIndicator = Infragistics.Win.UltraWinTree.ShowExpansionIndicator.Default;
		}
		#endregion (ShowExpansionIndicator)

		#region HotTracking

		/// <summary>
		/// Determines whether nodes are hot tracked.
		/// </summary>
		[
		LocalizedDescription("LD_Override_P_HotTracking"),
		LocalizedCategory("LC_Behavior")
		]
		public DefaultableBoolean HotTracking
		{
			get { return this.hotTracking; }
			set 
			{ 
				if ( this.hotTracking != value )
				{
					this.hotTracking = value;
					this.NotifyPropChange( PropertyIds.HotTracking );
				}
			}
		}

		/// <summary>
		/// Indicates whether the setting of the HotTracking should be persisted
		/// </summary>
		/// <returns>True if the setting should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeHotTracking()
		{
			return DefaultableBoolean.Default != this.hotTracking;
		}

		/// <summary>
		/// Resets the HotTracking back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetHotTracking()
		{
			this.hotTracking = DefaultableBoolean.Default;
		}
		#endregion (HotTracking)

		#region NodeDoubleClickAction

		/// <summary>
		/// Gets or sets the action to perform when ever a Node is double clicked
		/// </summary>
		[
		LocalizedDescription("LD_Override_P_NodeDoubleClickAction"),
		LocalizedCategory("LC_Behavior")
		]
		public NodeDoubleClickAction NodeDoubleClickAction
		{
			get { return this.nodeDoubleClickAction; }
			set
			{
				if ( this.nodeDoubleClickAction != value )
				{
					this.nodeDoubleClickAction  = value;
					this.NotifyPropChange( PropertyIds.NodeDoubleClickAction );
				}
			}
		}

		/// <summary>
		/// Indicates whether the setting of the NodeDoubleClickAction should be persisted
		/// </summary>
		/// <returns>True if the setting should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeNodeDoubleClickAction()
		{
			return Infragistics.Win.UltraWinTree.NodeDoubleClickAction.Default != this.nodeDoubleClickAction;
		}

		/// <summary>
		/// Resets the NodeDoubleClickAction back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetNodeDoubleClickAction()
		{
			this.nodeDoubleClickAction = Infragistics.Win.UltraWinTree.NodeDoubleClickAction.Default;
		}

		#endregion (NodeDoubleClickAction)

		#region AllowDelete

		/// <summary>
		/// Determines whether nodes in the override will allow the node to be deleted by the Delete key.
		/// </summary>
		[
		LocalizedDescription("LD_Override_P_AllowDelete"),
        LocalizedCategory("LC_Behavior")
		]
		public DefaultableBoolean AllowDelete
		{
			get { return this.allowDelete; }
			set 
			{ 
				if ( this.allowDelete != value )
				{
					this.allowDelete = value;
					this.NotifyPropChange( PropertyIds.AllowDelete );
				}
			}
		}

		/// <summary>
		/// Indicates whether the setting of the AllowDelete should be persisted
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeAllowDelete()
		{
			return DefaultableBoolean.Default != this.allowDelete;
		}

		/// <summary>
		/// Resets the AllowDelete back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetAllowDelete()
		{
			this.allowDelete = DefaultableBoolean.Default;
		}
		#endregion (AllowDelete)

		#region AllowAutoDragExpand

		/// <summary>
		/// Determines when the node expands automatically during drag operations if it's already collapsed.
		/// </summary>
		[
		LocalizedDescription("LD_Override_P_AllowAutoDragExpand"),
		LocalizedCategory("LC_Behavior")
		]
		public AllowAutoDragExpand AllowAutoDragExpand
		{
			get 
			{
				return this.allowAutoDragExpand;
			}
			set
			{
				if ( value != this.allowAutoDragExpand)
				{
					this.allowAutoDragExpand = value;
					this.NotifyPropChange( PropertyIds.AllowAutoDragExpand );
				}
			}
		}

		/// <summary>
		/// Indicates whether the setting of the AllowAutoDragExpand should be persisted
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeAllowAutoDragExpand()
		{
			return Infragistics.Win.UltraWinTree.AllowAutoDragExpand.Default != this.allowAutoDragExpand;
		}

		/// <summary>
		/// Resets the AllowAutoDragExpand back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetAllowAutoDragExpand()
		{
			this.allowAutoDragExpand = Infragistics.Win.UltraWinTree.AllowAutoDragExpand.Default;
		}
		#endregion (AllowAutoDragExpand)

		#region TipStyleNode

		/// <summary>
		/// Determines whether UltraToolTips are displayed for nodes.
		/// </summary>
		[
		 LocalizedDescription("LD_Override_P_TipStyleNode"),
		 LocalizedCategory("LC_Behavior")
		]
		public TipStyleNode TipStyleNode
		{
			get 
			{
				return this.tipStyleNode;
			}
			set
			{
				if ( value != this.tipStyleNode)
				{
					// Only accept the defined enums.
					//
					if ( !Enum.IsDefined( typeof( TipStyleNode ), value ) )
						throw new ArgumentException( SR.GetString( "LE_ArgumentException_11" ) );

					this.tipStyleNode = value;
					this.NotifyPropChange( PropertyIds.TipStyleNode );
				}
			}
		}

		/// <summary>
		/// Indicates whether the setting of the TipStyleNode should be persisted
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeTipStyleNode()
		{
			return this.TipStyleNode != Infragistics.Win.UltraWinTree.TipStyleNode.Default;
		}

		/// <summary>
		/// Resets the TipStyleNode back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetTipStyleNode()
		{
			this.tipStyleNode = Infragistics.Win.UltraWinTree.TipStyleNode.Default;
		}
		#endregion (TipStyleNode)

		#region NumOfAppearances

		internal int NumOfAppearances
		{ 
			get
			{
				return Override.LastOverrideAppearanceIndex + 1;
			}
		}

		#endregion // NumOfAppearances

		#region IDeserializationCallback.OnDeserialization
		/// <summary>
		/// Holders and the column set built by the deserialization constructor are not yet
		/// subscribed to change events. They are wired up here, after the whole object graph has
		/// been rebuilt.
		/// </summary>
		void IDeserializationCallback.OnDeserialization(object sender)
		{
			// Initialize appearance holders.
			//
			if ( null != this.appearanceHolders )
			{
				for ( int i = 0; i < this.appearanceHolders.Length; i++ )
				{
					AppearanceHolder appearanceHolder = this.appearanceHolders[i];
					if ( null != appearanceHolder )
						appearanceHolder.SubObjectPropChanged += new PropChangeEventHandler( this.SubObjectPropChangeHandler );
				}
			}

			if ( null != this.columnSet )
			{
				this.columnSet.SubObjectPropChanged += new Infragistics.Shared.PropChangeEventHandler( this.SubObjectPropChangeHandler );
				// treeControl may still be null at this point, because the deserialization
				// constructor does not set it.
				this.columnSet.InitControl( this.treeControl );
			}

			// Derived types get their callback after the base wiring is done.
			this.OnDeserialization(sender);
		}
		#endregion // IDeserializationCallback.OnDeserialization
		#endregion Base class overrides

		#region Properties

		#region Public Properties

		#region Browsable(false) Properties    
        
		/// <summary>
		/// Used to set or get the <see cref="Infragistics.Win.EmbeddableEditorBase"/>.
		/// Note: If ContainingControl property of the editor is already set to TreeControl, then 
		/// TreeControl will not call StartEditing and StopEditing on it.
		/// </summary>
		[Browsable( false )]
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		public Infragistics.Win.EmbeddableEditorBase Editor
		{
			get
			{
				return this.editor;
			}
			set
			{
				if ( value != this.editor )
				{
					this.editor = value;
					this.NotifyPropChange( PropertyIds.Editor );
				}
			}
		}

		/// <summary>
		/// Resets the Editor back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetEditor()
		{
			this.Editor = null;
		}
		#endregion (Browsable(false) Properties)

		#region EditorControl

		/// <summary>
		/// Used to set or get the <see cref="EmbeddableEditorControl"/>.
		/// </summary>
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		[
		LocalizedDescription("LD_OverrideTypeConverter_P_EditorControl"),
		LocalizedCategory("LC_Behavior"),
		Browsable( false ),
		EditorBrowsable( EditorBrowsableState.Never ),
		Obsolete( "This property has been deprecated; use the EditorComponent property instead.", false ),
		TypeConverter( typeof( EmbeddableEditorBase.EmbeddableEditorControlConverter ) )
		]
		public System.Windows.Forms.Control EditorControl
		{
			// This is a view over EditorComponent. It returns null when that component is not a
			// Control.
			get { return this.EditorComponent as System.Windows.Forms.Control; }
			set { this.EditorComponent = value; }
		}
		
		/// <summary>
		/// Indicates whether the setting of the EditorControl should be persisted
		/// </summary>
		/// <returns>True if the setting should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeEditorControl()
		{
			// Reading EditorControl goes through EditorComponent, which may resolve a pending
			// component name as a side effect.
			return null != this.EditorControl;
		}
		
		/// <summary>
		/// Resets the EditorControl back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetEditorControl()
		{
			this.EditorControl = null;
		}
        #endregion (EditorControl)
        
        #region EditorResolved 

        internal EmbeddableEditorBase EditorResolved
        {
            get 
            {
                // An explicitly assigned Editor takes precedence over one supplied by
                // EditorComponent.
                if ( null != this.editor )
                    return this.editor;

				// Support a component dropped on the form that provides an editor.
				//
				IProvidesEmbeddableEditor editorProvider = this.EditorComponent as IProvidesEmbeddableEditor;
				if ( null != editorProvider )
					return editorProvider.Editor;

                return null;
            }
        }
		#endregion // EditorResolved

        #region NodeSpacingBefore
        /// <summary>
		/// Allows you to adjust the offset at the top of a node before displaying node text.
        /// </summary>
        [
		LocalizedDescription("LD_OverrideTypeConverter_P_NodeSpacingBefore"),
		LocalizedCategory("LC_Appearance")
		]
        public int NodeSpacingBefore
        {
			get{ return this.nodeSpacingBefore; }
			set
			{
				if ( value != this.nodeSpacingBefore )
				{
					// -1 means "not set" and is the lowest value allowed. 0 and above are explicit
					// settings that are persisted.
					if ( value < -1 )
						throw new ArgumentOutOfRangeException(SR.GetString("LE_V3_Exception_34"),value, SR.GetString("LE_V3_Exception_35") );
					
					this.nodeSpacingBefore = value;
					this.NotifyPropChange( PropertyIds.NodeSpacingBefore );
				}

			}
		}

		/// <summary>
		/// Indicates whether the setting of the NodeSpacingBefore should be persisted
		/// </summary>
		/// <returns>True if the setting should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeNodeSpacingBefore()
        {
			return this.NodeSpacingBefore >= 0;
		}

		/// <summary>
		/// Resets the NodeSpacingBefore back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetNodeSpacingBefore()
        {
			this.NodeSpacingBefore = -1;
		}
        #endregion (NodeSpacingBefore)

        #region NodeSpacingAfter
        /// <summary>
		/// Allows you to adjust the offset at the bottom of a node after displaying node text.
        /// </summary>
        [
		LocalizedDescription("LD_OverrideTypeConverter_P_NodeSpacingAfter"),
		LocalizedCategory("LC_Appearance")
		]
        public int NodeSpacingAfter
        {
			get{ return this.nodeSpacingAfter; }
			set
			{
				if ( value != this.nodeSpacingAfter )
				{
					// -1 is the "not set" marker and the smallest accepted value.
					if ( value < -1 )
						throw new ArgumentOutOfRangeException(SR.GetString("LE_V3_Exception_36"),value, SR.GetString("LE_V3_Exception_35") );

					this.nodeSpacingAfter = value;
					this.NotifyPropChange( PropertyIds.NodeSpacingAfter );
				}

			}
		}

		/// <summary>
		/// Indicates whether the setting of the NodeSpacingAfter should be persisted
		/// </summary>
		/// <returns>True if the setting should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeNodeSpacingAfter()
        {
			return this.NodeSpacingAfter >= 0;
		}

		/// <summary>
		/// Resets the NodeSpacingAfter back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetNodeSpacingAfter()
        {
			this.NodeSpacingAfter = -1;
		}
        #endregion (NodeSpacingAfter)

        #region GlyphPadding
        /// <summary>
		/// Allows you to adjust the padding around the glyphs of a node.
        /// </summary>
        [
		LocalizedDescription("LD_OverrideTypeConverter_P_GlyphPadding"),
		LocalizedCategory("LC_Appearance")
		]
        public int GlyphPadding
        {
			get{ return this.glyphPadding; }
			set
			{
				if ( value != this.glyphPadding )
				{
					// -1 is the "not set" marker and the smallest accepted value.
					if ( value < -1 )
						throw new ArgumentOutOfRangeException(SR.GetString("LE_V3_Exception_34"),value, SR.GetString("LE_V3_Exception_35") );

					this.glyphPadding = value;
					this.NotifyPropChange( PropertyIds.GlyphPadding );
				}

			}
		}

		/// <summary>
		/// Indicates whether the setting of the GlyphPadding should be persisted
		/// </summary>
		/// <returns>True if the setting should be persisted.</returns>
		public bool ShouldSerializeGlyphPadding()
        {
			return this.GlyphPadding >= 0;
		}

		/// <summary>
		/// Resets the GlyphPadding back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetGlyphPadding()
        {
			this.GlyphPadding = -1;
		}
        #endregion (GlyphPadding)

        #region MaxLabelHeight
        /// <summary>
		/// Controls the maximum height of a label.
        /// </summary>
		/// <remarks>
		/// <p class="body">This property limits the space allocated for a single label thereby forcing the display of tool tips on nodes whose label won't otherwise fit in the specified maximum height.</p>
		/// </remarks>
        [
		LocalizedDescription("LD_OverrideTypeConverter_P_MaxLabelHeight"),
		LocalizedCategory("LC_Appearance")
		]
        public int MaxLabelHeight
        {
			get{ return this.maxLabelHeight; }
			set
			{
				if ( value != this.maxLabelHeight )
				{
					// -1 means no maximum is set. Any value of 0 or more limits the label height
					// and is persisted.
					if ( value < -1 )
						throw new ArgumentOutOfRangeException(SR.GetString("LE_V3_Exception_37"),value, SR.GetString("LE_V3_Exception_35") );
					
					this.maxLabelHeight = value;
					this.NotifyPropChange( PropertyIds.MaxLabelHeight );
				}

			}
		}

		/// <summary>
		/// Indicates whether the setting of the MaxLabelHeight should be persisted
		/// </summary>
		/// <returns>True if the setting should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeMaxLabelHeight()
        {
			return this.MaxLabelHeight >= 0;
		}

		/// <summary>
		/// Resets the MaxLabelHeight back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetMaxLabelHeight()
        {
			this.MaxLabelHeight = -1;
		}
        #endregion (MaxLabelHeight)

        #region MaxLabelWidth
        /// <summary>
		/// Controls the maximum width of a label.
        /// </summary>
		/// <remarks>
		/// <p class="body">This property limits the space allocated for a single label thereby forcing the display of tool tips on nodes whose label won't otherwise fit in the specified maximum width.</p>
		/// </remarks>
        [
		LocalizedDescription("LD_OverrideTypeConverter_P_MaxLabelWidth"),
		LocalizedCategory("LC_Appearance")
		]
        public int MaxLabelWidth
        {
			get{ return this.maxLabelWidth; }
			set
			{
				if ( value != this.maxLabelWidth )
				{
					// -1 means no maximum is set. Any value of 0 or more limits the label width
					// and is persisted.
					if ( value < -1 )
						throw new ArgumentOutOfRangeException(SR.GetString("LE_V3_Exception_38"),value, SR.GetString("LE_V3_Exception_35") );
					
					this.maxLabelWidth = value;
					this.NotifyPropChange( PropertyIds.MaxLabelWidth );
				}

			}
		}

		/// <summary>
		/// Indicates whether the setting of the MaxLabelWidth should be persisted
		/// </summary>
		/// <returns>True if the setting should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeMaxLabelWidth()
        {
			return this.MaxLabelWidth >= 0;
		}

		/// <summary>
		/// Resets the MaxLabelWidth back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetMaxLabelWidth()
        {
			this.MaxLabelWidth = -1;
		}
        #endregion (MaxLabelWidth)

        #region Multiline
        /// <summary>
		/// Determines whether a nodes text will wrap.
        /// </summary>
        [
		LocalizedDescription("LD_OverrideTypeConverter_P_Multiline"),
		LocalizedCategory("LC_Appearance")
		]
        public DefaultableBoolean Multiline
        {
			get{ return this.multiline; }
			set
			{
				if ( value != this.multiline )
				{
					if ( !Enum.IsDefined( typeof( DefaultableBoolean ), value ) )
						throw new ArgumentException(SR.GetString("LE_V3_Exception_39"));
					
					this.multiline = value;
					this.NotifyPropChange( PropertyIds.Multiline );
				}

			}
		}

		/// <summary>
		/// Indicates whether the setting of the Multiline should be persisted
		/// </summary>
		/// <returns>True if the setting should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeMultiline()
        {
			return DefaultableBoolean.Default != this.multiline;
		}

		/// <summary>
		/// Resets the Multiline back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetMultiline()
        {
			this.Multiline = DefaultableBoolean.Default;
		}
        #endregion (Multiline)

        #region ShowEditorButtons

		/// <summary>
		/// Determines whether buttons are displayed on the left and right side of the in-cell editor used for editing the values of cells in this column.
		/// </summary>
		[
		LocalizedDescription("LD_OverrideTypeConverter_P_ShowEditorButtons"),
		LocalizedCategory("LC_Behavior")
		]
		public ShowEditorButtons ShowEditorButtons
		{
			get 
			{
				return this.showEditorButtons;
			}
			set
			{
				if ( value != this.showEditorButtons)
				{
					if ( !Enum.IsDefined( typeof( ShowEditorButtons ), value ) )
						throw new ArgumentException(SR.GetString("LE_V3_Exception_40"));
					
					this.showEditorButtons = value;
					this.NotifyPropChange( PropertyIds.ShowEditorButtons );
				}
			}
		}


		/// <summary>
		/// Indicates whether the setting of the ShowEditorButtons should be persisted
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeShowEditorButtons()
		{
			return this.showEditorButtons != Infragistics.Win.UltraWinTree.ShowEditorButtons.Default;
		}

		/// <summary>
		/// Resets the ShowEditorButtons back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetShowEditorButtons()
		{
			this.ShowEditorButtons = Infragistics.Win.UltraWinTree.ShowEditorButtons.Default;
		}
		#endregion (ShowEditorButtons)

        #region UseEditor

		/// <summary>
		/// Determines whether an in-cell editor is displayed when a node is selected.
		/// </summary>
        [
		LocalizedDescription("LD_OverrideTypeConverter_P_UseEditor"),
		LocalizedCategory("LC_Behavior")
		]
        public DefaultableBoolean UseEditor
        {
			get{ return this.useEditor; }
			set
			{
				if ( value != this.useEditor )
				{
					if ( !Enum.IsDefined( typeof( DefaultableBoolean ), value ) )
						throw new ArgumentException(SR.GetString("LE_V3_Exception_41"));
					
					this.useEditor = value;
					this.NotifyPropChange( PropertyIds.UseEditor );
				}

			}
		}

		/// <summary>
		/// Indicates whether the setting of the UseEditor should be persisted
		/// </summary>
		/// <returns>True if the setting should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeUseEditor()
        {
			return DefaultableBoolean.Default != this.useEditor;
		}

		/// <summary>
		/// Resets the UseEditor back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetUseEditor()
        {
			this.UseEditor = DefaultableBoolean.Default;
		}
        #endregion (UseEditor)

		#region AllowCopy

		/// <summary>
		/// Indicates if the node can be copied to the clipboard.
		/// </summary>
		[
		LocalizedDescription("LD_OverrideTypeConverter_P_AllowCopy"),
		LocalizedCategory("LC_Behavior")
		]
		public DefaultableBoolean AllowCopy
		{
			get 
			{
				return this.allowCopy;
			}
			set
			{
				if ( value != this.allowCopy)
				{
					this.allowCopy = value;

					this.NotifyPropChange( PropertyIds.AllowCopy );
				}
			}
		}

		/// <summary>
		/// Indicates whether the setting of the AllowCopy should be persisted
		/// </summary>
		/// <returns>True if the setting should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeAllowCopy()
		{
			return DefaultableBoolean.Default != this.allowCopy;
		}

		/// <summary>
		/// Resets the AllowCopy back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetAllowCopy()
		{
			this.allowCopy = DefaultableBoolean.Default;
		}
		#endregion (AllowCopy)

		#region AllowCut
		/// <summary>
		/// Indicates if the node can be cut to the clipboard.
		/// </summary>
		[
		LocalizedDescription("LD_OverrideTypeConverter_P_AllowCut"),
		LocalizedCategory("LC_Behavior")
		]
		public DefaultableBoolean AllowCut
		{
			get 
			{
				return this.allowCut;
			}
			set
			{
				if ( value != this.allowCut)
				{
					this.allowCut = value;

					this.NotifyPropChange( PropertyIds.AllowCut );
				}
			}
		}

		/// <summary>
		/// Indicates whether the setting of the AllowCut should be persisted
		/// </summary>
		/// <returns>True if the setting should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeAllowCut()
		{
			return DefaultableBoolean.Default != this.allowCut;
		}

		/// <summary>
		/// Resets the AllowCut back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetAllowCut()
		{
			this.allowCut = DefaultableBoolean.Default;
		}
		#endregion (AllowCut)

		#region AllowPaste
		/// <summary>
		/// Indicates if the node can be pasted from the clipboard.
		/// </summary>
		[
		LocalizedDescription("LD_OverrideTypeConverter_P_AllowPaste"),
		LocalizedCategory("LC_Behavior")
		]
		public DefaultableBoolean AllowPaste
		{
			get 
			{
				return this.allowPaste;
			}
			set
			{
				if ( value != this.allowPaste)
				{
					this.allowPaste = value;

					this.NotifyPropChange( PropertyIds.AllowPaste );
				}
			}
		}

		/// <summary>
		/// Indicates whether the setting of the AllowPaste should be persisted
		/// </summary>
		/// <returns>True if the setting should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeAllowPaste()
		{
			return this.allowPaste != DefaultableBoolean.Default;
		}

		/// <summary>
		/// Resets the AllowPaste back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetAllowPaste()
		{
			this.allowPaste = DefaultableBoolean.Default;
		}
		#endregion (AllowPaste)
        #endregion (Public Properties)

		#region Protected Properties

		#region ShouldSerializeAppearanceHolders()
		/// <summary>
		/// Returns true if one or more AppearanceHolder objects should be serialized.
		/// </summary>
		/// <returns>True if appearance should be persisted.</returns>
		protected bool ShouldSerializeAppearanceHolders()
		{
			if ( this.appearanceHolders != null )
			{
				for ( int i = 0; i < this.appearanceHolders.Length; i++ )
				{
					// Holders that exist but have nothing to persist do not count.
					if ( null != this.appearanceHolders[i] && this.appearanceHolders[i].ShouldSerialize() )
						return true;
				}
			}

			return false;
		}
		#endregion // ShouldSerializeAppearanceHolders()

		#region ResetAppearanceHolders()

		/// <summary>
		/// Resets all AppearanceHolder objects back to their default state.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetAppearanceHolders()
		{
			if ( this.appearanceHolders != null )
			{
				for ( int i = 0; i < this.appearanceHolders.Length; i++ )
				{
					if ( null != this.appearanceHolders[i] )
						this.appearanceHolders[i].Reset();
				}
			}
		}
		#endregion (ResetAppearanceHolders)

		#region ResetAppearances()
		
		/// <summary>
		/// Resets all appearances back to their default state.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetAppearances()
		{
			if ( this.appearanceHolders != null )
			{
				for ( int i = 0; i < this.appearanceHolders.Length; i++ )
				{
					// Each existing slot is reset through ResetAppearance, which raises a
					// notification per slot.
					if ( null != this.appearanceHolders[i] )
						this.ResetAppearance( (OverrideAppearanceIndex)i );
				}
			}
		}

		#endregion // ResetAppearances

		#region AppearanceHolders
		
		/// <summary>
		/// The object's AppearanceHolder objects that are used to hold 
		/// AppearanceData. This property is used for design-time serialization.
		/// </summary>
		[Browsable( false )]
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		private AppearanceHolder[] AppearanceHolders
		{
			get
			{
				if ( this.appearanceHolders == null )
				{

					// The array is created lazily at full size, so every OverrideAppearanceIndex
					// value is a valid slot. The individual holders stay null until an appearance
					// is read or set.
					this.appearanceHolders = new AppearanceHolder[ Override.LastOverrideAppearanceIndex + 1 ];
				}
				return this.appearanceHolders;
			}
		}
		#endregion // AppearanceHolders

		#endregion Protected Properties
		#endregion Properties

		#region Methods

		#region Internal/Private Methods

		#region Clone

		internal Override Clone()
		{
			// MemberwiseClone shares every reference field, including the editor, the editor
			// component, the sort comparer and the column set. Only the appearance holders are
			// copied below.
			Override newOverride = ( Override )MemberwiseClone();

			newOverride.itemHeight = this.itemHeight;
			newOverride.selectType = this.selectType;

			// With no holder array, the clone shares nothing appearance-related and creates its
			// array lazily.
			if ( null == this.appearanceHolders )
				return newOverride;

			newOverride.appearanceHolders = new AppearanceHolder[ this.appearanceHolders.Length ];
		
			for ( int i = 0; i < this.appearanceHolders.Length; i++ )
			{
				if ( null != this.appearanceHolders[i] )
				{
					// Each holder is cloned, so changing an appearance slot on the copy does not
					// touch the original.
					newOverride.appearanceHolders[i] = this.appearanceHolders[i].Clone();
				}
				else
					newOverride.appearanceHolders[i] = null;
			}

			return newOverride;
		}
		#endregion // Clone

		#region CloneFrom
		/// <summary>
		/// The public properties copied at the start go through their setters and raise change
		/// notifications. The fields copied afterwards are assigned directly and raise none.
		/// </summary>
		internal void CloneFrom( Override cloneOverride )
		{
			this.AllowDelete				= cloneOverride.AllowDelete;
			this.BorderStyleNode			= cloneOverride.BorderStyleNode;
			this.HotTracking				= cloneOverride.HotTracking;
			this.ImageSize					= cloneOverride.ImageSize;
			this.ItemHeight					= cloneOverride.ItemHeight;
			this.LabelEdit					= cloneOverride.LabelEdit;
			this.NodeDoubleClickAction	= cloneOverride.NodeDoubleClickAction;
			this.NodeStyle				= cloneOverride.NodeStyle;
			this.ReserveCheckBoxSpace		= cloneOverride.ReserveCheckBoxSpace;
			this.ReserveImageSpace			= cloneOverride.ReserveImageSpace;
			this.SelectionType				= cloneOverride.SelectionType;
			this.ShowExpansionIndicator	= cloneOverride.ShowExpansionIndicator;
			this.Sort						= cloneOverride.Sort;
			this.Tag						= cloneOverride.Tag;
			this.AllowAutoDragExpand		= cloneOverride.AllowAutoDragExpand;
			this.DrawImageBackground		= cloneOverride.DrawImageBackground;
			this.TipStyleNode				= cloneOverride.TipStyleNode;

			// Clone editor and editorControl properties.

			this.editor = cloneOverride.editor;
			this.editorControl = cloneOverride.editorControl;

			this.editorControlName		= cloneOverride.editorControlName;

			this.editorComponent		= cloneOverride.editorComponent;
			this.editorComponentName	= cloneOverride.editorComponentName;
			this.nodeSpacingAfter		= cloneOverride.nodeSpacingAfter;
			this.nodeSpacingBefore		= cloneOverride.nodeSpacingBefore;
			this.glyphPadding	        = cloneOverride.glyphPadding;
			this.maxLabelWidth			= cloneOverride.maxLabelWidth;
			this.maxLabelHeight			= cloneOverride.maxLabelHeight;
			this.multiline				= cloneOverride.multiline;
			this.showEditorButtons		= cloneOverride.showEditorButtons;
			this.useEditor				= cloneOverride.useEditor;

			this.allowCopy				= cloneOverride.allowCopy;
			this.allowCut				= cloneOverride.allowCut;
			this.allowPaste				= cloneOverride.allowPaste;

			// Clone appearance holders.
			//
			if ( null == cloneOverride.appearanceHolders )
				return;

			// The holder array is replaced with clones of the source holders. The previous holders
			// are dropped without being detached from change notifications.
			this.appearanceHolders = new AppearanceHolder[ cloneOverride.appearanceHolders.Length ];

			for ( int i = 0; i < cloneOverride.appearanceHolders.Length; i++ )
			{
				if ( null != cloneOverride.appearanceHolders[i] )
				{
					this.appearanceHolders[i] = cloneOverride.appearanceHolders[i].Clone();
				}
				else
					this.appearanceHolders[i] = null;
			}
			
		}
		#endregion CloneFrom
		
		#region HasAppearance

		internal bool HasAppearance( OverrideAppearanceIndex index )
		{
			// Returns false without creating anything when the array or the holder is missing,
			// unlike GetAppearance.
			return ( null != this.appearanceHolders && null != this.appearanceHolders[ (int)index ] ) 
				? this.appearanceHolders[ (int)index ].HasAppearance
				: false;
		}

		#endregion // HasAppearance

		#region ShouldSerializeAppearance

		internal bool ShouldSerializeAppearance( OverrideAppearanceIndex index )
		{
			// GetAppearance is called only after HasAppearance confirms a holder exists, so
			// checking for serialization does not allocate one.
			return this.HasAppearance( index )
				? this.GetAppearance( index ).ShouldSerialize()
				: false;
		}
		#endregion // ShouldSerializeAppearance

		#region ResetAppearance

		internal void ResetAppearance( OverrideAppearanceIndex index )
		{
			// An empty slot is left alone and raises no notification. A filled slot notifies under
			// the general Appearance id rather than the id of that slot.
			if ( null != this.appearanceHolders && null != this.appearanceHolders[ (int)index ] )
			{
				this.appearanceHolders[ (int)index ].Reset();

				this.NotifyPropChange( PropertyIds.Appearance );
			}
		}
		#endregion // ResetAppearance

		#region GetAppearance
		internal AppearanceBase GetAppearance( OverrideAppearanceIndex index )
		{
			// Reading an appearance creates its holder on demand. A plain get therefore allocates
			// a holder, and HasAppearance reports on that holder from then on.
			if ( null == this.AppearanceHolders[ (int)index ] )
			{
				this.AppearanceHolders[ (int)index ] = new AppearanceHolder( );
				// The lowercase field is safe to use here because the AppearanceHolders access
				// just before it has already created the array.
				this.appearanceHolders[ (int)index ].SubObjectPropChanged += this.SubObjectPropChangeHandler;
			}

			// Set the collection of the holder.
			//
			if ( null != this.treeControl )
				this.AppearanceHolders[ (int)index ].Collection = this.treeControl.Appearances;

			return this.AppearanceHolders[ (int)index ].Appearance;
		}
		#endregion // GetAppearance

		#region SetAppearance
		private void SetAppearance( OverrideAppearanceIndex index, AppearanceBase appearance) 
		{ 
			// The assignment proceeds when the slot is empty, has no appearance yet, or holds a
			// different appearance. Assigning the same appearance again raises no notification.
			if ( null == this.AppearanceHolders[ (int)index ] 
				|| 
				false == this.AppearanceHolders[ (int)index ].HasAppearance 
				||
				appearance != this.AppearanceHolders[ (int)index ].Appearance )
			{
				if ( null == this.AppearanceHolders[ (int)index ] )
				{
					this.AppearanceHolders[ (int)index ] = new AppearanceHolder( );
					this.appearanceHolders[ (int)index ].SubObjectPropChanged += this.SubObjectPropChangeHandler;
				}

				// Set the collection of the holder.
				//
				if ( null != this.treeControl )
					this.AppearanceHolders[ (int)index ].Collection = this.treeControl.Appearances;

				this.AppearanceHolders[ (int)index ].Appearance = appearance;
				this.NotifyPropChange( AppearancePropIds[ (int)index ] );
			}
		}
		#endregion // SetAppearance

		#region Appearance Properties and methods

		#region ActiveNodeAppearance
		/// <summary>
		/// Contains formatting settings that apply to active nodes.
		/// </summary>
		[
		LocalizedDescription("LD_Override_P_ActiveNodeAppearance"),
		LocalizedCategory("LC_Appearance"),
		DesignerSerializationVisibility( DesignerSerializationVisibility.Visible)
        ]
		public AppearanceBase ActiveNodeAppearance
		{
			get
			{
				return this.GetAppearance( OverrideAppearanceIndex.ActiveNode );
			}
			set 
			{ 
				this.SetAppearance( OverrideAppearanceIndex.ActiveNode, value );
			}
		}
		
		/// <summary>
		///  Indicates whether the ActiveNodeAppearance has been set.
		/// </summary>
		/// <value>Returns true for the ActiveNodeAppearance is the AppearanceBase has been set.</value>
		[LocalizedCategory("LC_Data")]
		[LocalizedDescription("LD_Override_P_HasActiveNodeAppearance")]
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		[Browsable( false )]
		public bool HasActiveNodeAppearance
		{
			get { return this.HasAppearance( OverrideAppearanceIndex.ActiveNode ); }
		}
		
		/// <summary>
		/// Indicates whether the setting of the ActiveNodeAppearance should be persisted
		/// </summary>
		/// <returns>True if the setting should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeActiveNodeAppearance()
        {
			return this.ShouldSerializeAppearance( OverrideAppearanceIndex.ActiveNode );
		}

		/// <summary>
		/// Resets the ActiveNodeAppearance back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetActiveNodeAppearance()
        {
			this.ResetAppearance( OverrideAppearanceIndex.ActiveNode );
		}
		#endregion (ActiveNodeAppearance)

		#region ExpandedNodeAppearance
		/// <summary>
		/// Contains formatting settings that apply to expanded nodes.
		/// </summary>
		[
		LocalizedDescription("LD_Override_P_ExpandedNodeAppearance"),
		LocalizedCategory("LC_Appearance"),
		DesignerSerializationVisibility( DesignerSerializationVisibility.Visible)
        ]
		public AppearanceBase ExpandedNodeAppearance
		{
			get
			{
				return this.GetAppearance( OverrideAppearanceIndex.ExpandedNode );
			}
			set 
			{ 
				this.SetAppearance( OverrideAppearanceIndex.ExpandedNode, value );
			}
		}

		/// <summary>
		///  Indicates whether the ExpandedNodeAppearance is set.
		/// </summary>
		/// <value>Returns true for the ExpandedNodeAppearance is the AppearanceBase has been set.</value>
		[LocalizedCategory("LC_Data")]
		[LocalizedDescription("LD_Override_P_HasExpandedNodeAppearance")]
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		[Browsable( false )]
		public bool HasExpandedNodeAppearance
		{
			get { return this.HasAppearance( OverrideAppearanceIndex.ExpandedNode ); }
		}

		/// <summary>
		/// Indicates whether the setting of the ExpandedNodeAppearance should be persisted
		/// </summary>
		/// <returns>True if the setting should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeExpandedNodeAppearance()
        {
			return this.ShouldSerializeAppearance( OverrideAppearanceIndex.ExpandedNode );
		}

		/// <summary>
		/// Resets the ExpandedNodeAppearance back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetExpandedNodeAppearance()
        {
			this.ResetAppearance( OverrideAppearanceIndex.ExpandedNode );
		}
		#endregion (ExpandedNodeAppearance)

		#region HotTrackingNodeAppearance
		/// <summary>
		/// Contains formatting settings that apply to a hot tracked node.
		/// </summary>
		[
		LocalizedDescription("LD_Override_P_HotTrackingNodeAppearance"),
		LocalizedCategory("LC_Appearance"),
		DesignerSerializationVisibility( DesignerSerializationVisibility.Visible)
        ]
		public AppearanceBase HotTrackingNodeAppearance
		{
			get
			{
				return this.GetAppearance( OverrideAppearanceIndex.HotTrackingNode );
			}
			set 
			{ 
				this.SetAppearance( OverrideAppearanceIndex.HotTrackingNode, value );
			}
		}

		/// <summary>
		///  Indicates whether the HotTrackingNodeAppearance is set.
		/// </summary>
		/// <value>Returns true for the HotTrackingNodeAppearance is the AppearanceBase has been set.</value>
		[LocalizedCategory("LC_Data")]
		[LocalizedDescription("LD_Override_P_HasHotTrackingNodeAppearance")]
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		[Browsable( false )]
		public bool HasHotTrackingNodeAppearance
		{
			get { return this.HasAppearance( OverrideAppearanceIndex.HotTrackingNode ); }
		}

		/// <summary>
		/// Indicates whether the setting of the HotTrackingNodeAppearance should be persisted
		/// </summary>
		/// <returns>True if the setting should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeHotTrackingNodeAppearance()
        {
			return this.ShouldSerializeAppearance( OverrideAppearanceIndex.HotTrackingNode );
		}

		/// <summary>
		/// Resets the HotTrackingNodeAppearance back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetHotTrackingNodeAppearance()
        {
			this.ResetAppearance( OverrideAppearanceIndex.HotTrackingNode );
		}
		#endregion (HotTrackingNodeAppearance)

		#region SelectedNodeAppearance
		/// <summary>
		/// Contains formatting settings that apply to selected nodes.
		/// </summary>
		[
		LocalizedDescription("LD_Override_P_SelectedNodeAppearance"),
		LocalizedCategory("LC_Appearance"),
		DesignerSerializationVisibility( DesignerSerializationVisibility.Visible)
        ]
        
		public AppearanceBase SelectedNodeAppearance
		{
			get { return this.GetAppearance( OverrideAppearanceIndex.SelectedNode ); }
			set { this.SetAppearance( OverrideAppearanceIndex.SelectedNode, value );}
		}

		/// <summary>
		///  Indicates whether the SelectedNodeAppearance has been set.
		/// </summary>
		/// <value>Returns true for the SelectedNodeAppearance is the AppearanceBase object has been set.</value>
		[LocalizedCategory("LC_Data")]
		[LocalizedDescription("LD_Override_P_HasSelectedNodeAppearance")]
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		[Browsable( false )]
		public bool HasSelectedNodeAppearance
		{
			get { return this.HasAppearance( OverrideAppearanceIndex.SelectedNode ); }
		}

		/// <summary>
		/// Indicates whether the setting of the SelectedNodeAppearance should be persisted
		/// </summary>
		/// <returns>True if the setting should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeSelectedNodeAppearance()
        {
			return this.ShouldSerializeAppearance( OverrideAppearanceIndex.SelectedNode );
		}

		/// <summary>
		/// Resets the SelectedNodeAppearance back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetSelectedNodeAppearance()
        {
			this.ResetAppearance( OverrideAppearanceIndex.SelectedNode );
		}
		#endregion (SelectedNodeAppearance)

		#region NodeAppearance
		/// <summary>
		/// Contains formatting settings that apply to tree nodes.
		/// </summary>
		[
		LocalizedDescription("LD_Override_P_NodeAppearance"),
		LocalizedCategory("LC_Appearance"),
		DesignerSerializationVisibility( DesignerSerializationVisibility.Visible)
        ]
		public AppearanceBase NodeAppearance
		{
			get
			{
				return this.GetAppearance( OverrideAppearanceIndex.Node );
			}
			set 
			{ 
				this.SetAppearance( OverrideAppearanceIndex.Node, value );
			}
		}

		/// <summary>
		///  Indicates whether the NodeAppearance has been set.
		/// </summary>
		/// <value>Returns true for the NodeAppearance is the AppearanceBase has been set.</value>
		[LocalizedCategory("LC_Data")]
		[LocalizedDescription("LD_Override_P_HasNodeAppearance")]
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		[Browsable( false )]
		public bool HasNodeAppearance
		{
			get { return this.HasAppearance( OverrideAppearanceIndex.Node ); }
		}

		/// <summary>
		/// Indicates whether the setting of the NodeAppearance should be persisted
		/// </summary>
		/// <returns>True if the setting should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeNodeAppearance()
        {
			return this.ShouldSerializeAppearance( OverrideAppearanceIndex.Node );
		}

		/// <summary>
		/// Resets the NodeAppearance back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetNodeAppearance()
        {
			this.ResetAppearance( OverrideAppearanceIndex.Node );
		}
		#endregion (NodeAppearance)

		#region LabelEditAppearance
		/// <summary>
		/// Contains formatting settings that apply to an edited node label.
		/// </summary>
		[
		LocalizedDescription("LD_Override_P_LabelEditAppearance"),
		LocalizedCategory("LC_Appearance"),
		DesignerSerializationVisibility( DesignerSerializationVisibility.Visible)
        ]
		public AppearanceBase LabelEditAppearance
		{
			get
			{
				return this.GetAppearance( OverrideAppearanceIndex.LabelEdit );
			}
			set 
			{ 
				this.SetAppearance( OverrideAppearanceIndex.LabelEdit, value );
			}
		}

		/// <summary>
		///  Indicates whether the LabelEditAppearance is set.
		/// </summary>
		/// <value>Returns true for the LabelEditAppearance is the AppearanceBase has been set.</value>
		[LocalizedCategory("LC_Data")]
		[LocalizedDescription("LD_Override_P_HasLabelEditAppearance")]
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		[Browsable( false )]
		public bool HasLabelEditAppearance
		{
			get { return this.HasAppearance( OverrideAppearanceIndex.LabelEdit ); }
		}

		/// <summary>
		/// Indicates whether the setting of the LabelEditAppearance should be persisted
		/// </summary>
		/// <returns>True if the setting should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeLabelEditAppearance()
        {
			return this.ShouldSerializeAppearance( OverrideAppearanceIndex.LabelEdit );
		}

		/// <summary>
		/// Resets the LabelEditAppearance back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetLabelEditAppearance()
        {
			this.ResetAppearance( OverrideAppearanceIndex.LabelEdit );
		}
		#endregion (LabelEditAppearance)

		#endregion Appearance Properties and methods

		#region ItemHeight

		/// <summary>
		/// The height of the nodes in pixels.
		/// </summary>
		[
		LocalizedDescription("LD_Override_P_ItemHeight"),
		LocalizedCategory("LC_Appearance")
		]
		public int ItemHeight
		{
			get { return this.itemHeight; }
			set
			{
				if ( value != this.itemHeight )
				{
					this.itemHeight = value;
					this.NotifyPropChange( PropertyIds.ItemHeight );
				}
			}
		}

		/// <summary>
		/// Indicates whether the setting of the ItemHeight should be persisted
		/// </summary>
		/// <returns>True if the setting should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeItemHeight()
		{
			// Only -1 counts as unset. The setter does no range check, so values such as 0 or -5
			// are stored and persisted.
			return -1 != this.itemHeight;
		}

		/// <summary>
		/// Resets the ItemHeight back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetItemHeight()
		{
			this.ItemHeight = -1;
		}
		#endregion (ItemHeight)

		#region SelectionType
		
		/// <summary>
		/// Allows you to define how selection is used for specific nodes. For instance some nodes may only allow 1 selected node while others may allow multiple selections or no selections.
		/// </summary>
		[
		LocalizedDescription("LD_Override_P_SelectionType"),
		LocalizedCategory("LC_Behavior")
		]
		public SelectType SelectionType
		{
			get
			{
				return this.selectType;
			}
			set
			{
				if ( value != this.selectType)
				{
					if ( !Enum.IsDefined( typeof( SelectType ), value ) )
						throw new ArgumentException( SR.GetString("LE_ArgumentException_10") );

					this.selectType = value;
					this.NotifyPropChange( PropertyIds.SelectType );
				}
			}
		}

		/// <summary>
		/// Indicates whether the setting of the SelectionType should be persisted
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeSelectionType()
		{
			return this.selectType != SelectType.Default;
		}

		/// <summary>
		/// Resets the SelectionType back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetSelectionType()
		{
			this.selectType = SelectType.Default;
		}
		#endregion (SelectionType)

        #region CellClickAction

        /// <summary>
        /// Specifies the default <see cref="UltraTreeCellLayout.CellClickAction"/> for column set associated with this override.
        /// </summary>
        /// <seealso cref="UltraTreeCellLayout.CellClickAction"/>
        /// <seealso cref="Override.ColumnSet"/>
        /// <seealso cref="UltraTreeCellLayout"/>
        [LocalizedDescription("LD_P_Override_CellClickAction")]
        [LocalizedCategory("LC_Behavior")]
        public CellClickAction CellClickAction
        {
            get { return this.cellClickAction; }
            set
            {
                if ( this.cellClickAction != value )
                {
                    this.cellClickAction = value;
                    NotifyPropChange( PropertyIds.CellClickAction );
                }
            }
        }

        /// <summary>
        /// Indicates whether the <see cref="CellClickAction"/> property should be serialized.
        /// </summary>
        /// <seealso cref="ResetCellClickAction"/>
        /// <seealso cref="CellClickAction"/>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeCellClickAction()
        {
            return this.cellClickAction != CellClickAction.Default;
		}

        /// <summary>
        /// Resets the CellClickAction to its default value.
        /// </summary>
        /// <seealso cref="ShouldSerializeCellClickAction"/>
        /// <seealso cref="CellClickAction"/>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetCellClickAction()
        {
            this.cellClickAction = CellClickAction.Default;
		}
        #endregion // CellClickAction

        #region EditorComponent

        /// <summary>
		/// Used to set or get the <see cref="System.ComponentModel.Component"/>
		/// which provides the <see cref="Infragistics.Win.EmbeddableEditorBase"/>.
		/// </summary>
        [ 
		LocalizedDescription("LD_OverrideTypeConverter_P_EditorComponent"),
		LocalizedCategory("LC_Behavior"),
		TypeConverter( typeof( EmbeddableEditorBase.EmbeddableEditorComponentConverter ) )
		]
        public System.ComponentModel.Component EditorComponent
        {
			get
			{
				// The component is looked up by name only once a tree is attached and is neither
				// initializing nor disposing. Before that point the name is kept and the getter
				// returns null.
				if ( null == this.editorComponent && null != this.editorComponentName &&
					null != this.treeControl && !this.treeControl.Initializing
					&& !this.treeControl.Disposing && !this.treeControl.IsDisposed )
				{
					try
					{
						// Assert for UIPermission.
						//
						UIPermission perm = new UIPermission( UIPermissionWindow.AllWindows );
						if ( Utilities.CanAssert )
							perm.Assert();

						// Resolve the component name into the actual component object reference.
						//
						System.Windows.Forms.Control containerCtl = this.treeControl.EditorControlContainer;

						Component comp = null;
						if ( null != containerCtl )
							comp = Utilities.FindContainedComponentByName( containerCtl, this.editorComponentName );

						// Only a component that provides an editor is accepted, the same rule the
						// setter enforces.
						if ( comp is IProvidesEmbeddableEditor )
							this.editorComponent = comp;

						// Make sure we don't try to resolve it again in the future.
						//
						this.editorComponentName = null;
					}
					catch ( SecurityException )
					{
					}
				}
				
				return this.editorComponent;
			}
			set
			{
				if ( value != this.editorComponent )
				{
					// Null is allowed and clears the editor component. Any other value must supply
					// an editor through IProvidesEmbeddableEditor.
					if ( null != value && !( value is IProvidesEmbeddableEditor ) )
						throw new ArgumentException( SR.GetString( "LER_Exception_ComponentMustImplementIProvidesEmbeddableEditor" ) );

					this.editorComponent = value;
					// Assigning a component directly replaces any name still waiting to be
					// resolved, so a deserialized name cannot later overwrite this value.
					this.editorComponentName = null;

					this.NotifyPropChange( PropertyIds.EditorComponent );
				}
			}
		}

		/// <summary>
		/// Indicates whether the setting of the EditorComponent should be persisted
		/// </summary>
		/// <returns>True if the setting should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeEditorComponent()
		{
			// Reading EditorComponent may resolve a pending name, so this check can change state.
			return null != this.EditorComponent;
		}
		
		/// <summary>
		/// Resets the EditorComponent back to its default state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetEditorComponent()
		{
			this.EditorComponent = null;
		}
		#endregion // EditorComponent

		#region ColumnSets

		#region ColumnSet
		/// <summary>
		/// Returns or sets the column set used by the override.
		/// </summary>
		/// <remarks>
		/// <p class="body">A column set is can be defined at the control level and associated with a specific collection of nodes.</p>
		/// </remarks>
		[LocalizedCategory("LC_Behavior"), 
		 LocalizedDescription("LD_Override_P_ColumnSet")
        ]        
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Editor( typeof(Infragistics.Win.UltraWinTree.Design.UltraTreeColumnSetTypeEditor), typeof(System.Drawing.Design.UITypeEditor) )]
		public UltraTreeColumnSet ColumnSet
		{
			get 
			{
				// Load the column set from the collection based on the index specified.
				if ( this.columnSetIndex != -1 && null != this.treeControl )
				{
					ColumnSetsCollection columnSets = null == this.treeControl || false == this.treeControl.ColumnSettings.HasColumnSets 
						? null
						: this.treeControl.ColumnSettings.ColumnSets;
					if ( null != columnSets )
					{
						if ( this.columnSetIndex >= 0 && this.columnSetIndex < columnSets.Count )
							this.columnSet = columnSets[ this.columnSetIndex ];

						// The index is cleared only when the tree has a column-sets collection.
						// Otherwise it stays pending until one exists.
						this.columnSetIndex = -1;
					}
				}

				// A column set resolved or deserialized without a control is bound to this
				// override's tree on read.
				if ( null != this.columnSet && null == this.columnSet.Control )
					this.columnSet.InitControl( this.treeControl );

				return this.columnSet; 
			}
			set
			{
				if ( value != this.columnSet )
				{
					// The handler is detached from the old set, so a replaced column set no longer
					// raises change notifications through this override.
					if ( null != this.columnSet )
						this.columnSet.SubObjectPropChanged -= this.SubObjectPropChangeHandler;

					this.columnSet = value;

					if ( null != this.columnSet )
					{
						if ( null != this.treeControl )
							this.columnSet.InitControl( this.treeControl );

						this.columnSet.SubObjectPropChanged += new Infragistics.Shared.PropChangeEventHandler( this.SubObjectPropChangeHandler );
					}

					// Ensure the index is negative so it is not resolved again.
					this.columnSetIndex = -1;

					this.NotifyPropChange( PropertyIds.ColumnSet );
				}
			}
		}
		/// <summary>
		/// Returns true if the columnset points to something.
		/// </summary>
		internal bool HasColumnSet
		{ 
			get
			{
				// A pending index is resolved through the ColumnSet getter first, so the answer
				// reflects the set it points to.
				if ( this.columnSetIndex >= 0 )
				{
					// If the column set index is set, resolve the column set first and
					// base the result on whether it should be serialized.
					//
					return null != this.ColumnSet
						? this.ShouldSerializeColumnSet()
						: false;
				}
				else
					return null != this.columnSet
						? this.ShouldSerializeColumnSet()
						: false;
			}
		}
		/// <summary>
		/// Determines if the column set should be serialized.
		/// </summary>
		/// <returns>True if the column set should be serialized.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		protected bool ShouldSerializeColumnSet()
		{
			// A column set with no settings of its own is not persisted, even when one is
			// assigned.
			return null != this.columnSet
				? this.columnSet.ShouldSerialize()
				: false;
		}
		/// <summary>
		/// Resets the column set to null.
		/// </summary>
		public void ResetColumnSet()
		{
			this.ColumnSet = null;
		}

		#endregion // ColumnSet

		#region ColumnSetIndex

		/// <summary>
		/// Set to a value, then the tree will set the ColumnSet based on the collection holding the actual column set object.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[Browsable(false), 
		EditorBrowsable(EditorBrowsableState.Never)]
		public int ColumnSetIndex
		{
			get 
			{
				// get the index from the columnset object
				if ( null != this.columnSet && null != this.treeControl )
				{
					// While a column set is attached, the index is computed from its current
					// position in the tree's collection rather than taken from the stored field.
					// The result is -1 if the set is not in that collection.
					return this.treeControl.ColumnSettings.ColumnSets.IndexOf( this.columnSet );
				}

				return this.columnSetIndex;
			}
			set 
			{
				// The stored index takes effect on the next ColumnSet read, once a tree is
				// attached.
				this.columnSetIndex = value;
			}
		}
		/// <summary>
		/// Determines whether the column set index should be serialized.
		/// </summary>
		/// <returns>True if the column set index should be serialized.</returns>
		[Browsable(false), 
		EditorBrowsable(EditorBrowsableState.Never)]
		protected bool ShouldSerializeColumnSetIndex()
		{
			// Goes through ColumnSetIndex, so an attached column set contributes its live position
			// in the tree's collection.
			return this.ColumnSetIndex >= 0;
		}
		#endregion // ColumnSetIndex

		#endregion // ColumnSets

		#region ShowColumns
		/// <summary>
		/// Determines whether columns are displayed for this override.
		/// </summary>
		[LocalizedCategory("LC_Behavior"), 
		 LocalizedDescription("LD_P_Override_ShowColumns")
        ]
		public DefaultableBoolean ShowColumns 
		{ 
			get
			{
				return this.showColumns;
			}
			set
			{
				if ( this.showColumns != value )
				{
					this.showColumns = value;

					this.NotifyPropChange( PropertyIds.ShowColumns );
				}
			}
		}

		/// <summary>
		/// Determines whether the property should be serialized or not.
		/// </summary>
		/// <returns>True if the value should be serialized.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeShowColumns()
		{
			return this.showColumns != DefaultableBoolean.Default;
		}

		/// <summary>
		/// Resets the show columns to its default value.
		/// </summary>		
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetShowColumns()
        {
			this.showColumns = DefaultableBoolean.Default;
		}

		#endregion // ShowColumns
		#endregion // Public/Internal/Private Methods

		#region Protected Methods

		#region GetObjectData

		/// <summary>
		/// Used to serialize property values to a SerializationInfo object.
		/// </summary>
		/// <param name="info">SerializationInfo object</param>
		/// <param name="context">StreamingContext object</param>
		/// <remarks>
		/// <p class="body">This method is intended to support the .NET serialization architecture and is not expected to be called directly from your code. This GetObjectDate is to be overridden in this object's derived object so that those derived specific properties can be serialized.</p>
		/// <p class="body">In general. the purpose in serializing is to preserve changes to specific object properties. Ultimately, the serializable properties will be saved into code dynamically which allows for a greater data integrity of the object than if changes so specific settings as column widths and header visibility were saved into the applications .config or .ini file. This would allow the programmer to easily customize an object through the UI and save it into the code directly.</p>
		/// <p class="body">The purpose of preserving changes to specific object properties is so that when component run-time settings are overwritten at design-time, those values can be ported back into code for portability. This specific technique is used to preserve the custom state of a Windows control object for portability.</p>
		/// </remarks>
		[SecurityPermission(SecurityAction.LinkDemand, SerializationFormatter = true)]
		protected virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
		}
		#endregion GetObjectData
		
		#region OnDeserialization

		/// <summary>
		/// Implement this method to do an operation when this object is deserialized.
		/// </summary>
		/// <param name="sender">The object which raised the event.</param>
		protected virtual void OnDeserialization(object sender)
		{
		}
		
		#endregion OnDeserialization		

		#endregion Protected Methods
		#endregion Methods

		#region Internal Properties

		internal Infragistics.Win.UltraWinTree.UltraTree Control 
		{ 
			get 
			{ 
				return this.treeControl; 
			}
		}

		#endregion Internal Properties

		/// <summary>
		/// Type converter for the Override object.
		/// </summary>
		public sealed class OverrideTypeConverter : System.ComponentModel.ExpandableObjectConverter
		{
			// Return true for instance descriptor so the editor doesn't
			// call GetProperties unnecessarily.
			//
			/// <summary>
			/// Indicates whether the converter can convert to the specified type.
			/// </summary>
			public override bool CanConvertTo( ITypeDescriptorContext context, System.Type destinationType )
			{
				// Reporting InstanceDescriptor support lets the designer emit constructor code for
				// the override.
				if ( destinationType == typeof( System.ComponentModel.Design.Serialization.InstanceDescriptor ) )
					return true;

				return base.CanConvertTo( context, destinationType );
			}

			/// <summary>
			/// Overridden to convert the Override into an InstanceDescriptor for serialization when necessary.
			/// </summary>
			/// <param name="context">A formatter context object (currently not supported, and can pass null to this value)</param>
			/// <param name="culture">CultureInfo used to convert the value into a string and localize it (currently not supported, and can pass null to this value)</param>
			/// <param name="value">The value to convert to a string</param>
			/// <param name="destinationType">The type to convert to; if it is null, an ArgumentNullException is thrown</param>
			/// <returns>Returns an InstanceDescriptor object.</returns>
			public override object ConvertTo(System.ComponentModel.ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, System.Type destinationType) 
			{
				if (destinationType == null) 
				{
					throw new ArgumentNullException( SR.GetString("LE_ArgumentNullException_12"));
				}
				if (destinationType == typeof(System.ComponentModel.Design.Serialization.InstanceDescriptor) && value is Override)
				{
					// Get a constructor that takes no parameters then create an instance descriptor from it.

					ConstructorInfo ctor = value.GetType().GetConstructor(new Type[]{});

					// A derived type without a public parameterless constructor falls back to the
					// base conversion.
					if (ctor != null)
					{	
						return new InstanceDescriptor(ctor, new object[]{}, false);
					}
				}
				return base.ConvertTo(context, culture, value, destinationType);
			}
		}	
		#region Static methods and fields

		#region Static Constructor

		/// <summary>
		/// AppearancePropIds maps each appearance slot to the property id used in its change
		/// notifications. Slot i must correspond to OverrideAppearanceIndex value i.
		/// </summary>
		static Override( )
		{
			Override.AppearancePropIds = new PropertyIds[ Override.LastOverrideAppearanceIndex + 1 ];
			Override.AppearancePropIds[ (int)OverrideAppearanceIndex.ActiveNode ] = PropertyIds.ActiveNodeAppearance;
			Override.AppearancePropIds[ (int)OverrideAppearanceIndex.ExpandedNode ] = PropertyIds.ExpandedNodeAppearance;
			Override.AppearancePropIds[ (int)OverrideAppearanceIndex.HotTrackingNode ] = PropertyIds.HotTrackingNodeAppearance;
			Override.AppearancePropIds[ (int)OverrideAppearanceIndex.Node ] = PropertyIds.NodeAppearance;
			Override.AppearancePropIds[ (int)OverrideAppearanceIndex.SelectedNode ] = PropertyIds.SelectedNodeAppearance;
			Override.AppearancePropIds[ (int)OverrideAppearanceIndex.LabelEdit ] = PropertyIds.LabelEditAppearance;
		}

		#endregion // Static Constructor

		#endregion Static methods and fields
	}
}
