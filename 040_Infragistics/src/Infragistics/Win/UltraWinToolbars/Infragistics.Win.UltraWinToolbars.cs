/*
 * Declares the shared vocabulary of the toolbars component: event-handler delegates in the
 * (sender, e) shape, enums for docking, menus, ribbon, navigation and property identification, and
 * interfaces that let tools, key tips, tool collections and designers talk to their owners without
 * concrete types. Public members carry ComVisible(true) so COM clients can see them, while
 * internal ones stay inside the assembly. Nothing here holds state or runs logic; behaviour lives
 * in implementers and in code that switches on these values. Several enums are bit flags, and a
 * few use explicit, non-sequential numbers, so their values must not be assumed contiguous or
 * unique.
 */
using System;
using System.ComponentModel.Design;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win;

namespace Infragistics.Win.UltraWinToolbars
{
	/// <summary>
	/// Which part of a tool is being edited. None is zero, so a default-initialized field reads as
	/// no edit in progress.
	/// </summary>
	internal enum ActiveEditType
	{
		None = 0,
		Category = 1,
		Caption = 2,
		Key = 3,
		Shortcut = 4,
	}

	/// <summary>
	/// Each event delegate below uses the (object sender, XxxEventArgs e) shape with its own args
	/// type, so handlers receive typed data. ComVisible(true) exposes the delegate type to COM.
	/// </summary>
	[global::System.Runtime.InteropServices.ComVisible(true)]
	public delegate void AfterMiniToolbarHiddenEventHandler(object sender, AfterMiniToolbarHiddenEventArgs e);

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public delegate void AfterMiniToolbarShownEventHandler(object sender, AfterMiniToolbarShownEventArgs e);

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public delegate void AfterNavigationEventHandler(object sender, AfterNavigationEventArgs e);

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public delegate void AfterRibbonCustomizationDialogClosedEventHandler(object sender, AfterRibbonCustomizationDialogClosedEventArgs e);

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public delegate void AfterToolDragEventHandler(object sender, AfterToolDragEventArgs e);

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public delegate void AfterToolEnterEditModeEventHandler(object sender, AfterToolEnterEditModeEventArgs e);

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public delegate void AfterToolExitEditModeEventHandler(object sender, AfterToolExitEditModeEventArgs e);

	/// <summary>
	/// Returned by IToolsCollectionOwner.AllowDuplicateKeysInCollection to tell a tools collection
	/// whether repeated keys are accepted. AllowMergePlaceholderDuplicates is a middle setting
	/// between Always and Never.
	/// </summary>
	internal enum AllowDuplicates
	{
		Always = 0,
		AllowMergePlaceholderDuplicates = 1,
		Never = 2,
	}

	/// <summary>
	/// Default is zero, so an unset value is Default rather than either named Office style.
	/// </summary>
	[global::System.Runtime.InteropServices.ComVisible(true)]
	public enum ApplicationMenu2010DisplayStyle
	{
		Default = 0,
		Office2010 = 1,
		Office2013 = 2,
	}

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public delegate void BeforeApplicationMenu2010ClosedEventHandler(object sender, BeforeApplicationMenu2010ClosedEventArgs e);

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public delegate void BeforeApplicationMenu2010DisplayedEventHandler(object sender, BeforeApplicationMenu2010DisplayedEventArgs e);

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public delegate void BeforeDisplayCustomizeDialogEventHandler(object sender, BeforeDisplayCustomizeDialogEventArgs e);

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public delegate void BeforeMiniToolbarShownEventHandler(object sender, BeforeMiniToolbarShownEventArgs e);

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public delegate void BeforeNavigationEventHandler(object sender, BeforeNavigationEventArgs e);

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public delegate void BeforeRibbonCustomizationDialogDisplayedEventHandler(object sender, BeforeRibbonCustomizationDialogDisplayedEventArgs e);

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public delegate void BeforeRibbonGroupDropDownEventHandler(object sender, BeforeRibbonGroupDropDownEventArgs e);

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public delegate void BeforeRibbonTabDropDownEventHandler(object sender, BeforeRibbonTabDropDownEventArgs e);

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public delegate void BeforeRibbonTabSelectedEventHandler(object sender, BeforeRibbonTabSelectedEventArgs e);

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public delegate void BeforeShortcutKeyProcessedEventHandler(object sender, BeforeShortcutKeyProcessedEventArgs e);

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public delegate void BeforeTaskPaneToolSelectedEventHandler(object sender, BeforeTaskPaneToolSelectedEventArgs e);

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public delegate void BeforeToolDropdownEventHandler(object sender, BeforeToolDropdownEventArgs e);

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public delegate void BeforeToolEnterEditModeEventHandler(object sender, BeforeToolEnterEditModeEventArgs e);

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public delegate void BeforeToolExitEditModeEventHandler(object sender, BeforeToolExitEditModeEventArgs e);

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public delegate void BeforeToolbarListDropdownEventHandler(object sender, BeforeToolbarListDropdownEventArgs e);

	/// <summary>
	/// These handler types are named after the kind of object involved (ribbon group, ribbon tab,
	/// tool, toolbar) rather than an action. Each one pairs with its own Cancelable...EventArgs
	/// type.
	/// </summary>
	[global::System.Runtime.InteropServices.ComVisible(true)]
	public delegate void CancelableRibbonGroupEventHandler(object sender, CancelableRibbonGroupEventArgs e);

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public delegate void CancelableRibbonTabEventHandler(object sender, CancelableRibbonTabEventArgs e);

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public delegate void CancelableToolEventHandler(object sender, CancelableToolEventArgs e);

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public delegate void CancelableToolbarEventHandler(object sender, CancelableToolbarEventArgs e);

	/// <summary>
	/// UserDefined is zero and so is the default. UnassignedCommands and AllCommands are the two
	/// other, non-zero kinds of category.
	/// </summary>
	internal enum CategoryType
	{
		UserDefined = 0,
		UnassignedCommands = 1,
		AllCommands = 2,
	}

	/// <summary>
	/// Four dock edges plus Floating, which is not an edge. Top is zero, so an uninitialized
	/// DockedPosition reads as Top.
	/// </summary>
	[global::System.Runtime.InteropServices.ComVisible(true)]
	public enum DockedPosition
	{
		Top = 0,
		Bottom = 1,
		Left = 2,
		Right = 3,
		Floating = 4,
	}

	internal enum DragItemType
	{
		TearawayToolbar = 0,
		Tool = 1,
		Toolbar = 2,
	}

	/// <summary>
	/// Default (0) is distinct from None (1). A zero value therefore means the default arrow style,
	/// not "no arrow".
	/// </summary>
	[global::System.Runtime.InteropServices.ComVisible(true)]
	public enum DropDownArrowStyle
	{
		Default = 0,
		None = 1,
		Standard = 2,
		Segmented = 3,
		SegmentedStateButton = 4,
	}

	internal enum DropDownLocation
	{
		Above = 0,
		Below = 1,
		Left = 2,
		Right = 3,
	}

	/// <summary>
	/// Unspecified is zero. The other three members name the input that started edit mode: the
	/// keyboard, a click on the editor, or a click on the label.
	/// </summary>
	internal enum EnterEditModeSource
	{
		Unspecified = 0,
		Keyboard = 1,
		ClickOnEditor = 2,
		ClickOnLabel = 3,
	}

	/// <summary>
	/// This is not a flags enum. AllEvents is its own zero member, not the OR of BeforeEvents (1)
	/// and AfterEvents (2); that OR would be 3 and matches no member.
	/// </summary>
	[global::System.Runtime.InteropServices.ComVisible(true)]
	public enum EventGroups
	{
		AllEvents = 0,
		BeforeEvents = 1,
		AfterEvents = 2,
	}

	internal enum FileMenuButtonStyle
	{
		None = 0,
		Orb = 1,
		TabShaped = 2,
	}

	/// <summary>
	/// None is zero, so an unset value means no file menu. ApplicationMenu2010 is a separate value,
	/// not a modifier of ApplicationMenu.
	/// </summary>
	[global::System.Runtime.InteropServices.ComVisible(true)]
	public enum FileMenuStyle
	{
		None = 0,
		ApplicationMenu = 1,
		ApplicationMenu2010 = 2,
	}

	/// <summary>
	/// Flags with one bit per caption button and no zero member. A value of 0 means no buttons, and
	/// Close | Minimize | Maximize is 1 + 2 + 4 = 7. Test membership with a bitwise AND, since any
	/// combination is a valid value.
	/// </summary>
	[System.Flags]
	internal enum FormCaptionButtons
	{
		Close = 1,
		Minimize = 2,
		Maximize = 4,
		Restore = 8,
		ContextHelp = 16,
		RibbonDisplayOptions = 32,
	}

	/// <summary>
	/// Used by IToolbarsManager.FormDisplayStyle and GetFormDisplayStyle. Default is zero and
	/// stands apart from the four explicit styles.
	/// </summary>
	[global::System.Runtime.InteropServices.ComVisible(true)]
	public enum FormDisplayStyle
	{
		Default = 0,
		RoundedSizable = 1,
		RoundedFixed = 2,
		Standard = 3,
		StandardWithRibbon = 4,
	}

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public enum GalleryArea
	{
		DropDown = 0,
		Preview = 1,
	}

	/// <summary>
	/// Internal ids for two preview values, the available height and the current row. They are
	/// numbered separately from PropertyIds.
	/// </summary>
	internal enum GalleryPreviewInfoPropertyIds
	{
		AvailableHeight = 0,
		CurrentRow = 1,
	}

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public delegate void GalleryToolFilterChangeEventHandler(object sender, GalleryToolFilterChangeEventArgs e);

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public delegate void GalleryToolItemEventHandler(object sender, GalleryToolItemEventArgs e);

	/// <summary>
	/// Default (0), None (1) and NoGlyph (5) are three different settings. A zero field falls back
	/// to whatever Default resolves to, not to the absence of a handle.
	/// </summary>
	[global::System.Runtime.InteropServices.ComVisible(true)]
	public enum GrabHandleStyle
	{
		Default = 0,
		None = 1,
		OfficeXP = 2,
		Office2000 = 3,
		Office2003 = 4,
		NoGlyph = 5,
		Office2013 = 6,
	}

	/// <summary>
	/// Extra shared properties for a tool that hosts a Windows Forms control. Control is settable,
	/// and SyncControlWithName takes a flag saying whether the control's name may be updated.
	/// </summary>
	internal interface IControlContainerExtraSharedProps
	{
		System.Windows.Forms.Control Control {
			get;
			set;
		}

		bool SyncControlWithName(bool allowUpdateControlName);

	}

	/// <summary>
	/// A container hands out its key-tip providers as an array and can be deactivated.
	/// IKeyTipProvider.GetContainer returns this type, so providers and containers can be navigated
	/// in both directions.
	/// </summary>
	internal interface IKeyTipContainer
	{
		void Deactivate();

		IKeyTipProvider[] GetKeyTipProviders();

		bool ReuseParentKeyTips {
			get;
		}
	}

	/// <summary>
	/// Result type of IKeyTipProviderWithDelay.ActivateWithPotentialDelay. It widens the plain bool
	/// of Activate with a third outcome, Delay.
	/// </summary>
	internal enum KeyTipActivationResult
	{
		Succeeded = 0,
		Failed = 1,
		Delay = 2,
	}

	/// <summary>
	/// One item that can show a key tip. Caption, KeyTipValue, Mnemonic, Location and Alignment
	/// describe it; IsEnabled and IsVisible gate it; OwningControl and GetContainer tie it to its
	/// host; Activate runs it and reports success as a bool.
	/// </summary>
	internal interface IKeyTipProvider
	{
		bool Activate();

		/// <summary>
		/// This overloads object.Equals with a typed parameter. A call whose argument has static
		/// type IKeyTipProvider binds here, while object-typed calls still reach object.Equals, so
		/// the two can differ unless implementers make them agree.
		/// </summary>
		bool Equals(IKeyTipProvider provider);

		IKeyTipContainer GetContainer();

		ContentAlignment Alignment {
			get;
		}

		/// <summary>
		/// AutoGeneratePrefix is exposed next to KeyTipValue and Caption. It lets a provider supply
		/// a prefix string for key tips that are built for it.
		/// </summary>
		string AutoGeneratePrefix {
			get;
		}

		string Caption {
			get;
		}

		bool DeactivateParentContainersOnActivate {
			get;
		}

		bool IsEnabled {
			get;
		}

		bool IsVisible {
			get;
		}

		string KeyTipValue {
			get;
		}

		Point Location {
			get;
		}

		char Mnemonic {
			get;
		}

		Control OwningControl {
			get;
		}
	}

	/// <summary>
	/// Adds a delayed path to activation. ActivateWithPotentialDelay may answer Delay instead of
	/// Succeeded or Failed, and ActivationDelayComplete is a plain EventHandler event on the same
	/// provider that a caller can subscribe to.
	/// </summary>
	internal interface IKeyTipProviderWithDelay : IKeyTipProvider
	{
		KeyTipActivationResult ActivateWithPotentialDelay();

		event EventHandler ActivationDelayComplete;
	}

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public interface IPopupElement
	{
		void ShowDropdown(bool delay);
	}

	/// <summary>
	/// Exposes a read-only IsActive state and two bool-returning steps, Activate and
	/// ProcessMnemonic, for objects that take part in mnemonic handling.
	/// </summary>
	internal interface IProcessMnemonic
	{
		bool IsActive {
			get;
		}

		bool Activate();

		bool ProcessMnemonic();
	}

	/// <summary>
	/// Describes where a tool instance lives. The paired booleans and typed accessors cover an
	/// UltraToolbar owner and a PopupMenuTool owner, Owner gives the owner untyped, and UIElement
	/// gives the element on screen.
	/// </summary>
	[global::System.Runtime.InteropServices.ComVisible(true)]
	public interface IProvideToolCustomizeInfo
	{
		bool OwnerIsToolbar {
			get;
		}

		bool OwnerIsMenu {
			get;
		}

		UltraToolbar OwningToolbar {
			get;
		}

		PopupMenuTool OwningMenu {
			get;
		}

		UIElement UIElement {
			get;
		}

		object Owner {
			get;
		}

	}

	/// <summary>
	/// Resize permission is reported separately for each axis, so an element can allow a change of
	/// width but not of height, or the reverse.
	/// </summary>
	[global::System.Runtime.InteropServices.ComVisible(true)]
	public interface IProvideToolElementResizeInfo
	{
		bool CanResizeHeight {
			get;
		}

		bool CanResizeWidth {
			get;
		}

	}

	/// <summary>
	/// The two Resolved flags report whether ribbon and Quick Access Toolbar customization are
	/// permitted. ShowCustomizationDialog receives the manager and a RibbonCustomizationType and
	/// returns the dialog's DialogResult.
	/// </summary>
	[global::System.Runtime.InteropServices.ComVisible(true)]
	public interface IRibbonCustomizationProvider
	{
		bool AllowRibbonCustomizationResolved {
			get;
		}

		bool AllowQATCustomizationResolved {
			get;
		}

		DialogResult ShowCustomizationDialog(UltraToolbarsManager manager, RibbonCustomizationType customizationType);

	}

	/// <summary>
	/// A factory that builds a ToolBase from a Guid identifier plus a key string, so tools can be
	/// created by id.
	/// </summary>
	[global::System.Runtime.InteropServices.ComVisible(true)]
	public interface IToolProvider
	{
		ToolBase CreateToolInstance(Guid toolID, string key);
	}

	/// <summary>
	/// Lets form-level code read the manager's display style, activation state, border style,
	/// rounded border width and docking container without depending on UltraToolbarsManager. It
	/// also offers change events for display style, activation and border style, plus Disposed.
	/// </summary>
	[global::System.Runtime.InteropServices.ComVisible(true)]
	public interface IToolbarsManager
	{
		FormDisplayStyle FormDisplayStyle {
			get;
		}

		bool IsFormActive {
			get;
		}

		/// <summary>
		/// Returns a display style for a given form, whereas the FormDisplayStyle property above
		/// takes no form.
		/// </summary>
		FormDisplayStyle GetFormDisplayStyle(Form mdiCildForm);

		/// <summary>
		/// Both arguments are passed by ref, so the implementation can fill the caller's appearance
		/// data and change its requested-property flags in place.
		/// </summary>
		void ResolveFormBorderAppearance(ref AppearanceData appearance, ref AppearancePropFlags requestedProps);

		event EventHandler Disposed;

		event EventHandler FormDisplayStyleChanged;

		event EventHandler FormActivationChanged;

		ToolbarFormBorderStyle ToolbarFormBorderStyle {
			get;
		}

		event EventHandler ToolbarFormBorderStyleChanged;

		int RoundedFormBorderWidth {
			get;
		}

		Control DockWithinContainer {
			get;
		}

		/// <summary>
		/// The Message is passed by ref, so the implementation may alter the caller's message. The
		/// bool result is the implementation's verdict on it.
		/// </summary>
		bool ProcessPreFilterMessage(ref Message msg);

	}

	/// <summary>
	/// Implemented by whatever owns a tools collection. Every member receives the collection
	/// itself, so one owner that holds several collections can answer differently for each on
	/// read-only state, duplicate keys, empty keys and cloning on add.
	/// </summary>
	internal interface IToolsCollectionOwner
	{
		UltraToolbarsManager ToolbarsManager {
			get;
		}

		object Object {
			get;
		}

		bool CollectionIsReadOnly(ToolsCollectionBase toolsCollection);

		AllowDuplicates AllowDuplicateKeysInCollection(ToolsCollectionBase toolsCollection);

		bool AllowEmptyKeysInCollection(ToolsCollectionBase toolsCollection);

		bool CloneToolsWhenAddedToCollection(ToolsCollectionBase toolsCollection);

		/// <summary>
		/// Notification hooks for a tool being added, about to be removed and removed. CanAddTool
		/// is a separate bool check on a single tool.
		/// </summary>
		void OnToolAddedToCollection(ToolBase tool, ToolsCollectionBase toolsCollection);

		void OnBeforeToolRemovedFromCollection(ToolBase tool, ToolsCollectionBase toolsCollection);

		void OnToolRemovedFromCollection(ToolBase tool, ToolsCollectionBase toolsCollection);

		bool CanAddTool(ToolBase tool, ToolsCollectionBase toolsCollection);
	}

	/// <summary>
	/// The manager's designer contract. ShowDialogInternal takes an explicit IWin32Window owner for
	/// the dialog, and IsInheritedReadOnly is a read-only state the designer reports.
	/// </summary>
	internal interface IUltraToolbarsManagerDesigner : IDesigner, IDisposable
	{
		bool IsInheritedReadOnly {
			get;
		}

		DialogResult ShowDialogInternal(Form form, IWin32Window owner);

		void ShowNewToolbarDialog();

		void VerifyDesignModeState();
	}

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public enum ItemStyle
	{
		Button = 0,
		StateButton = 1,
	}

	/// <summary>
	/// Default is zero and is a separate choice from Standard, so an unset value is not the same as
	/// Standard.
	/// </summary>
	[global::System.Runtime.InteropServices.ComVisible(true)]
	public enum LabelMenuDisplayStyle
	{
		Default = 0,
		Standard = 1,
		Header = 2,
	}

	/// <summary>
	/// Flags where ReplacedByMdiMerge is 3 and so includes HiddenByMdiMerge's bit 1. The test
	/// (state &amp; HiddenByMdiMerge) != 0 is true for a replaced tool as well, while detecting
	/// replacement needs (state &amp; ReplacedByMdiMerge) == ReplacedByMdiMerge, because bit 2 has
	/// no name of its own. The remaining states use bits 4, 8 and 16.
	/// </summary>
	[System.Flags]
	internal enum MdiMergeState
	{
		None = 0,
		HiddenByMdiMerge = 1,
		ReplacedByMdiMerge = 3,
		CreatedInstanceToHostChildTool = 4,
		ExistingParentReplacedByMdiChildMenu = 8,
		CreatedInstanceAndRootToHostChildMenu = 16,
	}

	/// <summary>
	/// DisplayOnMenuAndDialog (3) equals DisplayOnMenu | DisplayOnDialog even though the enum has
	/// no Flags attribute. Bit tests against 1 or 2 therefore succeed for it as well as for the
	/// single values.
	/// </summary>
	[global::System.Runtime.InteropServices.ComVisible(true)]
	public enum MdiWindowListCommandDisplayStyle
	{
		Hide = 0,
		DisplayOnMenu = 1,
		DisplayOnDialog = 2,
		DisplayOnMenuAndDialog = 3,
	}

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public enum MenuAnimationStyle
	{
		None = 0,
		Random = 1,
		Unfold = 2,
		Slide = 3,
		Fade = 4,
	}

	/// <summary>
	/// Default is zero and is distinct from the four explicit merge actions Add, MergeItems, Remove
	/// and Replace.
	/// </summary>
	[global::System.Runtime.InteropServices.ComVisible(true)]
	public enum MenuMergeType
	{
		Default = 0,
		Add = 1,
		MergeItems = 2,
		Remove = 3,
		Replace = 4,
	}

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public enum MiniToolbarAutoShow
	{
		Never = 0,
		OnContextMenuClick = 1,
	}

	/// <summary>
	/// Eight contiguous values, 0 to 7, one for each keyboard navigation step.
	/// </summary>
	internal enum NavigationAction
	{
		Up = 0,
		Down = 1,
		Left = 2,
		Right = 3,
		PageDown = 4,
		PageUp = 5,
		Home = 6,
		End = 7,
	}

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public enum NavigationButtonStyle
	{
		Default = 0,
		None = 1,
		Linear = 2,
		History = 3,
	}

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public enum NavigationSource
	{
		Manual = 0,
		BackButton = 1,
		ForwardButton = 2,
		DropDownList = 3,
	}

	/// <summary>
	/// The public button types and the internal menu item types below do not share numbering.
	/// Forward is 1 here but 2 in NavigationToolbarMenuItemType, so a cast between the two enums
	/// gives the wrong member.
	/// </summary>
	[global::System.Runtime.InteropServices.ComVisible(true)]
	public enum NavigationToolbarButtonType
	{
		Back = 0,
		Forward = 1,
		RecentHistory = 2,
	}

	internal enum NavigationToolbarMenuItemType
	{
		Back = 0,
		Current = 1,
		Forward = 2,
	}

	/// <summary>
	/// Flags with Normal as zero. HasFlag(Normal) is therefore true for every value, and "normal"
	/// must be checked as value == Normal. Combinations add up, for example Active | Selected = 3.
	/// </summary>
	[System.Flags]
	internal enum PopupItemInfo
	{
		Normal = 0,
		Active = 1,
		Selected = 2,
		LabelHeader = 4,
		NavigationMenuItem = 8,
		NavigationMenuItemBack = 16,
		NavigationMenuItemForward = 32,
	}

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public enum PopupStyle
	{
		Default = 0,
		Menu = 1,
		Toolbar = 2,
	}

	/// <summary>
	/// Default is -1, not zero. default(ProgressBarToolStyle) is therefore System (0), and a field
	/// must be set to Default explicitly to mean "use the default style".
	/// </summary>
	[global::System.Runtime.InteropServices.ComVisible(true)]
	public enum ProgressBarToolStyle
	{
		Default = -1,
		System = 0,
		Continuous = 1,
		Segmented = 2,
		SegmentedPartial = 3,
	}

	/// <summary>
	/// Explicit public ids rather than a sequence. Some numbers are skipped, such as 30, 32, 55 and
	/// 72, so loops that step through the numbers hit values with no member, and a new member needs
	/// a number checked against the whole list.
	/// </summary>
	[global::System.Runtime.InteropServices.ComVisible(true)]
	public enum PropertyIds
	{
		Appearance = 1,
		Key = 2,
		Tools = 3,
		Toolbar = 4,
		Toolbars = 5,
		Category = 6,
		CustomizerDescription = 7,
		DisplayStyle = 8,
		Enabled = 9,
		HotTrackAppearance = 10,
		PressedAppearanceOnMenu = 11,
		MinWidth = 12,
		Width = 13,
		Shortcut = 14,
		Spring = 15,
		Text = 16,
		ToolTipText = 17,
		Visible = 18,
		IsFirstInGroup = 19,
		MergeOrder = 20,
		MergeType = 21,
		RecentlyUsed = 22,
		AllowTearaway = 23,
		BorderStyle = 24,
		PopupAppearance = 25,
		DockedColumn = 26,
		DockedRow = 27,
		FloatingLocation = 28,
		FloatingSize = 29,
		IsMainMenuBar = 31,
		DockedPosition = 33,
		ShowInToolbarList = 34,
		AllowCustomize = 35,
		AllowDockTop = 36,
		AllowDockBottom = 37,
		AllowDockLeft = 38,
		AllowDockRight = 39,
		AllowFloating = 40,
		AllowHiding = 41,
		BorderStyleDocked = 42,
		DockedAppearance = 43,
		GrabHandleStyle = 44,
		PaddingTop = 45,
		PaddingBottom = 46,
		PaddingLeft = 47,
		PaddingRight = 48,
		CaptionPlacement = 49,
		ToolAppearance = 50,
		ToolSpacing = 51,
		EditAppearance = 52,
		FillEntireRow = 53,
		FloatingAppearance = 54,
		OptionSets = 56,
		AllowAllUp = 57,
		Checked = 58,
		OptionSet = 59,
		IsSideStripVisible = 60,
		SideStripText = 61,
		SideStripWidth = 62,
		SelectedToolAppearance = 63,
		SideStripAppearance = 64,
		Value = 65,
		ListToolItems = 66,
		DockWithinContainer = 67,
		MaxWidth = 68,
		MaxItemsToDisplay = 69,
		MoreItemsText = 70,
		Control = 71,
		Locked = 73,
		MaxLength = 74,
		PasswordChar = 75,
		SelectionLength = 76,
		SelectionStart = 77,
		SelectedText = 78,
		DropDownStyle = 79,
		SelectedIndex = 80,
		SelectedItem = 81,
		ValueList = 82,
		MruItems = 83,
		Style = 84,
		Tool = 85,
		FloatingToolbarFadeDelay = 86,
		ImageListSmall = 87,
		ImageListLarge = 88,
		ImageSizeLarge = 89,
		ImageSizeSmall = 90,
		LockToolbars = 91,
		MenuAnimationStyle = 92,
		ShowFullMenusDelay = 93,
		ShowMenuShadows = 94,
		ShowQuickCustomizeButton = 95,
		ShowShortcutsInToolTips = 96,
		ShowToolTips = 97,
		UseLargeImagesOnMenu = 98,
		UseLargeImagesOnToolbar = 99,
		ToolDisplayStyle = 100,
		ImageTransparentColor = 101,
		InstanceProps = 102,
		SharedProps = 103,
		Priority = 104,
		ToolbarSettings = 105,
		VerticalDisplayStyle = 106,
		AlwaysShowFullMenus = 107,
		/// <summary>
		/// This member shares 107 with AlwaysShowFullMenus. The two compare equal, and converting
		/// 107 back to a name yields just one of them.
		/// </summary>
		AlwaysShowMenusExpanded = 107,
		MenuItems = 108,
		ShowFontNamesInFont = 109,
		PopupStyle = 110,
		DropDownArrowStyle = 111,
		MenuDisplayStyle = 112,
		SelectedColor = 113,
		ReplaceableColor = 114,
		HotTrackAppearanceOnMenu = 115,
		HotTrackAppearanceOnToolbar = 116,
		MenuSettings = 117,
		AppearanceOnMenu = 118,
		AppearanceOnToolbar = 119,
		PressedAppearanceOnToolbar = 120,
		PressedAppearance = 121,
		AllowMultipleInstances = 122,
		CustomizerCaption = 123,
		CanSetWidth = 124,
		Caption = 125,
		Appearances = 126,
		DisplayArrangeIconsCommand = 127,
		DisplayCascadeCommand = 128,
		DisplayCloseWindowsCommand = 129,
		DisplayTileHorizontalCommand = 130,
		DisplayTileVerticalCommand = 131,
		DisplayMinimizeCommand = 132,
		MergedTools = 133,
		ListToolItem = 134,
		MdiMergeable = 135,
		AppearancesSmall = 136,
		AppearancesLarge = 137,
		DisplayCheckmark = 138,
		ShowInCustomizer = 139,
		AutoComplete = 140,
		CharacterCasing = 141,
		IconAreaAppearance = 142,
		IconAreaExpandedAppearance = 143,
		SideStripImagePadding = 144,
		DockAreaAppearance = 145,
		DockAreaVerticalAppearance = 146,
		RightAlignedMenus = 147,
		AccessibleName = 148,
		/// <summary>
		/// AccessibleDescription and AccessibleRole take 330 and 331, out of order with their
		/// neighbours. IsGlassSupported (329) and MaximumNavigationItems (332) later leave those
		/// numbers unused in that region.
		/// </summary>
		AccessibleDescription = 330,
		AccessibleRole = 331,
		ShowTransparentColor = 149,
		ShowAutomaticColor = 150,
		RuntimeCustomizationOptions = 151,
		AllowResize = 152,
		DockedContentExtent = 153,
		DockedContentExtentMin = 154,
		DockedContentExtentMax = 155,
		FloatingContentSizeMax = 156,
		FloatingContentSizeMin = 157,
		FloatingContentSize = 158,
		ShowHomeButton = 159,
		NavigationButtonStyle = 160,
		HeaderCaption = 161,
		ActiveCaptionAppearance = 162,
		ScrollButtonAppearance = 163,
		HotTrackScrollButtonAppearance = 164,
		NavigationButtonAreaAppearance = 165,
		HomeTaskPaneTool = 166,
		SelectedTaskPaneTool = 167,
		ResizeMode = 168,
		ToolResizeMode = 169,
		AllowNavigationViaMenu = 170,
		AutoActivateControl = 171,
		IsStockToolbar = 172,
		UseLargeImages = 173,
		StatusText = 174,
		ToolOrientation = 175,
		MaskInput = 176,
		MaskClipMode = 177,
		MaskDisplayMode = 178,
		PromptChar = 179,
		SpinButtonDisplayStyle = 180,
		Minimum = 181,
		Maximum = 182,
		ProgressFillAppearance = 183,
		ProgressFormat = 184,
		ProgressText = 185,
		ProgressBorderStyle = 186,
		ProgressAppearance = 187,
		HorizontalToolbarGrabHandleWidth = 188,
		VerticalToolbarGrabHandleHeight = 189,
		HorizontalToolbarGrabHandleAppearance = 190,
		VerticalToolbarGrabHandleAppearance = 191,
		HotTrackSelectedAppearance = 193,
		SelectedAppearance = 194,
		ShowHeader = 196,
		HeaderAppearance = 197,
		ItemAreaAppearance = 198,
		ColumnSpan = 199,
		Description = 200,
		ToolTipTextFormatted = 201,
		ToolTipTitle = 202,
		GalleryToolItem = 204,
		Items = 205,
		Filters = 206,
		Groups = 207,
		IsMinimized = 208,
		RibbonTab = 209,
		ContextualTabGroup = 210,
		RibbonGroup = 211,
		DialogBoxLauncherKey = 212,
		CanCollapse = 213,
		CaptionAppearance = 214,
		CollapsedAppearance = 215,
		HotTrackCollapsedAppearance = 216,
		HotTrackGroupAppearance = 217,
		HotTrackCaptionAppearance = 218,
		PressedCollapsedAppearance = 219,
		ClientAreaAppearance = 220,
		HotTrackSelectedTabItemAppearance = 221,
		HotTrackTabItemAppearance = 222,
		SelectedTabItemAppearance = 223,
		TabItemAppearance = 224,
		Tabs = 225,
		ApplicationMenu = 226,
		QuickAccessToolbar = 227,
		TabSettings = 228,
		GroupSettings = 229,
		ContextualTabGroups = 230,
		Ribbon = 231,
		Settings = 232,
		SelectedTab = 233,
		RibbonAreaAppearance = 234,
		TabAreaAppearance = 235,
		CaptionAreaAppearance = 236,
		ToolTipDisplayStyle = 237,
		MinimumSizeOnRibbon = 238,
		PreferredSizeOnRibbon = 239,
		AllowResizeDropDown = 240,
		ItemPadding = 241,
		ItemSizeInDropDown = 242,
		GroupFilters = 243,
		GroupItemAreaPadding = 244,
		MaxDropDownColumns = 246,
		MinDropDownColumns = 247,
		PreferredDropDownColumns = 248,
		SelectedGroupFilter = 249,
		LayoutDirection = 250,
		AppearanceOnRibbonGroup = 251,
		HotTrackAppearanceOnRibbonGroup = 252,
		PressedAppearanceOnRibbonGroup = 253,
		ShowFilterBar = 254,
		FilterBarAppearance = 255,
		HotTrackFilterBarAppearance = 256,
		ItemSettings = 257,
		SelectionDisplayStyle = 259,
		ItemStyle = 260,
		ToolAreaLeft = 261,
		ToolAreaRight = 262,
		ActivationActionDelay = 264,
		ActivationInitialActionDelay = 265,
		Title = 266,
		ImageAreaSize = 267,
		ImagePadding = 268,
		ImageHighlightAppearance = 269,
		MaxPreviewColumns = 270,
		MinPreviewColumns = 271,
		GroupBorderStyle = 275,
		FormDisplayStyle = 276,
		ShowPreviewInRibbon = 277,
		HotTrackPreviewItemAreaAppearance = 278,
		PreviewItemAreaAppearance = 279,
		ShowItemText = 280,
		ButtonGroup = 281,
		CaptionInactive = 282,
		Location = 283,
		ApplicationMenuButtonImage = 284,
		CaptionAreaActiveAppearance = 285,
		TopAreaAppearance = 286,
		BottomAreaAppearance = 287,
		LabelDisplayStyle = 288,
		ShowIconArea = 289,
		FooterToolbar = 290,
		UseLargeImagesInItems = 291,
		DescriptionOnMenu = 292,
		Mnemonic = 293,
		TextPlacement = 294,
		AutoCollapseThresholdHorizontal = 295,
		AutoCollapseThresholdVertical = 296,
		ActiveTabItemAppearance = 297,
		PreferredToolSize = 298,
		TransitionAreas = 299,
		ItemSizeInPreview = 300,
		ContextMenuTools = 301,
		KeyTip = 302,
		KeyTipForSegmentedButton = 303,
		AutoGenerateKeyTips = 304,
		LayoutAlignment = 305,
		Office2007UICompatibility = 306,
		StateButtonToolbarDisplayStyle = 307,
		MiniToolbar = 308,
		ToolRowCount = 309,
		AutoShow = 310,
		ReservedKeyTipToolTipText = 311,
		ReservedKeyTipToolTipTitle = 312,
		ReserveMenuBarKeyTips = 313,
		TabItemToolbar = 314,
		NavigationToolbar = 315,
		NavigationToolbarBackButtonAppearance = 316,
		NavigationToolbarBackButtonHotTrackedAppearance = 317,
		NavigationToolbarBackButtonPressedAppearance = 318,
		NavigationToolbarForwardButtonAppearance = 319,
		NavigationToolbarForwardButtonHotTrackedAppearance = 320,
		NavigationToolbarForwardButtonPressedApperance = 321,
		NavigationToolbarButtonAreaAppearance = 322,
		NavigationToolbarRecentHistoryButtonAppearance = 323,
		NavigationToolbarRecentHistoryButtonHotTrackedAppearance = 324,
		NavigationToolbarRecentHistoryButtonPressedAppearance = 325,
		NavigationToolbarRecentHistoryButtonOffset = 326,
		NavigationToolbarSettings = 327,
		NavigationToolbarMenuSettings = 328,
		IsGlassSupported = 329,
		MaximumNavigationItems = 332,
		ApplicationMenu2010 = 333,
		NavigationMenu = 334,
		ContentAreaAppearance = 335,
		ApplicationMenu2010HeaderAppearance = 336,
		FileMenuButtonAppearance = 337,
		FileMenuButtonHotTrackAppearance = 338,
		FileMenuButtonActiveAppearance = 339,
		FileMenuButtonCaption = 340,
		ContentArea = 341,
		ActiveContentTool = 342,
		MinimumFormSize = 343,
		FileMenuStyle = 344,
		SpaceBetweenColumns = 345,
		DistanceFromTop = 346,
		ShowDefaultContextMenu = 347,
		DisableQAT = 348,
		ReserveImageSpace = 349,
		FileMenuButtonCaptionVisible = 350,
		RibbonCustomizationProvider = 351,
		PopularCommand = 352,
		AllowAutoHide = 353,
		DisplayMode = 354,
		TouchEnabled = 355,
		ImageListTouchSmall = 356,
		ImageListTouchLarge = 357,
		ImageSizeTouchLarge = 358,
		ImageSizeTouchSmall = 359,
		GesturesEnabled = 360,
		TaskPaneToolbarNavigationMenuSettings = 361,
		TabItemAreaDisplayStyle = 362,
		ToolSortingPrecedence = 363,
		/// <summary>
		/// 364 to 366 are the highest ids in the list.
		/// </summary>
		ApplicationMenu2010BackButtonAppearance = 364,
		ApplicationMenu2010BackButtonPressedAppearance = 365,
		ApplicationMenu2010BackButtonHotTrackAppearance = 366,
	}

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public enum QuickAccessToolbarChangeType
	{
		ToolAdded = 0,
		ToolRemoved = 1,
		Location = 2,
	}

	/// <summary>
	/// AboveRibbon is zero, so an uninitialized location reads as above the ribbon.
	/// </summary>
	[global::System.Runtime.InteropServices.ComVisible(true)]
	public enum QuickAccessToolbarLocation
	{
		AboveRibbon = 0,
		BelowRibbon = 1,
	}

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public delegate void QuickAccessToolbarModifiedEventHandler(object sender, QuickAccessToolbarModifiedEventArgs e);

	internal enum RecentHistoryImageType
	{
		Back = 0,
		Forward = 1,
		Selected = 2,
	}

	/// <summary>
	/// Places a hidden toolbar relative to another toolbar: farther outside or farther inside, or
	/// on the same row with a higher or lower column.
	/// </summary>
	internal enum RelativeHiddenToolbarLocation
	{
		HiddenToolbarIsMoreOutside = 0,
		HiddenToolbarIsOnSameRowWithHigherColumn = 1,
		HiddenToolbarIsOnSameRowWithLowerColumn = 2,
		HiddenToolbarIsMoreInside = 3,
	}

	/// <summary>
	/// Ten contiguous values, 0 to 9, naming the accessible children of the ribbon from the Quick
	/// Access Toolbar down to the lower ribbon.
	/// </summary>
	internal enum RibbonAccessibleChildItem
	{
		QAT = 0,
		QATQuickCustomizeTool = 1,
		RibbonCaption = 2,
		MinimizeButton = 3,
		MaximizeButton = 4,
		CloseButton = 5,
		RibbonTabItemArea = 6,
		TabItemToolbar = 7,
		ApplicationMenu = 8,
		LowerRibbon = 9,
	}

	/// <summary>
	/// Passed to IRibbonCustomizationProvider.ShowCustomizationDialog to pick what the dialog
	/// customizes. Default is zero and is distinct from Ribbon and QuickAccessToolbar.
	/// </summary>
	[global::System.Runtime.InteropServices.ComVisible(true)]
	public enum RibbonCustomizationType
	{
		Default = 0,
		Ribbon = 1,
		QuickAccessToolbar = 2,
	}

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public enum RibbonDisplayMode
	{
		Full = 0,
		TabsOnly = 1,
		AutoHide = 2,
	}

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public delegate void RibbonGroupEventHandler(object sender, RibbonGroupEventArgs e);

	/// <summary>
	/// Default (0) is a separate value from Near (1), so an unset alignment is not automatically
	/// Near.
	/// </summary>
	[global::System.Runtime.InteropServices.ComVisible(true)]
	public enum RibbonGroupLayoutAlignment
	{
		Default = 0,
		Near = 1,
		Center = 2,
		Far = 3,
	}

	/// <summary>
	/// Vertical is zero, so an uninitialized direction lays tools out vertically.
	/// </summary>
	[global::System.Runtime.InteropServices.ComVisible(true)]
	public enum RibbonGroupToolLayoutDirection
	{
		Vertical = 0,
		Horizontal = 1,
	}
}
