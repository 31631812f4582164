#region Using directives

using System;
using System.ComponentModel;

#endregion // Using directives

using System.Security.Permissions;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinListView
{
    /// <summary>
    /// Summary description for UltraListViewEventManager.
    /// </summary>
    [ System.Runtime.InteropServices.ComVisible(true) ]
    public class UltraListViewEventManager : EventManagerBase
    {
        #region Constants

        /// <summary>
        /// These arrays are shared by all instances and built on first access without a lock. A
        /// concurrent first access can build them twice, but both copies hold the same IDs.
        /// </summary>
        static int[] beforeEvents = null;
        static int[] afterEvents = null;

        #endregion // Constants

        #region Member Variables

        /// <summary>
        /// The control whose On* methods raise the events dispatched by FireEvent.
        /// </summary>
        private UltraListView listView;

        #endregion // Member Variables

        #region Events


		#region MouseEnterElement

		/// <summary>
		/// Occurs when the mouse pointer enters an element.
		/// </summary>
		/// <remarks>
		/// <p class="body">When this event occurs, the UltraListView identifies the element directly 
		/// below the pointer. To obtain the element, use the <b>ElementEnteredArgs.Element</b> property.</p>
		/// </remarks>
		/// <seealso cref="MouseLeaveElement"/>
		/// <seealso cref="H:Infragistics.Win.UltraWinListView.UltraListViewEventManager.AfterEvents"/>
		/// <seealso cref="Infragistics.Win.ISelectableItem.Selected"/>
		/// <seealso cref="UltraListView.SelectedItems"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.Count"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.ClearAll"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.RemoveAt"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.AddItem"/> 
		internal static readonly object EVENT_MOUSEENTERELEMENT = new object();

		#endregion // MouseEnterElement


		#region MouseLeaveElement

		/// <summary>
		/// Occurs when the mouse pointer leaves an element.
		/// </summary>
		/// <remarks>
		/// <p class="body">When this event occurs, the UltraListView identifies the element where 
		/// the pointer is located. To obtain the element, use the <b>ElementEnteredArgs.Element</b> 
		/// property.</p>
		/// </remarks>
		/// <seealso cref="MouseEnterElement"/>
		/// <seealso cref="H:Infragistics.Win.UltraWinListView.UltraListViewEventManager.AfterEvents"/>
		/// <seealso cref="Infragistics.Win.ISelectableItem.Selected"/>
		/// <seealso cref="UltraListView.SelectedItems"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.Count"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.ClearAll"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.RemoveAt"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.AddItem"/> 
		internal static readonly object EVENT_MOUSELEAVEELEMENT = new object();

		#endregion // MouseLeaveElement


		#region ItemActivated

		/// <summary>
		/// Occurs after an item has become activated.
		/// </summary>
		/// <remarks>
		/// <p class="note"><b>Note: </b>If a item is selected and is clicked on again or its contents are 
		/// clicked on then it will not fire this event again since the active item hasn't changed.</p>
		/// </remarks>
		/// <seealso cref="ItemActivated"/>
		/// <seealso cref="UltraListViewEventIds.ItemActivated"/>
		/// <seealso cref="H:Infragistics.Win.UltraWinListView.UltraListViewEventManager.AfterEvents"/>
		/// <seealso cref="UltraListView.ActiveItem"/>
		/// <seealso cref="Infragistics.Win.ISelectableItem.Selected"/>
		/// <seealso cref="UltraListView.SelectedItems"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.Count"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.RemoveAt"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.AddItem"/> 
		internal static readonly object EVENT_ITEMACTIVATED = new object();

		#endregion // ItemActivated


		#region ItemActivating

		/// <summary>
		/// Occurs before an item is about to become activated.
		/// </summary>
		/// <remarks>
		/// <p class="body">This event can be cancelled to prevent the item from become activated.</p>
		/// <p class="body">If a item is selected and is clicked on again or its contents are 
		/// clicked on then it will not fire this event again since the active item hasn't changed.</p>
		/// <p class="body">This event can be cancelled to prevent the item from becoming active. If the items 
		/// <see cref="UltraListView.ActiveItem">ActiveItem</see> property is set from code this event 
		/// will also be fired. This is an opportunity to cancel that change.</p>
		/// </remarks>
		/// <seealso cref="ItemActivating"/>
		/// <seealso cref="UltraListViewEventIds.ItemActivating"/>
		/// <seealso cref="H:Infragistics.Win.UltraWinListView.UltraListViewEventManager.BeforeEvents"/>
		/// <seealso cref="UltraListView.ActiveItem"/>
		/// <seealso cref="Infragistics.Win.ISelectableItem.Selected"/>
		/// <seealso cref="UltraListView.SelectedItems"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.Count"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.ClearAll"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.RemoveAt"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.AddItem"/> 
		internal static readonly object EVENT_ITEMACTIVATING = new object();

		#endregion // ItemActivating


		#region ItemSelectionChanging

		/// <summary>
		/// Occurs before a selection of items is about to change.
		/// </summary>
		/// <remarks>
		/// <p class="body">This event provides a chance to examine the new selection and cancel it. The items 
		/// in the collection may be added, removed or set. The collection will reflect the new selection 
		/// only after the event has fired.</p>
		/// </remarks>
		/// <seealso cref="H:Infragistics.Win.UltraWinListView.UltraListViewEventManager.BeforeEvents"/>
		/// <seealso cref="Infragistics.Win.ISelectableItem.Selected"/>
		/// <seealso cref="UltraListView.SelectedItems"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.Count"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.ClearAll"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.RemoveAt"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.AddItem"/> 
		internal static readonly object EVENT_ITEMSELECTIONCHANGING = new object();

		#endregion // ItemSelectionChanging


		#region ItemSelectionChanged

		/// <summary>
		/// Occurs after the selection of items has changed.
		/// </summary>
		/// <seealso cref="H:Infragistics.Win.UltraWinListView.UltraListViewEventManager.AfterEvents"/>
		/// <seealso cref="Infragistics.Win.ISelectableItem.Selected"/>
		/// <seealso cref="UltraListView.SelectedItems"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.Count"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.ClearAll"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.RemoveAt"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.AddItem"/> 
		internal static readonly object EVENT_ITEMSELECTIONCHANGED = new object();

		#endregion // ItemSelectionChanged


		#region ItemCheckStateChanging

		/// <summary>
		/// Occurs when the check state of an item is about to change.
		/// </summary>
		/// <remarks>
		/// <p class="body">This event is generated when the check box of an 
		/// item is clicked, or when the user toggles the checked state of an 
		/// item using the space bar, or from code. The event can be 
		/// canceled, which prevents the value from being toggled.</p>
		/// <p class="note">
		/// <b>Note:</b> This event can only be fired when the 
		///  <see cref="UltraListView.CheckBoxes">CheckBoxes</see> is set to True. 
		/// </p>
		/// </remarks>
		/// <seealso cref="H:Infragistics.Win.UltraWinListView.UltraListViewEventManager.BeforeEvents"/>
		/// <seealso cref="Infragistics.Win.ISelectableItem.Selected"/>
		/// <seealso cref="UltraListView.SelectedItems"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.Count"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.ClearAll"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.RemoveAt"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.AddItem"/> 
		internal static readonly object EVENT_ITEMCHECKSTATECHANGING = new object();

		#endregion // ItemCheckStateChanging


		#region ItemCheckStateChanged

		/// <summary>
		/// Occurs when the check state of a item has changed.
		/// </summary>
		/// <remarks>
		/// <p class="body">This event is generated when the check box of an item is clicked, 
		/// or when the user toggles the checked state of a item using the space bar.</p>
		/// </remarks>
		/// <seealso cref="ItemCheckStateChanged"/>
		/// <seealso cref="UltraListViewEventIds.ItemCheckStateChanged"/>
		/// <seealso cref="H:Infragistics.Win.UltraWinListView.UltraListViewEventManager.AfterEvents"/>
		/// <seealso cref="UltraListView.CheckBoxes"/> 
		/// <seealso cref="Infragistics.Win.ISelectableItem.Selected"/>
		/// <seealso cref="UltraListView.SelectedItems"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.Count"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.RemoveAt"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.AddItem"/> 
		internal static readonly object EVENT_ITEMCHECKSTATECHANGED = new object();

		#endregion // ItemCheckStateChanged


		#region ItemDoubleClick

		/// <summary>
		/// Occurs when an item is double clicked.
		/// </summary>
		/// <remarks>
		/// <p class="body">This event is generated when the any part of the item other than a checkbox 
		/// or a <see cref="UltraListViewSubItem"/> is double-clicked.</p>
		/// </remarks>
		/// <seealso cref="ItemDoubleClick"/>
		/// <seealso cref="UltraListViewEventIds.ItemDoubleClick"/>
		/// <seealso cref="H:Infragistics.Win.UltraWinListView.UltraListViewEventManager.BeforeEvents"/>
		/// <seealso cref="UltraListView.ActiveItem"/>
		/// <seealso cref="Infragistics.Win.ISelectableItem.Selected"/>
		/// <seealso cref="UltraListView.SelectedItems"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.Count"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.RemoveAt"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.AddItem"/> 
		/// <seealso cref="UltraListViewItem.IsSubItem"/>
		internal static readonly object EVENT_ITEMDOUBLECLICK = new object();

		#endregion // ItemDoubleClick


		#region ItemEnteringEditMode

		/// <summary>
		/// Occurs before a item is about to enter edit mode.
		/// </summary>
		/// <remarks>
		/// <p class="body">This event is generated when a item is about to enter edit mode.</p>
		/// <p class="body">This event can be cancelled to prevent the entering of edit mode.</p>
		/// </remarks>
		/// <seealso cref="ItemEnteredEditMode"/> 
		/// <seealso cref="ItemExitedEditMode"/> 
		/// <seealso cref="ItemExitingEditMode"/> 
		/// <seealso cref="UltraListViewEventIds.ItemEnteringEditMode"/>
		/// <seealso cref="H:Infragistics.Win.UltraWinListView.UltraListViewEventManager.BeforeEvents"/>
		/// <seealso cref="Infragistics.Win.ISelectableItem.Selected"/>
		/// <seealso cref="UltraListView.SelectedItems"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.Count"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.RemoveAt"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.AddItem"/> 
		internal static readonly object EVENT_ITEMENTERINGEDITMODE = new object();

		#endregion // ItemEnteringEditMode


		#region ItemEnteredEditMode

		/// <summary>
		/// Occurs after a item has entered edit mode.
		/// </summary>
		/// <remarks>
		/// <p class="body">This event is generated when a item has entered edit mode.</p>
		/// </remarks>
		/// <seealso cref="ItemEnteringEditMode"/> 
		/// <seealso cref="ItemExitedEditMode"/> 
		/// <seealso cref="ItemExitingEditMode"/> 
		/// <seealso cref="UltraListViewEventIds.ItemEnteredEditMode"/>
		/// <seealso cref="H:Infragistics.Win.UltraWinListView.UltraListViewEventManager.AfterEvents"/>
		/// <seealso cref="Infragistics.Win.ISelectableItem.Selected"/>
		/// <seealso cref="UltraListView.SelectedItems"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.Count"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.AddItem"/> 
		internal static readonly object EVENT_ITEMENTEREDEDITMODE = new object();

		#endregion // ItemEnteredEditMode


		#region ItemExitingEditMode

		/// <summary>
		/// Occurs before a item is about to exit edit mode.
		/// </summary>
		/// <remarks>
		/// <para class="body"><b>ApplyChanges</b> is a property in <see cref="ItemExitingEditModeEventArgs"/>.   
		/// The applyChanges property specifies
		/// whether to apply any editing changes made to the item before exiting 
		/// edit mode, or to cancel the editing changes and leave the item in its pre-editing state. 
		/// The default value is True, which applies the changes to the item.
		/// </para>
		/// <para class="body">
		/// Using a case statement, a specific <b>ApplyChanges</b> condition can be detected based 
		/// on the value set for the <b>CaptionText</b> argument as shown in the following 
		/// pseudocode: 
		/// <code>
		/// Select e.CaptionText
		///     Case "&amp;OK"
		///         e.ApplyChanges = True
		///     Case "Cancel"
		///         e.ApplyChanges = False
		///     Case "Oops"
		///         e.ApplyChanges = True
		///         e.StayInEditMode = True
		///     Case "&amp;Retry"
		///         e.ApplyChanges = False
		///         e.StayInEditMode = False
		/// End Select
		/// </code>
		/// </para>
		/// </remarks>
		/// <seealso cref="ItemEnteringEditMode"/> 
		/// <seealso cref="ItemEnteredEditMode"/> 
		/// <seealso cref="ItemExitedEditMode"/> 
		/// <seealso cref="UltraListViewEventIds.ItemExitingEditMode"/>
		/// <seealso cref="H:Infragistics.Win.UltraWinListView.UltraListViewEventManager.BeforeEvents"/>
		/// <seealso cref="Infragistics.Win.ISelectableItem.Selected"/>
		/// <seealso cref="UltraListView.SelectedItems"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.Count"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.AddItem"/> 
		internal static readonly object EVENT_ITEMEXITINGEDITMODE = new object();

		#endregion // ItemExitingEditMode


		#region ItemExitedEditMode

		/// <summary>
		/// Occurs after a item has exited edit mode.
		/// </summary>
		/// <remarks>
		/// <p class="body">This event is generated when a item has exited edit mode.</p>
		/// </remarks>
		/// <seealso cref="ItemEnteringEditMode"/> 
		/// <seealso cref="ItemEnteredEditMode"/> 
		/// <seealso cref="ItemExitingEditMode"/> 
		/// <seealso cref="UltraListViewEventIds.ItemExitedEditMode"/>
		/// <seealso cref="H:Infragistics.Win.UltraWinListView.UltraListViewEventManager.AfterEvents"/>
		/// <seealso cref="Infragistics.Win.ISelectableItem.Selected"/>
		/// <seealso cref="UltraListView.SelectedItems"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.Count"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.AddItem"/> 
		internal static readonly object EVENT_ITEMEXITEDEDITMODE = new object();

		#endregion // ItemExitedEditMode
		

		#region ToolTipDisplaying

		/// <summary>
		/// Occurs when a tooltip is about to be displayed.
		/// </summary>
		/// <remarks>
		/// <p class="note"><b>Note: </b>This event fires only if <see cref="UltraListView.ShowToolTips"/>
		/// is set to True.   The list view will not populate a ToolTipText by default. The default tooltip
		/// is empty and no tooltip is displayed for items or subitems by default. You must
		/// populate the ToolTipText when needed porgramatically in this event.</p>
		/// <p class="body">In this event the <see cref="UltraListViewSubItem"/> or <see cref="UltraListViewItem"/>
		/// to which the tooltip will be cast the currentMousePosition to get the ToolTipText property.</p>
		/// </remarks>
		/// <seealso cref="H:Infragistics.Win.UltraWinListView.UltraListViewEventManager.BeforeEvents"/>
		/// <seealso cref="Infragistics.Win.ISelectableItem.Selected"/>
		/// <seealso cref="UltraListView.SelectedItems"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.Count"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.ClearAll"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.RemoveAt"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.AddItem"/> 
		internal static readonly object EVENT_TOOLTIPDISPLAYING = new object();

		#endregion // ToolTipDisplaying


		#region ViewChanged

        /// <summary>
        /// The key for the ViewChanged event. FireEvent passes it plain EventArgs.
        /// </summary>
        internal static readonly object EVENT_VIEWCHANGED = new object();

		#endregion // ViewChanged


		#region ColumnMoving

		/// <summary>
		/// Occurs before a column is about to be moved.   This event 
		/// can be canceled to prevent the column from being moved.
		/// </summary>
		/// <remarks>
		/// <p class="note"><b>Note: </b>The 
		/// event fires only if <see cref="UltraListView.AllowColumnMoving">UltraListView.AllowColumnMoving</see> 
		/// has been set to <b>True</b>.</p>
		/// </remarks>
		/// <seealso cref="H:Infragistics.Win.UltraWinListView.UltraListViewEventManager.BeforeEvents"/>
		/// <seealso cref="Infragistics.Win.ISelectableItem.Selected"/>
		/// <seealso cref="UltraListView.SelectedItems"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.Count"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.ClearAll"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.RemoveAt"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.AddItem"/> 
		internal static readonly object EVENT_COLUMNMOVING = new object();

		#endregion // ColumnMoving


		#region ColumnMoved

		/// <summary>
		/// Occurs when the columns of the UltraListView have been moved.
		/// </summary>
		/// <remarks>
		/// <p class="note"><b>Note: </b>The event fires only if 
		/// <see cref="UltraListView.AllowColumnMoving">UltraListView.AllowColumnMoving</see>
		/// has been set to <b>True</b>.</p>
		/// </remarks>
		/// <seealso cref="H:Infragistics.Win.UltraWinListView.UltraListViewEventManager.AfterEvents"/>
		/// <seealso cref="Infragistics.Win.ISelectableItem.Selected"/>
		/// <seealso cref="UltraListView.SelectedItems"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.Count"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.ClearAll"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.RemoveAt"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.AddItem"/> 
		internal static readonly object EVENT_COLUMNMOVED = new object();

		#endregion // ColumnMoved


		#region ColumnResizing

		/// <summary>
		/// Occurs before a column is about to be resized.  This event 
		/// can be canceled to prevent the column from being resized.
		/// </summary>
		/// <remarks>
		/// <p class="body">The properties of the <see cref="UltraListViewColumnBase"/> such as <see cref="UltraListViewColumnBase.WidthResolved">WidthResolved</see>   
		/// can be referred at any time to obtain the current width of columns.   This 
		/// event is typically used to enforce a maximum or minimum size for 
		/// columns. This can only affect columns when 
		/// <see cref="UltraListView.AllowColumnSizing">UltraListView.AllowColumnSizing</see>
		/// is set to <b>Free</b>.
		/// </p>
		/// </remarks>
		/// <seealso cref="H:Infragistics.Win.UltraWinListView.UltraListViewEventManager.BeforeEvents"/>
		/// <seealso cref="Infragistics.Win.ISelectableItem.Selected"/>
		/// <seealso cref="UltraListView.SelectedItems"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.Count"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.ClearAll"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.RemoveAt"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.AddItem"/> 
		internal static readonly object EVENT_COLUMNRESIZING = new object();

		#endregion // ColumnResizing


		#region ColumnResized

		/// <summary>
		/// Occurs after a column has been resized.
		/// </summary>
		/// <seealso cref="H:Infragistics.Win.UltraWinListView.UltraListViewEventManager.AfterEvents"/>
		/// <seealso cref="Infragistics.Win.ISelectableItem.Selected"/>
		/// <seealso cref="UltraListView.SelectedItems"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.Count"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.ClearAll"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.RemoveAt"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.AddItem"/> 
		internal static readonly object EVENT_COLUMNRESIZED = new object();

		#endregion // ColumnResized


		#region EditError

		/// <summary>
		/// Occurs when there is an error while changing an item during editing.
		/// </summary>
		/// <remarks>
		/// <p class="body">As an example, for editing a <b>BirthDate</b> item, the default status text is "Enter a valid date", 
		/// and the DisplayMessageBox property is True, which displays a <see href="GLOSSARY.HTM#message_box">message box</see> 
		/// that warns, "Enter a valid date".</p>
		/// <p class="body">The EditError procedure can respond by letting the user correct the mistake and continue editing 
		/// with the original value restored, allowing the user to reenter an improper value, or canceling editing 
		/// entirely.  By default, the <b>StayInEditMode</b> property of the EditErrorEventArgs argument is True when an 
		/// error occurs, which allows editing to continue. If the property is set to False, <b>EditError</b> forces 
		/// edit mode to close if the message box is not displayed, if  DisplayMessageBox is False. If a message box is 
		/// displayed and the property is set to False, edit mode is forced to close after the message box has been 
		/// closed.</p>
		/// <p class="body">When the <b>EditError</b> event fires, you can use the following properties to determine 
		/// how to respond and react to the error provided. For example, if DisplayMessageBox is set to True, you 
		/// can specify the message displayed with the <b>ErrorText</b> property; if the RestoreOriginalValue 
		/// property is set to True the original value will be displayed.</p>
		/// <p class="body">In addition to the properties listed, the EditError event provides 
		/// the same arguments as <see cref="ItemExitingEditMode"/>, and it is cancelable.</p>
		/// <p class="note">
		/// <b>Note:  </b>The <b>EditError</b> event is informational and doesn't provide way to fix the bad value. 
		/// This event is fired when there is an error while changing the data. In this case, you may have the item in edit mode 
		/// and you may want to access the editor, for example, so that you can set focus to the editor-control. To do so, 
		/// the event arguments provide the Editor property, which gives you access to the editor associated with the bad value.
		/// </p>
		/// </remarks>
		/// <seealso cref="Infragistics.Win.ISelectableItem.Selected"/>
		/// <seealso cref="UltraListView.SelectedItems"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.Count"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.ClearAll"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.RemoveAt"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.AddItem"/> 
		internal static readonly object EVENT_EDITERROR = new object();

		#endregion // EditError


		#region ColumnSorting

		/// <summary>
		/// Occurs before a column is about to be sorted.   This 
		/// event can be canceled to prevent the column from being sorted.
		/// </summary>
		/// <remarks>
		/// <p class="note"><b>Note: </b>The event is fired only if you call the 
		/// <see cref="UltraListView.Sort">Sort</see> method on the UltraListView.</p>
		/// </remarks>
		/// <seealso cref="H:Infragistics.Win.UltraWinListView.UltraListViewEventManager.BeforeEvents"/>
		/// <seealso cref="Infragistics.Win.ISelectableItem.Selected"/>
		/// <seealso cref="UltraListView.SelectedItems"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.Count"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.ClearAll"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.RemoveAt"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.AddItem"/> 
		internal static readonly object EVENT_COLUMNSORTING = new object();

		#endregion // ColumnSorting


		#region ColumnSorted

		/// <summary>
		/// Occurs after a column has been sorted.
		/// </summary>
		/// <seealso cref="H:Infragistics.Win.UltraWinListView.UltraListViewEventManager.AfterEvents"/>
		/// <seealso cref="Infragistics.Win.ISelectableItem.Selected"/>
		/// <seealso cref="UltraListView.SelectedItems"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.Count"/> 
		/// <seealso cref="UltraListViewSelectedItemsCollection.ClearAll"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.RemoveAt"/>
		/// <seealso cref="UltraListViewSelectedItemsCollection.AddItem"/> 
		internal static readonly object EVENT_COLUMNSORTED = new object();

		#endregion // ColumnSorted


        #endregion Events

		#region Constructor

		/// <summary>
		/// Initializes a new <see cref="UltraListViewEventManager"/>
		/// </summary>
		/// <param name="listView">UltraListView to which the manager is associated.</param>
		public UltraListViewEventManager( UltraListView listView )
			: base(31)
		{
			this.listView = listView;
		}

		#endregion // Constructor

		#region Properties

		#region Control

		internal UltraListView Control
		{
			get { return this.listView; }
		}

		#endregion // Control

		#region EventGroupHelper Properties

		// Initialize this array once only.
		#region BeforeEvents

		/// <summary>
		/// Returns an array of event IDs for the before events
		/// </summary>
		public int[] BeforeEvents
		{
			get 
			{
				if (beforeEvents == null)
				{
					// Membership here decides what enabling or disabling BeforeEvents affects. IDs
					// listed in neither group, such as ItemDoubleClick, EditError and ViewChanged,
					// change only individually or through AllEvents.
					beforeEvents = new int[] 
					{
						(int)UltraListViewEventIds.ItemActivating,
						(int)UltraListViewEventIds.ItemCheckStateChanging,
						(int)UltraListViewEventIds.ItemEnteringEditMode,
						(int)UltraListViewEventIds.ItemExitingEditMode,
						(int)UltraListViewEventIds.ItemSelectionChanging,
						(int)UltraListViewEventIds.ToolTipDisplaying,
						(int)UltraListViewEventIds.ColumnMoving,
						(int)UltraListViewEventIds.ColumnResizing,
						(int)UltraListViewEventIds.ColumnSorting
					};
				}
			
				return beforeEvents;
			}
		}

		#endregion // BeforeEvents

		#region AfterEvents

		/// <summary>
		/// Returns an array of event IDs for the after events
		/// </summary>
		public int[] AfterEvents
		{
			get 
			{
				if (afterEvents == null)
				{
					// The after-event counterpart of BeforeEvents, with the same rule: an ID left
					// out is not touched when the AfterEvents group is enabled or disabled.
					afterEvents = new int[] 
					{
						(int)UltraListViewEventIds.ItemActivated,
						(int)UltraListViewEventIds.ItemCheckStateChanged,
						(int)UltraListViewEventIds.ItemEnteredEditMode,
						(int)UltraListViewEventIds.ItemExitedEditMode,
						(int)UltraListViewEventIds.ItemSelectionChanged,
						(int)UltraListViewEventIds.ColumnMoved,
						(int)UltraListViewEventIds.ColumnResized,
						(int)UltraListViewEventIds.ColumnSorted
					};
				}
			
				return afterEvents;
			}
		}

		#endregion // AfterEvents

		#endregion // EventGroupHelper Properties

		
		#endregion // Properties

		#region Methods

		#region InProgress

		/// <summary>
		/// Returns true if the corresponding event is currently being fired.
		/// </summary>
		/// <param name="eventId">ID of the event that needs to be verified.</param>
		/// <returns>True if the event is being fired, False otherwise.</returns>
		public bool InProgress( UltraListViewEventIds eventId )
		{
			return base.InProgress((int)eventId);
		}

		#endregion // InProgress

		#region IsEnabled

		/// <summary>
		/// Returns true if the event corresponding to the ID has been enabled.
		/// </summary>
		/// <param name="eventId">ID of the event that is being verified.</param> 
		/// <returns>True if the event is enabled, False otherwise.</returns>
		/// <seealso cref="EventManagerBase.SetEnabled"/>
		/// <seealso cref="Enable"/>  
		/// <seealso cref="Disable"/>
		/// <seealso cref="UltraListViewEventIds"/>
		/// <seealso cref="EventGroups"/>
		public bool IsEnabled( UltraListViewEventIds eventId )
		{
			return base.IsEnabled((int)eventId);
		}

		#endregion // IsEnabled

		#region Enable

		/// <summary>
		/// Enabled firing of the event corresponding to the ID.
		/// </summary>
		/// <param name="eventId">ID of the event that needs to be enabled.</param>
		/// <remarks>
		/// <p class="body">Once an event is enabled, it will be fired whenever
		/// a relevant action occurs on the control.</p>
		/// <p class="note">
		/// <b>Note:</b> Calling this method effectively calls <see cref="EventManagerBase.SetEnabled"/> 
		/// with a value of True.</p>
		/// </remarks>
		/// <seealso cref="IsEnabled"/>
		/// <seealso cref="Disable"/> 
		/// <seealso cref="EventManagerBase.SetEnabled"/>
		/// <seealso cref="UltraListViewEventIds"/>
		/// <seealso cref="EventGroups"/>
		public void Enable( UltraListViewEventIds eventId )
		{
			this.SetEnabled((int)eventId, true);
		}

		#endregion // Enable

		#region Disable

		/// <summary>Disables the specified event.</summary>
		/// <param name="eventId">ID of the event that needs to be disabled.</param>
		/// <remarks>
		/// <p class="body">Once an event has been 
		/// disabled it will not be fired.  For example, disabling the 
		/// <see cref="UltraListViewEventIds.ColumnSorted">ColumnSorted</see>
		/// event will prevent the event from firing when the UltraListView 
		/// has been sorted by a column.</p>
		/// <p class="note">
		/// <b>Note:</b> Calling this method effectively calls <see cref="EventManagerBase.SetEnabled"/>
		/// with a value of False.</p> 
		/// </remarks>
		/// <seealso cref="IsEnabled"/>
		/// <seealso cref="Enable"/> 
		/// <seealso cref="EventManagerBase.SetEnabled"/>
		/// <seealso cref="UltraListViewEventIds"/>
		/// <seealso cref="EventGroups"/>
		public void Disable( UltraListViewEventIds eventId )
		{
			this.SetEnabled((int)eventId, false);
		}

		#endregion // Disable

		#region EventGroups

		#region IsEnabled 

		/// <summary>
		/// Returns true if the group group has been enabled.
		/// </summary>
		/// <param name="eventGroup">Group of events that needs to be verified.</param> 
		/// <returns>True if the event is enabled, False otherwise.</returns>
		/// <seealso cref="EventManagerBase.SetEnabled"/>
		/// <seealso cref="Enable"/> 
		/// <seealso cref="Disable"/>
		/// <seealso cref="UltraListViewEventIds"/>
		/// <seealso cref="EventGroups"/>
		public bool IsEnabled( EventGroups eventGroup )
		{
			// A group value not handled here reports false.
			switch (eventGroup)
			{
				case EventGroups.AllEvents:
					return this.AllEventsEnabled;

				case EventGroups.BeforeEvents:
					return this.IsEnabled(this.BeforeEvents);

				case EventGroups.AfterEvents:
					return this.IsEnabled(this.AfterEvents);
			}

			return false;
		}

		#endregion // IsEnabled

		#region Enable

		/// <summary>
		/// Enables the specified group of events.
		/// </summary>
		/// <param name="eventGroup">Group of events that needs to be enabled.</param>
		/// <remarks>
		/// <p class="body">Once a group has been enabled, all events relative to that 
		/// group will be enabled.  For example, enabling the 
		/// <see cref="EventGroups.AfterEvents">AfterEvents</see> enumeration
		/// for the UltraListViewEventManager , enables all of the
		/// events relative to that enumeration such as the
		/// <see cref="UltraListView.ItemChecked">ItemChecked</see> as well 
		/// as the <see cref="UltraListView.ColumnSorted">ColumnSorted</see>.</p>
		/// <p class="note">
		/// <b>Note:</b> Calling this method effectively calls <see cref="EventManagerBase.SetEnabled"/> 
		/// with a value of True.</p>
		/// </remarks>
		/// <seealso cref="IsEnabled"/> 
		/// <seealso cref="Disable"/> 
		/// <seealso cref="EventManagerBase.SetEnabled"/>
		/// <seealso cref="UltraListViewEventIds"/>
		/// <seealso cref="EventGroups"/>
		public void Enable(EventGroups eventGroup)
		{
			// A group value not handled here is ignored.
			switch (eventGroup)
			{
				case EventGroups.AllEvents:
					this.AllEventsEnabled = true;
					break;

				case EventGroups.BeforeEvents:
					this.SetEnabled(this.BeforeEvents, true);
					break;

				case EventGroups.AfterEvents:
					this.SetEnabled(this.AfterEvents, true);
					break;
			}
		}

		#endregion // Enable

		#region Disable

		/// <summary>
		/// Disables the specified group of events.
		/// </summary>
		/// <param name="eventGroup">Group of events that needs to be disabled.</param>
		/// <remarks>
		/// <p class="body">Once a group has been disabled, all events relative to that 
		/// group will be disabled.  For example, disabling the 
		/// <see cref="EventGroups.AfterEvents">AfterEvents</see> enumeration
		/// for the UltraListViewEventManager , disables all of the
		/// events relative to that enumeration such as the
		/// <see cref="UltraListView.ItemChecked">ItemChecked</see> as well 
		/// as the <see cref="UltraListView.ColumnSorted">ColumnSorted</see>.</p>
		/// <p class="note">
		/// <b>Note:</b> Calling this method effectively calls <see cref="EventManagerBase.SetEnabled"/> 
		/// with a value of False.</p>
		/// </remarks>
		/// <seealso cref="IsEnabled"/>
		/// <seealso cref="Enable"/>  
		/// <seealso cref="EventManagerBase.SetEnabled"/>
		/// <seealso cref="UltraListViewEventIds"/>
		/// <seealso cref="EventGroups"/>
		public void Disable(EventGroups eventGroup)
		{
			// A group value not handled here is ignored.
			switch (eventGroup)
			{
				case EventGroups.AllEvents:
					this.AllEventsEnabled = false;
					break;

				case EventGroups.BeforeEvents:
					this.SetEnabled(this.BeforeEvents, false);
					break;

				case EventGroups.AfterEvents:
					this.SetEnabled(this.AfterEvents, false);
					break;
			}
		}

		#endregion // Disable

		#endregion // EventGroups		

		#region IncrementInProgress

		internal void IncrementInProgress( UltraListViewEventIds eventId )
		{
			base.IncrementInProgress((int)eventId);       
		}

		#endregion // IncrementInProgress

		#region DecrementInProgress

		internal void DecrementInProgress( UltraListViewEventIds eventId )
		{
			base.DecrementInProgress((int)eventId);
		}

		#endregion // DecrementInProgress

		#region CanFireEvent

		/// <summary>
		/// While the control is being disposed or is already disposed, no event fires, even an
		/// enabled one.
		/// </summary>
		internal bool CanFireEvent( UltraListViewEventIds eventId )
		{
			// don't fire the event if we are disposing or disposed.
			//
			if (this.listView.IsDisposingOrDisposed)
				return false;

			// if the specified event is disabled
			// then don't fire it.
			//
            return this.IsEnabled(eventId);
		}

		#endregion // CanFireEvent

		#region FireEvent

		internal void FireEvent(UltraListViewEventIds id, EventArgs e)
		{
			if (!this.CanFireEvent(id))
				return;

			// An ID outside the enum is dropped silently. This check runs after CanFireEvent, so
			// an undefined ID is never counted as in progress.
			if (!Enum.IsDefined(typeof(UltraListViewEventIds), (object)id))
				return;

			// The in-progress count goes up before dispatch and down in finally, so InProgress
			// stays balanced even when a handler throws. Because it is a count, nested firing of
			// the same event also stays correct.
			this.IncrementInProgress(id);
			try
			{
				// The args must be the type that matches the ID, or the cast throws
				// InvalidCastException. That happens inside the try, so the count is still
				// decremented.
				switch (id)
				{
					case UltraListViewEventIds.ItemActivated:
						this.listView.OnItemActivated((ItemActivatedEventArgs)e);
						break;

					case UltraListViewEventIds.ItemActivating:
						this.listView.OnItemActivating((ItemActivatingEventArgs)e);
						break;

					case UltraListViewEventIds.ItemSelectionChanging:
						this.listView.OnItemSelectionChanging((ItemSelectionChangingEventArgs)e);
						break;

					case UltraListViewEventIds.ItemSelectionChanged:
						this.listView.OnItemSelectionChanged((ItemSelectionChangedEventArgs)e);
						break;

					case UltraListViewEventIds.ItemDoubleClick:
						this.listView.OnItemDoubleClick((ItemDoubleClickEventArgs)e);
						break;

					case UltraListViewEventIds.ItemEnteredEditMode:
						this.listView.OnItemEnteredEditMode((ItemEnteredEditModeEventArgs)e);
						break;

					case UltraListViewEventIds.ItemEnteringEditMode:
						this.listView.OnItemEnteringEditMode((ItemEnteringEditModeEventArgs)e);
						break;

					case UltraListViewEventIds.ItemExitedEditMode:
						this.listView.OnItemExitedEditMode((ItemExitedEditModeEventArgs)e);
						break;

					case UltraListViewEventIds.ItemExitingEditMode:
						this.listView.OnItemExitingEditMode((ItemExitingEditModeEventArgs)e);
						break;

					case UltraListViewEventIds.ItemCheckStateChanged:
						this.listView.OnItemCheckStateChanged((ItemCheckStateChangedEventArgs)e);
						break;

					case UltraListViewEventIds.ItemCheckStateChanging:
						this.listView.OnItemCheckStateChanging((ItemCheckStateChangingEventArgs)e);
						break;

					case UltraListViewEventIds.ToolTipDisplaying:
						this.listView.OnToolTipDisplaying((ToolTipDisplayingEventArgs)e);
						break;

		        	case UltraListViewEventIds.ViewChanged:
						this.listView.OnViewChanged(e);
						break;
					
					case UltraListViewEventIds.ColumnMoving:
						this.listView.OnColumnMoving((ColumnMovingEventArgs)e);
						break;

					case UltraListViewEventIds.ColumnMoved:
						this.listView.OnColumnMoved((ColumnMovedEventArgs)e);
						break;

					case UltraListViewEventIds.ColumnResizing:
						this.listView.OnColumnResizing((ColumnResizingEventArgs)e);
						break;

					case UltraListViewEventIds.ColumnResized:
						this.listView.OnColumnResized((ColumnResizedEventArgs)e);
						break;

					case UltraListViewEventIds.EditError:
						this.listView.OnEditError((EditErrorEventArgs)e);
						break;

					case UltraListViewEventIds.ColumnSorting:
						this.listView.OnColumnSorting((ColumnSortingEventArgs)e);
						break;

					case UltraListViewEventIds.ColumnSorted:
						this.listView.OnColumnSorted((ColumnSortedEventArgs)e);
						break;
				}
			}
			finally
			{
				this.DecrementInProgress(id);   
			}
		}
		#endregion // FireEvent

		#endregion // Methods
	}

    #region Other Event Args

    /// <summary>
    /// Summary description for ItemEventArgs.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public abstract class ItemEventArgs : EventArgs
    {
        #region Member Variables

        private UltraListViewItem item;

        #endregion // Member Variables

        #region Constructor
     
        /// <summary>
        /// Initialializes a <see cref="ItemEventArgs"/>
        /// </summary>
        /// <param name="item">The <see cref="UltraListViewItem"/> associated with the event.</param>
        public ItemEventArgs( UltraListViewItem item )
        {
            // The item is stored as given, and null is allowed.
            this.item = item;
        }
        #endregion // Constructor

        #region Item
        
        /// <summary>
        /// Returns the <see cref="UltraListViewItem"/> associated with the event.
        /// </summary>
        public UltraListViewItem Item
        {
            get { return this.item; }
        }
        #endregion // Item
    }

    /// <summary>
    /// Summary description for CancelableItemEventArgs.
    /// </summary>
    [ System.Runtime.InteropServices.ComVisible(true) ]
    public abstract class CancelableItemEventArgs : CancelEventArgs
    {
        #region Member Variables

        /// <summary>
        /// The item is stored as given. Cancel starts as false from CancelEventArgs.
        /// </summary>
        private UltraListViewItem item;

        #endregion // Member Variables

        #region Constructor
     
        /// <summary>
        /// Initialializes a <see cref="CancelableItemEventArgs"/>
        /// </summary>
        /// <param name="item">The <see cref="UltraListViewItem"/> associated with the event.</param>
        public CancelableItemEventArgs( UltraListViewItem item ) : base()
        {
            this.item = item;
        }
        #endregion // Constructor

        #region Item
        
        /// <summary>
        /// Returns the <see cref="UltraListViewItem"/> associated with the event.
        /// </summary>
        public UltraListViewItem Item
        {
            get { return this.item; }
        }
        #endregion // Item
    }

    /// <summary>
    /// Summary description for ItemActivatingEventArgs.
    /// </summary>
    [ System.Runtime.InteropServices.ComVisible(true) ]
    public class ItemActivatingEventArgs : CancelableItemEventArgs
    {
        /// <summary>
        /// Initialializes a <see cref="ItemActivatingEventArgs"/>
        /// </summary>
        /// <param name="item">The item associated with the event.</param>
        public ItemActivatingEventArgs( UltraListViewItem item )
            : base( item )
        { }
    }

    /// <summary>
    /// Summary description for ItemActivatedEventArgs.
    /// </summary>
    [ System.Runtime.InteropServices.ComVisible(true) ]
    public class ItemActivatedEventArgs : ItemEventArgs
    {
        /// <summary>
        /// Initialializes a <see cref="ItemActivatedEventArgs"/>
        /// </summary>
        /// <param name="item">The item associated with the event.</param>
        public ItemActivatedEventArgs( UltraListViewItem item ) 
		    : base( item )
	    {	}
    }

    /// <summary>
    /// Summary description for ItemCheckStateChangingEventArgs.
    /// </summary>
    [ System.Runtime.InteropServices.ComVisible(true) ]
    public class ItemCheckStateChangingEventArgs : CancelableItemEventArgs
    {
        /// <summary>
        /// Initialializes a <see cref="ItemCheckStateChangingEventArgs"/>
        /// </summary>
        /// <param name="item">The item associated with the event.</param>
        /// <param name="newValue">For internal use only.</param>
        public ItemCheckStateChangingEventArgs( UltraListViewItem item, System.Windows.Forms.CheckState newValue )
            : base( item )
        {
            // Handlers may change NewValue, so the caller must read it back after the event
            // instead of using the value it passed in.
            this.newValue = newValue;
        }

        private System.Windows.Forms.CheckState newValue;

        /// <summary>
        /// Returns or sets the value of the item's CheckState
        /// </summary>
        public System.Windows.Forms.CheckState NewValue
        {
            get { return this.newValue; }
            set { this.newValue = value; }
        }
    }

    /// <summary>
    /// Summary description for ItemCheckStateChangedEventArgs.
    /// </summary>
    [ System.Runtime.InteropServices.ComVisible(true) ]
    public class ItemCheckStateChangedEventArgs : ItemEventArgs
    {
        /// <summary>
        /// Initialializes a <see cref="ItemCheckStateChangedEventArgs"/>
        /// </summary>
        /// <param name="item">The item associated with the event.</param>
        public ItemCheckStateChangedEventArgs( UltraListViewItem item )
            : base( item )
        { }
    }

    /// <summary>
    /// Summary description for ItemSelectionChangedEventArgs.
    /// </summary>
    [ System.Runtime.InteropServices.ComVisible(true) ]
    public class ItemSelectionChangedEventArgs : EventArgs
    {
        private UltraListView listView;

        /// <summary>
        /// Initialializes a <see cref="ItemSelectionChangedEventArgs"/>
        /// </summary>
        /// <param name="listView">UltraListView is associated with the event.</param>
        public ItemSelectionChangedEventArgs( UltraListView listView )
            : base()
        {
            // A null list view is rejected here because SelectedItems reads through it.
            if (listView == null)
                throw new ArgumentNullException("listView");

            this.listView = listView;
        }

        /// <summary>
        /// Returns the items currently selected.
        /// </summary>
        public UltraListViewSelectedItemsCollection SelectedItems
        {
            // This reads the control's selection at the moment of access, not a copy taken when
            // the args were created.
            get { return this.listView.SelectedItems; }
        }
    }

    /// <summary>
    /// Summary description for ItemSelectionChangingEventArgs.
    /// </summary>
    [ System.Runtime.InteropServices.ComVisible(true) ]
    public class ItemSelectionChangingEventArgs : System.ComponentModel.CancelEventArgs
    {
        private UltraListViewSelectedItemsCollection selectedItems;

        internal ItemSelectionChangingEventArgs( UltraListViewSelectedItemsCollection selectedItems )
            :  base()
        {
            if (selectedItems == null)
                throw new ArgumentNullException("selectedItems");

            // only try to use the passed in collection if it
            // is a main control one
            //
            if (selectedItems.IsMainControlInstance)
            {
                this.selectedItems = new UltraListViewSelectedItemsCollection( selectedItems.ListView, false );
                this.selectedItems.InitializeFrom( selectedItems );
            }
            else
                this.selectedItems = selectedItems;
        }

        /// <summary>
        /// Returns the items currently selected.
        /// </summary>
        public UltraListViewSelectedItemsCollection SelectedItems
        {
            get { return this.selectedItems; }
        }

    }

    /// <summary>
    /// Summary description for ItemDoubleClickEventArgs.
    /// </summary>
    [ System.Runtime.InteropServices.ComVisible(true) ]
    public class ItemDoubleClickEventArgs : ItemEventArgs
    {
        /// <summary>
        /// Initialializes a <see cref="ItemDoubleClickEventArgs"/>
        /// </summary>
        /// <param name="item">The item associated with the event.</param>
        public ItemDoubleClickEventArgs( UltraListViewItem item )
            : base( item )
        { }        
    }

    /// <summary>
    /// Summary description for ItemEnteringEditModeEventArgs.
    /// </summary>
    [ System.Runtime.InteropServices.ComVisible(true) ]
    public class ItemEnteringEditModeEventArgs : CancelableItemEventArgs
    {
        /// <summary>
        /// Initialializes a <see cref="ItemEnteringEditModeEventArgs"/>
        /// </summary>
        /// <param name="item">The item associated with the event.</param>
        public ItemEnteringEditModeEventArgs( UltraListViewItem item )
            : base( item )
        { }
    }

    /// <summary>
    /// Summary description for ItemEnteredEditModeEventArgs.
    /// </summary>
    [ System.Runtime.InteropServices.ComVisible(true) ]
    public class ItemEnteredEditModeEventArgs : ItemEventArgs
    {
        /// <summary>
        /// Initialializes a <see cref="ItemEnteredEditModeEventArgs"/>
        /// </summary>
        /// <param name="item">The item associated with the event.</param>
        public ItemEnteredEditModeEventArgs( UltraListViewItem item )
            : base( item )
        { }
    }

    /// <summary>
    /// Summary description for ItemExitingEditModeEventArgs.
    /// </summary>
    [ System.Runtime.InteropServices.ComVisible(true) ]
    public class ItemExitingEditModeEventArgs : CancelableItemEventArgs
    {
        /// <summary>
        /// Defaults to true, so an exit applies the edit unless a handler or the caller turns it
        /// off.
        /// </summary>
        private bool applyChanges = true;

        /// <summary>
        /// Initialializes a <see cref="ItemExitingEditModeEventArgs"/>
        /// </summary>
        /// <param name="item">The item associated with the event.</param>
        public ItemExitingEditModeEventArgs( UltraListViewItem item )
            : base( item )
        {			
        }

        /// <summary>
        ///  true to save the value when exiting edit mode; false to discard it. The default is true.
        /// </summary>
        public bool ApplyChanges
        {
            get { return this.applyChanges; }
            set { this.applyChanges = value; }
        }

        /// <summary>
        ///  Returns the editor used to edit the value.
        /// </summary>
        /// <remarks>
        /// <p class="body">This property returns the active editor for the item.
        /// This is a useful if you want to modify some aspects of the editor.</p>
        /// </remarks>
        public EmbeddableEditorBase Editor
        {
            get
            {
                // The editor is resolved from the list view's item settings each time this is
                // read. A null Item makes this throw.
                UltraListView listView = this.Item.Control;

                if (listView != null)
                    return listView.ItemSettingsResolved.Editor;

                return null;
            }
        }
    }

    /// <summary>
    /// Summary description for ItemExitedEditModeEventArgs.
    /// </summary>
    [ System.Runtime.InteropServices.ComVisible(true) ]
    public class ItemExitedEditModeEventArgs : ItemEventArgs
    {
        /// <summary>
        /// Initialializes a <see cref="ItemExitedEditModeEventArgs"/>
        /// </summary>
        /// <param name="item">The item associated with the event.</param>
        public ItemExitedEditModeEventArgs( UltraListViewItem item )
            : base( item )
        { }
    }

    /// <summary>
    /// Summary description for ToolTipDisplayingEventArgs.
    /// </summary>
    [ System.Runtime.InteropServices.ComVisible(true) ]
    public class ToolTipDisplayingEventArgs : CancelableItemEventArgs
    {
        UltraListViewSubItemColumn subItemColumn;      
        string toolTipText = string.Empty;
        System.Drawing.Point location = System.Drawing.Point.Empty;

        /// <summary>
        /// Initialializes a <see cref="ToolTipDisplayingEventArgs"/>
        /// </summary>
        public ToolTipDisplayingEventArgs( UltraListViewItem item, 
            string toolTipText, 
            UltraListViewSubItemColumn subItemColumn,
            System.Drawing.Point location ) 
            : base( item )
        {
            this.toolTipText = toolTipText;
            this.subItemColumn = subItemColumn;
            this.location = location;
        }

        /// <summary>
        /// Returns or sets the text displayed in the tooltip.
        /// </summary>
        public string ToolTipText
        {
            get 
            { 
                // A null tooltip text is reported as empty, so readers never get null.
                if ( this.toolTipText == null )
                    return string.Empty;

                return  this.toolTipText; 
            }

            set { this.toolTipText = value; }
        }

        /// <summary>
        /// Returns the <see cref="UltraListViewSubItem"/> associated with the tooltip. Use the <see cref="UltraListViewItem"/> property
        /// to determine if the tooltip is to be displayed for a specified <see cref="UltraListViewItem"/>
        /// </summary>
        /// <seealso cref="UltraListView.ActiveItem"/>
        /// <seealso cref="IsToolTipForSubItem"/>
        /// <seealso cref="Item"/>
        public UltraListViewSubItem SubItem
        {
            get 
            {
                // The subitem is looked up on each read. It is null when the tooltip belongs to
                // the item itself.
                if (this.subItemColumn != null)
                    return this.Item.SubItems[this.subItemColumn];
                else
                    return null;
            }
        }

        /// <summary>
        /// Indicates if the tooltip about to be displayed is for a specified Item or for a <see cref="UltraListViewSubItem"/>
        /// </summary>
        /// <remarks>
        /// <p class="body">
        /// When returned value is <b>True</b> the <see cref="SubItem"/> property returns the specific <see cref="UltraListViewSubItem"/> 
        /// which is associated with the tooltip.
        /// </p>
        /// <p class="body">
        /// When returned value is <b>False</b> the tooltip is associated with the <see cref="UltraListViewItem"/> 
        /// returned by the Item property.
        /// </p>
        /// </remarks>
        /// <seealso cref="UltraListView.ActiveItem"/>
        /// <seealso cref="SubItem"/>
        /// <seealso cref="Item"/>
        public bool IsToolTipForSubItem
        {
            get { return this.subItemColumn != null; }
        }

        /// <summary>
        /// Location of the tooltip brfore it is displayed.
        /// </summary>
        public System.Drawing.Point Location
        {
            get
            {
                return this.location;
            }
            set
            {
                this.location = value;
            }
        }
    }

    /// <summary>
    /// Summary description for ColumnEventArgs.
    /// </summary>
    [ System.Runtime.InteropServices.ComVisible(true) ]
    public abstract class ColumnEventArgs : EventArgs
    {
        private UltraListViewColumnBase column;

        /// <summary>
        /// Initialializes a <see cref="ColumnEventArgs"/>
        /// </summary>
        /// <param name="column">The Column associated with the event.</param>
        public ColumnEventArgs(UltraListViewColumnBase column)
        {
            this.column = column;
        }

        /// <summary>
        /// Returns the column associated with the event.
        /// </summary>
        public UltraListViewColumnBase Column
        {
            get 
            { 
                return this.column; 
            }
        }
    }

    /// <summary>
    /// Summary description for CancelableColumnEventArgs.
    /// </summary>
    [ System.Runtime.InteropServices.ComVisible(true) ]
    public abstract class CancelableColumnEventArgs : System.ComponentModel.CancelEventArgs
    {
        private UltraListViewColumnBase column;

        /// <summary>
        /// Initialializes a <see cref="CancelableColumnEventArgs"/>
        /// </summary>
        /// <param name="column">The Column associated with the event.</param>
        public CancelableColumnEventArgs(UltraListViewColumnBase column)
        {
            this.column = column;
        }

        /// <summary>
        /// Returns the column associated with the event.
        /// </summary>
        public UltraListViewColumnBase Column
        {
            get { return this.column; }
        }
    }

    /// <summary>
    /// Summary description for ColumnMovingEventArgs.
    /// </summary>
    [ System.Runtime.InteropServices.ComVisible(true) ]
    public class ColumnMovingEventArgs : CancelableColumnEventArgs
    {
        /// <summary>
        /// Initialializes a <see cref="ColumnMovingEventArgs"/>
        /// </summary>
        /// <param name="column">The Column associated with the event.</param>
        public ColumnMovingEventArgs(UltraListViewColumnBase column)
            : base(column)
        { }
    }

    /// <summary>
    /// Summary description for ColumnMovedEventArgs.
    /// </summary>
    [ System.Runtime.InteropServices.ComVisible(true) ]
    public class ColumnMovedEventArgs : CancelableColumnEventArgs
    {
        /// <summary>
        /// Initialializes a <see cref="ColumnMovedEventArgs"/>
        /// </summary>
        /// <param name="column">The Column associated with the event.</param>
        public ColumnMovedEventArgs(UltraListViewColumnBase column)
            : base(column)
        { }
    }

    /// <summary>
    /// Summary description for ColumnResizingEventArgs.
    /// </summary>
    [ System.Runtime.InteropServices.ComVisible(true) ]
    public class ColumnResizingEventArgs : CancelableColumnEventArgs
    {
        /// <summary>
        /// The one-argument constructor sets this to None.
        /// </summary>
        ColumnResizingUIAction uiAction;

        /// <summary>
        /// Initialializes a <see cref="ColumnResizingEventArgs"/>
        /// </summary>
        /// <param name="column">The Column associated with the event.</param>
        public ColumnResizingEventArgs(UltraListViewColumnBase column)
            : this(column, ColumnResizingUIAction.None)
        {
        }

        /// <summary>
        /// Initialializes a <see cref="ColumnResizingEventArgs"/>
        /// </summary>
        /// <param name="column">The Column associated with the event.</param>
        /// <param name="uiAction">The UI Action that caused the Resizing event to fire.</param>
        public ColumnResizingEventArgs(UltraListViewColumnBase column, ColumnResizingUIAction uiAction)
            : base(column)
        {
            this.uiAction = uiAction;
        }

        /// <summary>
        /// UIAction that caused the ColumnResizing event to fire
        /// </summary>
        public ColumnResizingUIAction UIAction
        {        
            get
            {
                return this.uiAction;
            }       
        }
    }

    /// <summary>
    /// Summary description for ColumnResizedEventArgs.
    /// </summary>
    [ System.Runtime.InteropServices.ComVisible(true) ]
    public class ColumnResizedEventArgs : CancelableColumnEventArgs
    {
        /// <summary>
        /// Left at its default when the one-argument constructor is used.
        /// </summary>
        ColumnResizingUIAction uiAction;

        /// <summary>
        /// Initialializes a <see cref="ColumnResizedEventArgs"/>
        /// </summary>
        /// <param name="column">The Column associated with the event.</param>
        public ColumnResizedEventArgs(UltraListViewColumnBase column)
            : base(column)
        { }

        /// <summary>
        /// Initialializes a <see cref="ColumnResizedEventArgs"/>
        /// </summary>
        /// <param name="column">The Column associated with the event.</param>
        /// <param name="uiAction">The UI Action that caused the Resized event to fire.</param>
        public ColumnResizedEventArgs(UltraListViewColumnBase column, ColumnResizingUIAction uiAction)
            : base(column)
        {
            this.uiAction = uiAction;
        }

        /// <summary>
        /// UIAction that caused the ColumnResized event to fire
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public ColumnResizingUIAction UIAction
        {        
            get
            {
                return this.uiAction;
            }       
        }
    }

    /// <summary>
    /// Summary description for EditErrorEventArgs.
    /// </summary>
    [ System.Runtime.InteropServices.ComVisible(true) ]
    public class EditErrorEventArgs : CancelableItemEventArgs
    {
        /// <summary>
        /// Defaults to false, so the editor keeps the failed text unless a handler asks to restore
        /// the value.
        /// </summary>
        private bool restoreOriginalValue;
        /// <summary>
        /// Defaults to true, so a failed conversion keeps the user in edit mode unless a handler
        /// turns this off.
        /// </summary>
        private bool stayInEditMode = true;
        private bool displayMessageBox = true;
        private string errorText;
        private EmbeddableEditorBase editor;

        /// <summary>
        /// Initialializes a <see cref="EditErrorEventArgs"/>
        /// </summary>
        /// <param name="item">Item associated with the event</param>
        /// <param name="errorText">Error text to display in the message box.</param>
        /// <param name="editor">The editor associated with the item.</param>
        /// <seealso cref="Editor"/>
        public EditErrorEventArgs(UltraListViewItem item, string errorText, EmbeddableEditorBase editor)
            : base(item)
        {
            this.errorText = errorText;
            this.editor = editor;
        }

        /// <summary>
        /// Returns or sets a value that determines whether to restore the original pre-editing value. The default is false.
        /// </summary>
        public bool RestoreOriginalValue
        {
            get { return this.restoreOriginalValue; }
            set { this.restoreOriginalValue = value; }
        }

        /// <summary>
        /// Returns or sets a value indicating whether the user is returned to edit mode. If True, the active editor is 
        /// left in edit mode. This value indicates to the caller whether the exit edit procedure (such as the EditError event) was canceled. 
        /// The default is True.
        /// </summary>
        public bool StayInEditMode
        {
            get { return this.stayInEditMode; }
            set { this.stayInEditMode = value; }
        }

        /// <summary>
        /// Returns or sets the text of an error message.
        /// </summary>
        public string ErrorText
        {
            get
            {
                if (this.errorText == null)
                    return string.Empty;
                else
                    return this.errorText;
            }
            set
            {
                this.errorText = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether a message box is displayed if an error has occurred during edit mode.
        /// True if a message box is displayed when an error occurs. Otherwise, False. The default is True
        /// </summary>
        public bool DisplayMessageBox
        {
            get { return this.displayMessageBox; }
            set { this.displayMessageBox = value; }
        }


        internal bool DisplayMessageBoxResolved 
        {
            // A message box is shown only when one is wanted and there is text to put in it. For
            // example, with DisplayMessageBox true and ErrorText empty, no box appears.
            get { return this.DisplayMessageBox == true && this.ErrorText.Length > 0; }
        }

        /// <summary>
        ///  Returns the editor for which the edit failed.
        /// </summary>
        /// <remarks>
        /// <p class="body">This property returns the editor for which the edit failed.
        /// This is useful if you want to refer to the editor to see what caused the edit error.</p>
        /// </remarks>
        public EmbeddableEditorBase Editor
        {
            get
            {
                return this.editor;
            }
        }
    }

    /// <summary>
    /// Summary description for ColumnSortingEventArgs.
    /// </summary>
    [ System.Runtime.InteropServices.ComVisible(true) ]
    public class ColumnSortingEventArgs : CancelableColumnEventArgs
    {
        private Sorting newValue;

        /// <summary>
        /// Initialializes a <see cref="ColumnSortingEventArgs"/>
        /// </summary>
        /// <param name="column">The Column associated with the event.</param>
        /// <param name="newValue">The sortig direction of the column that will result from this event.</param>
        public ColumnSortingEventArgs(UltraListViewColumnBase column, Sorting newValue)
            : base(column)
        {
            // Handlers may replace this sort direction, so the caller must read NewValue back
            // after the event.
            this.newValue = newValue;    
        }

        /// <summary>
        /// Returns or sets the value of the column's sort orientation
        /// </summary>
        public Sorting NewValue
        {    
            get
            {
        
                return this.newValue;
            }
            set 
            {
                this.newValue = value;
            }
        }
    }

    /// <summary>
    /// Summary description for ColumnSortedEventArgs.
    /// </summary>
    [ System.Runtime.InteropServices.ComVisible(true) ]
    public class ColumnSortedEventArgs : ColumnEventArgs
    {
        /// <summary>
        /// Initialializes a <see cref="ColumnSortedEventArgs"/>
        /// </summary>
        /// <param name="column">The Column associated with the event.</param>
        public ColumnSortedEventArgs(UltraListViewColumnBase column)
            : base(column)
        { }
    }

    #endregion // Other Event Args
}
