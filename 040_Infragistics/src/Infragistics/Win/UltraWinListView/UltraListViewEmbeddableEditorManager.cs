/*
 * Manages in-place editing of list view items. It creates one shared editor of each kind on first
 * use and picks one from a column's data type. It also turns the editor's enter, exit and key
 * events into the list view's editing events, which it raises through the control's EventManager.
 * The edited item and the edit phase are set in OnBeforeEnterEditMode and cleared in
 * OnBeforeExitEditMode. HookEditorEvents(editor, true) must run before the editor enters edit
 * mode, because the handlers unhook the editor again on a cancelled entry or after exit. A
 * mouse-started edit is delayed by a timer until the double-click interval has passed. A double
 * click cancels it.
 */
#region Using directives

using System;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using System.ComponentModel;

#endregion // Using directives
using System.Security.Permissions;

namespace Infragistics.Win.UltraWinListView
{
    /// <summary>
    /// Definition: A separate class that manages the edits in progress on a UltraListView control.
    /// </summary>
    internal class UltraListViewEmbeddableEditorManager
    {
        #region Member variables

        /// <summary>
        /// The owning control. Its ActiveItem is taken as the item being edited and its
        /// EventManager raises every editing event. Its DoubleClick is subscribed in the
        /// constructor and unsubscribed in OnDispose.
        /// </summary>
        private UltraListView listView;

        /// <summary>
        /// Item whose edit is in progress. IsInEditMode is true exactly while this is non-null. It
        /// is set only when ItemEnteringEditMode is not cancelled. It is cleared when an exit goes
        /// through or an entry is cancelled.
        /// </summary>
        private UltraListViewItem editModeItem;

        /// <summary>
        /// Starts as the enum default and moves NotInEditMode to EnteringEditMode to InEditMode and
        /// back, as the enter and exit handlers run.
        /// </summary>
        private EditModePhase editModePhase;

        /// <summary>
        /// Read and written through EnterEditModeByMousePending so that the timer is created and
        /// destroyed with it. Only the timer tick writes the field directly.
        /// </summary>
        private bool enterEditModeByMousePending;
        /// <summary>
        /// The editor fields are created lazily by the private properties below and shared by every
        /// item and column. OnDispose disposes and nulls them.
        /// </summary>
        private EditorWithText editorWithText;
        private EditorWithCombo editorWithCombo;
        private DateTimeEditor dateTimeEditor;

        private CheckEditor	checkEditor;
        private ColorPickerEditor colorPickerEditor;
        private EmbeddableImageRenderer imageRenderer;

        /// <summary>
        /// Non-null only while a mouse-started edit is pending. DestroyEditModeTimer is the one
        /// place that releases it.
        /// </summary>
        private Timer editModeTimer;
        /// <summary>
        /// Cleared on every mouse down and every double click.
        /// </summary>
        private bool canEnterEditModeOnNextMouseUp;

        #endregion // Member variables

        #region Constructor

        /// <summary>
        /// Subscribes to DoubleClick so a double click can cancel a pending mouse-started edit.
        /// OnDispose undoes this.
        /// </summary>
        internal UltraListViewEmbeddableEditorManager(UltraListView listView)
        {
            this.listView = listView;

            this.listView.DoubleClick += new EventHandler(this.OnListViewDoubleClick);
        }

        #endregion // Constructor

        #region Properties

        #region Control

        internal UltraListView Control
        {
            get { return this.listView; }
        }

        #endregion // Control

        #region EditModeItem

        internal UltraListViewItem EditModeItem
        {
            get { return this.editModeItem; }
        }

        #endregion // EditModeItem

        #region IsInEditMode

        internal bool IsInEditMode
        {
            get { return null != this.editModeItem; }
        }

        #endregion // IsInEditMode
        
        #region EditModePhase

        internal EditModePhase EditModePhase
        {
            get { return this.editModePhase; }
        }

        #endregion // EditModePhase

        #region CanEnterEditModeOnNextMouseUp
        /// <summary>
        /// Gets or sets whethe a mouse up click can initiate edit mode
        /// </summary>
        internal bool CanEnterEditModeOnNextMouseUp
        {
            get { return canEnterEditModeOnNextMouseUp; }
            set { canEnterEditModeOnNextMouseUp = value; }
        }
        #endregion //CanEnterEditModeOnNextMouseUp

        #region EnterEditModeByMousePending
        /// <summary>
        /// Setting true discards any running timer and starts a fresh one. Its interval is the
        /// system double-click time, for example 500 ms, so a second click within that window can
        /// still cancel the edit. Setting false destroys the timer without entering edit mode.
        /// </summary>
        internal bool EnterEditModeByMousePending
        {
            get { return this.enterEditModeByMousePending; }
            set 
            {
                this.enterEditModeByMousePending = value;

                if (this.enterEditModeByMousePending)
                {
                    this.DestroyEditModeTimer();

                    this.editModeTimer = Infragistics.Win.Utilities.CreateTimer();
                    this.editModeTimer.Interval = SystemInformation.DoubleClickTime;
                    this.editModeTimer.Tick += new EventHandler(OnEditModeTimerTick);
                    this.editModeTimer.Enabled = true;
                }
                else
                    this.DestroyEditModeTimer();
            }
        }

        #endregion // EnterEditModeByMousePending

        #region EditorWithText

        /// <summary>
        /// Each of these editor properties creates its editor on first read and returns the same
        /// instance afterwards. Reading one therefore allocates, which is why OnDispose tests the
        /// fields and not the properties.
        /// </summary>
        private EditorWithText EditorWithText
        {
            get 
            {
                if (null == this.editorWithText)
                    this.editorWithText = new EditorWithText();

                return this.editorWithText;
            }
        }

        #endregion // EditorWithText

        #region EditorWithCombo

        private EditorWithCombo EditorWithCombo
        {
            get 
            {
                if (null == this.editorWithCombo)
                    this.editorWithCombo = new EditorWithCombo();

                return this.editorWithCombo;
            }
        }

        #endregion // EditorWithCombo

        #region DateTimeEditor

        private DateTimeEditor DateTimeEditor
        {
            get 
            {
                if (null == this.dateTimeEditor)
                    this.dateTimeEditor = new DateTimeEditor();

                return this.dateTimeEditor;
            }
        }

        #endregion // DateTimeEditor

        #region CheckEditor

        private CheckEditor CheckEditor
        {
            get 
            {
                if (null == this.checkEditor)
                    this.checkEditor = new CheckEditor();

                return this.checkEditor;
            }
        }


        #endregion // CheckEditor

        #region ColorPickerEditor

        private ColorPickerEditor ColorPickerEditor
        {
            get 
            {
                if (null == this.colorPickerEditor)
                    this.colorPickerEditor = new ColorPickerEditor();

                return this.colorPickerEditor;
            }
        }

        #endregion // ColorPickerEditor

        #region ImageRenderer

        private EmbeddableImageRenderer ImageRenderer
        {
            get 
            {
                if (null == this.imageRenderer)
                    this.imageRenderer = new EmbeddableImageRenderer();

                return this.imageRenderer;
            }
        }

        #endregion // ImageRenderer

        #endregion // Properties

        #region Methods


        #region HookEditorEvents

        /// <summary>
        /// A null editor is ignored. Unhooking builds fresh delegates, which still removes the
        /// earlier handlers because delegates with the same target and method compare equal.
        /// </summary>
        internal void HookEditorEvents(EmbeddableEditorBase editor, bool hook )
        {
            if ( editor == null )
                return;

            if ( hook )
            {
                editor.BeforeEnterEditMode	+= new CancelEventHandler(OnBeforeEnterEditMode);
                editor.AfterEnterEditMode	+= new EventHandler(OnAfterEnterEditMode);
                editor.BeforeExitEditMode	+= new BeforeExitEditModeEventHandler(OnBeforeExitEditMode);
                editor.AfterExitEditMode	+= new EventHandler(OnAfterExitEditMode);

                // Key events are passed on to the list view so the control's own key handling sees
                // keys typed into the editor.
                editor.KeyDown		+= new KeyEventHandler(OnKeyDown);
                editor.KeyPress		+= new KeyPressEventHandler(OnKeyPress);
                editor.KeyUp		+= new KeyEventHandler(OnKeyUp);

                editor.ValueChanged += new EventHandler( this.OnValueChanged );
            }
            else
            {
                editor.BeforeEnterEditMode	-= new CancelEventHandler(OnBeforeEnterEditMode);
                editor.AfterEnterEditMode	-= new EventHandler(OnAfterEnterEditMode);
                editor.BeforeExitEditMode	-= new BeforeExitEditModeEventHandler(OnBeforeExitEditMode);
                editor.AfterExitEditMode	-= new EventHandler(OnAfterExitEditMode);

                editor.KeyDown		-= new KeyEventHandler(OnKeyDown);
                editor.KeyPress		-= new KeyPressEventHandler(OnKeyPress);
                editor.KeyUp		-= new KeyEventHandler(OnKeyUp);

                editor.ValueChanged -= new EventHandler( this.OnValueChanged );
            }
        }

        #endregion //HookEditorEvents

        internal void OnListViewMouseDown(MouseEventArgs e)
        {
            // if we are in edit mode and the click is in the edit item 
            // then don't cancel the edits.
            //
            this.canEnterEditModeOnNextMouseUp = false;

            // A point over empty space gives a null item, which ends the current edit just as a
            // click on a different item does.
            UltraListViewItem item = this.listView.ItemFromPoint(new Point(e.X, e.Y));

            if ( item == null ||
                item != this.EditModeItem )
            {
                // end the edits on the item currently in edit mode
                //
                if ( this.EditModeItem != null )
                    this.EditModeItem.EndEdit( false );
            }
        }


        #region OnListViewDoubleClick

        private void OnListViewDoubleClick(object sender, EventArgs e)
        {
            // Going through the property destroys the timer, so a double click does not also start
            // an edit once the double-click time has passed.
            this.EnterEditModeByMousePending = false;
            this.CanEnterEditModeOnNextMouseUp = false;
        }

        #endregion //OnListViewDoubleClick


        #region Editor event handling routines

        #region OnKeyDown

        internal void OnKeyDown(object sender, KeyEventArgs e)
        {
            UltraListView listView = this.Control;
            // Each key handler simply forwards its arguments to the matching internal handler on
            // the control.
            listView.InternalOnKeyDown(e);
        }

        #endregion //OnKeyDown	

        #region OnKeyPress

        internal void OnKeyPress(object sender, KeyPressEventArgs e)
        {
            UltraListView listView = this.Control;
            listView.InternalOnKeyPress(e);
        }

        #endregion // OnKeyPress

        #region OnKeyUp

        internal void OnKeyUp(object sender, KeyEventArgs e)
        {
            UltraListView listView = this.Control;
            listView.InternalOnKeyUp(e);
        }

        #endregion //OnKeyUp	

        #region OnValueChanged
        private void OnValueChanged(object sender, EventArgs e)
        {
            EmbeddableEditorBase editor = sender as EmbeddableEditorBase;
            UltraListView listView = this.Control;

            if ( editor != null )
            {
                
            }
        }

        #endregion //OnValueChanged

        #region OnBeforeEnterEditMode

        /// <summary>
        /// Raises ItemEnteringEditMode for the active item and copies the listener's Cancel back to
        /// the editor's arguments. The finally block sets the state either way. If a listener
        /// throws, entered stays false, so the state resets to NotInEditMode just as for a cancel.
        /// </summary>
        internal void OnBeforeEnterEditMode(object sender, System.ComponentModel.CancelEventArgs e)
        {
            EmbeddableEditorBase editor = sender as EmbeddableEditorBase;
            UltraListView listView = this.Control;

            if ( editor != null && 
                 listView != null )
            {
                bool entered = false;

                UltraListViewItem item = null;
                try
                {
                    // The phase reads EnteringEditMode while listeners run, so code they call can
                    // tell an entry is underway.
                    this.editModePhase = EditModePhase.EnteringEditMode;

                    item = listView.ActiveItem;

                    ItemEnteringEditModeEventArgs args =
                        new ItemEnteringEditModeEventArgs(item);

                    // fire the ItemEnteringEditMode event
                    //
                    listView.EventManager.FireEvent(UltraListViewEventIds.ItemEnteringEditMode, args);

                    e.Cancel = args.Cancel;

                    // set the flag based on the value of the Cancel property
                    //
                    entered = !e.Cancel;
                }

                finally
                {
                    if ( entered )
                    {
                        this.editModeItem = item;
                        this.editModePhase = EditModePhase.InEditMode;
					}
                    else													
                    {
                        // A refused entry detaches the shared editor, so its later events stop
                        // reaching this manager until it is hooked again.
                        this.HookEditorEvents(editor, false);
                        this.editModeItem = null;
                        this.editModePhase = EditModePhase.NotInEditMode;
                    }
                }
            }
        }

        #endregion // OnBeforeEnterEditMode	

        #region OnAfterEnterEditMode

        /// <summary>
        /// Runs after the editor is in edit mode. It raises ItemEnteredEditMode for the active item
        /// and then reports the InEditMode state change to the control.
        /// </summary>
        internal void OnAfterEnterEditMode(object sender, System.EventArgs e)
        {
            EmbeddableEditorBase editor = sender as EmbeddableEditorBase;
            UltraListView listView = this.Control;

            if ( editor != null && 
                 listView != null )
            {
                UltraListViewItem item = listView.ActiveItem;

                ItemEnteredEditModeEventArgs args =
                    new ItemEnteredEditModeEventArgs(item);

                // fire the ItemEnteredEditMode event
                //
                listView.EventManager.FireEvent(UltraListViewEventIds.ItemEnteredEditMode, args);

                // make sure the item state is set
                //
                listView.OnItemStateChange(item, ItemStates.InEditMode);
            }
        }

        #endregion // OnAfterEnterEditMode	

        #region OnBeforeExitEditMode

        /// <summary>
        /// Raises ItemExitingEditMode, seeded with the editor's ApplyChanges. If a listener
        /// cancels, editing continues with all text selected. Otherwise, when changes apply, the
        /// editor value is converted and stored on the item. A failed conversion raises EditError,
        /// which can keep the editor open. When changes are not applied, the state is simply
        /// cleared.
        /// </summary>
        internal void OnBeforeExitEditMode(object sender, BeforeExitEditModeEventArgs e)
        {
            EmbeddableEditorBase editor = sender as EmbeddableEditorBase;
            UltraListView listView = this.Control;

            if ( editor != null && 
                 listView != null )
            {
                bool exited = false;

                // get a handle to the item
                //
                UltraListViewItem ultraListViewItem = listView.ActiveItem;

                ItemExitingEditModeEventArgs exitingArgs =
                    new ItemExitingEditModeEventArgs(ultraListViewItem );

                try
                {

                    // initialize the args's ApplyChange property to match
                    // the one passed in to us
                    //
                    exitingArgs.ApplyChanges = e.ApplyChanges;

                    // fire the ItemExitingEditMode event
                    //
                    listView.EventManager.FireEvent(UltraListViewEventIds.ItemExitingEditMode, exitingArgs);

                    // set the cancel flag of the argument 
                    // based on the user setting the Cancel flag
                    //
                    e.Cancel = exitingArgs.Cancel;

                    // if the editing of the item is to be cancelled
                    // just return. Nothing else needs to be done because nothing has changed
                    //
                    if ( e.Cancel )	
                    {
                        // Here the flag is true only when the exit was cancelled. The finally
                        // block then just marks child elements dirty and leaves editModeItem and
                        // the phase as they were.
                        exited = true;

                        // If the BeforeExitEditMode is canceled, we need to reset the selection
                        // to make sure it highlights all the text.
                        //
                        if (editor.CanFocus)
                        {
                            editor.Focus();
                        }

                        // Editors without selectable text, such as a check editor, skip the
                        // reselection.
                        if (editor.SupportsSelectableText)
                        {
                            // try to position at the start
                            editor.SelectionStart = 0;

                            // select the full text
                            editor.SelectionLength = editor.CurrentEditText.Length;
                        }
                    }
                }
                finally
                {
                    if ( exited )
                    {
                        listView.UIElement.DirtyChildElements(true);
                    }
                    else
                    {
                        // Stays true unless EditError asks to stay in edit mode. It decides
                        // whether the edit state is cleared below.
                        bool exitedReally = true;

                        // only try to set Value the editor has a valid value.
                        // Don't worry about IsDirty because if the value is 
                        // correct I will set it anyway
                        //
                        if ( exitingArgs.ApplyChanges )
                        {
                            UltraListViewColumnBase column = this.listView.MainColumn;

                            object newValue;
                                
                            // An invalid editor passes null on to ValueToDataValue instead of its
                            // raw value.
                            if (editor.IsValid)
                                newValue = editor.Value;
                            else
                                newValue = null;

                            object dataValue = editor.ValueToDataValue(newValue, (EmbeddableEditorOwnerBase)this.listView.ItemSettings.EditorOwner, 
                                this.editModeItem);

                            // Any null result from the conversion counts as a failed edit, so the
                            // item's value is not overwritten with null.
                            if (dataValue == null)
                            {

                                // The message comes from a resource string with the editor's
                                // current text passed as its argument.
                                EditErrorEventArgs errorArgs = 
                                                                new EditErrorEventArgs(
                                                    this.editModeItem, 
                                    Shared.cq.GetString("EditErrorEventMessageBoxText", editor.CurrentEditText),
                                    editor);

                                listView.EventManager.FireEvent(UltraListViewEventIds.EditError, errorArgs);
							
                                // DisplayMessageBoxResolved also requires non-empty ErrorText, so
                                // a listener can clear the text to suppress the box.
                                if ( errorArgs.DisplayMessageBoxResolved )
                                {
                                    Infragistics.Win.UltraMessageBox.UltraMessageBoxManager.Show(
                                        errorArgs.ErrorText,
                                        Shared.cq.GetString("EditErrorEventMessageBoxTitle"),
                                        MessageBoxButtons.OK,
                                        MessageBoxIcon.Asterisk);
                                }

                                if ( errorArgs.RestoreOriginalValue )
                                {
                                    // The item value has not yet been written in this exit, so
                                    // this puts the pre-edit value back into the editor.
                                    editor.Value = this.editModeItem.Value;
                                }

                                if ( errorArgs.StayInEditMode &&
                                    editor.SupportsSelectableText )
                                {
                                    // try to position at the start
                                    editor.SelectionStart = 0;

                                    // select the full text
                                    editor.SelectionLength = editor.CurrentEditText.Length;
                                }

                                // StayInEditMode defaults to true, so unless a listener changes
                                // it, a failed conversion cancels the exit. The editor is
                                // refocused and the elements are rebuilt and repainted. For
                                // example, if the text cannot be converted, editing simply
                                // continues.
                                if ( errorArgs.StayInEditMode )
                                {
                                    exitedReally = false;
                                    e.Cancel = true;
                                    if ( editor.CanFocus  )
                                    {
                                        editor.Focus();
                                    }

                                    listView.UIElement.DirtyChildElements(false);
                                    listView.UIElement.VerifyChildElements();
                                    listView.Refresh();
                                }
                            }
                            else
                            {
                                // Conversion succeeded. The converted value is written to the item
                                // before the exit finishes.
                                this.editModeItem.Value = dataValue;
                            }
                        }

                        if ( exitedReally )
                        {
                            // The exit goes through. The item leaves edit mode whether or not
                            // changes were applied.
                            this.editModeItem = null;
                            this.editModePhase = EditModePhase.NotInEditMode;
                        }
                    }
                }
            }
        }

        #endregion // OnBeforeExitEditMode	

        #region OnAfterExitEditMode

        /// <summary>
        /// Detaches the editor first, then raises ItemExitedEditMode and reports the state change.
        /// It marks the layout dirty so the edited item is repositioned and redrawn.
        /// </summary>
        internal void OnAfterExitEditMode(object sender, System.EventArgs e)
        {
            EmbeddableEditorBase editor = sender as EmbeddableEditorBase;
            UltraListView listView = this.Control;

            if ( editor != null && 
                 listView != null )
            {
                this.HookEditorEvents(editor, false);


                // get a handle to the item
                //
                UltraListViewItem item = listView.ActiveItem;

                // The edited text may differ in length, so the item's text size version is
                // invalidated to force it to be measured again.
                item.versionNumbers.DirtyVersionNumber(ref item.versionNumbers.TextSizeVersion);

                ItemExitedEditModeEventArgs exitedArgs =
                    new ItemExitedEditModeEventArgs(item);

                // fire the ItemExitedEditMode event
                //
                listView.EventManager.FireEvent(UltraListViewEventIds.ItemExitedEditMode, exitedArgs);

                // make sure the item state is set
                //
                listView.OnItemStateChange(item, ItemStates.InEditMode);

                // Dirty the child elements so that the subitem will reposition and the editor
                // will be borrowed.
                listView.UIElement.DirtyChildElements(true);
            }
        }

        #endregion // OnAfterExitEditMode	

		#endregion // Editor event handling routines

        #region BeginEdit

        /// <summary>
        /// Enters the editing mode of the currently active item.
        /// </summary>
        /// <remarks>
        /// <para class="body">
        /// Nothing happens when there is no active item.
        /// </para>
        /// </remarks>
        /// <seealso cref="UltraListView.ActiveItem"/>
        public void BeginEdit()
        {
            // Does nothing without an active item. Otherwise the item's helper starts the edit,
            // and the handlers above then fire.
            UltraListViewItem item = this.listView.ActiveItem;

            if (item != null)
                item.BeginEditHelper(true);
        }

        #endregion // BeginEdit	 

        #region OnDispose

        /// <summary>
        /// Unsubscribes from the control and destroys any pending timer. It disposes only the
        /// editors that were actually created, reading the fields so no new editor is allocated
        /// during disposal.
        /// </summary>
        internal void OnDispose()
        {
            this.listView.DoubleClick -= new EventHandler(this.OnListViewDoubleClick);

            this.DestroyEditModeTimer();

            if (null != this.editorWithText)
            {
                this.editorWithText.Dispose();
                this.editorWithText = null;
            }

            if (null != this.editorWithCombo)
            {
                this.editorWithCombo.Dispose();
                this.editorWithCombo = null;
            }

            if (null != this.dateTimeEditor)
            {
                this.dateTimeEditor.Dispose();
                this.dateTimeEditor = null;
            }

            if (null != this.checkEditor)
            {
                this.checkEditor.Dispose();
                this.checkEditor = null;
            }
            
            if (null != this.colorPickerEditor)
            {
                this.colorPickerEditor.Dispose();
                this.colorPickerEditor = null;
            }

            if (null != this.imageRenderer)
            {
                this.imageRenderer.Dispose();
                this.imageRenderer = null;
            }
        }

        #endregion // OnDispose	

        #region GetEditor

        /// <summary>
        /// Returns the embeddable editor to be used for the specified column.
        /// </summary>
        /// <param name="column">Column for which an editor is to be resolved.</param>
        /// <returns>The embeddable editor to be used for the specified column.</returns>
        /// <seealso cref="UltraListView.ItemSettings"/>
        /// <seealso cref="EditorWithText"/>
        /// <seealso cref="EditorWithCombo"/>
        /// <seealso cref="DateTimeEditor"/>
        /// <seealso cref="CheckEditor"/>
        /// <seealso cref="ColorPickerEditor"/>
        public EmbeddableEditorBase GetEditor(UltraListViewColumnBase column)
        {
            // The checks run in a fixed order and type matches win over ValueList. A bool or
            // CheckState column gets CheckEditor. A DateTime column gets DateTimeEditor even when
            // it has a ValueList. Any type assignable to Image, such as Bitmap, gets the image
            // renderer.
            if (column == null)
                throw new ArgumentNullException("column");

            // we hold onto the default editors once created since
            // they are light weight.
            //
            EmbeddableEditorBase editor = null;

            Type dataType = column.DataType;
            
            if (dataType == typeof(DateTime))
                editor = this.DateTimeEditor;
            else if (dataType == typeof(System.Drawing.Color))
                editor = this.ColorPickerEditor;
            else if (dataType == typeof(bool) || dataType == typeof(CheckState))
                editor = this.CheckEditor;
            else if (typeof(System.Drawing.Image).IsAssignableFrom(dataType))
                editor = this.ImageRenderer;
            
            // Every other data type gets a combo editor when the column has a ValueList, and a
            // text editor otherwise.
            if (editor == null)
            {
                if (column.ValueList != null)
                    editor = this.EditorWithCombo;
                else
                    editor = this.EditorWithText;
            }

            return editor;
        }

        #endregion //GetEditor		

        #region OnEditModeTimerTick
        /// <summary>
        /// Fires after the double-click time with no intervening double click or mouse down
        /// cancelling it. The flag is cleared before BeginEdit, and the timer is destroyed
        /// afterwards, so each timer starts at most one edit.
        /// </summary>
        private void OnEditModeTimerTick(object sender, EventArgs e)
        {
            if (this.EnterEditModeByMousePending)
            {
                this.enterEditModeByMousePending = false;
                this.BeginEdit();
            }

            this.DestroyEditModeTimer();
        }
        #endregion //OnEditModeTimerTick

        #region DestroyEditModeTimer
        /// <summary>
        /// Does nothing when no timer exists. Otherwise it detaches the tick handler before
        /// disposing, so a disposed timer cannot call back, and nulls the field.
        /// </summary>
        private void DestroyEditModeTimer()
        {
            if (null != this.editModeTimer)
            {
                this.editModeTimer.Tick -= new EventHandler(OnEditModeTimerTick);
                this.editModeTimer.Dispose();
                this.editModeTimer = null;
            }
        }
        #endregion //DestroyEditModeTimer


        #endregion // Methods
    }
}
