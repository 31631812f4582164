/*
 * A WPF editor that lays out one input control per index field of a batch, document or page node,
 * or per sub-field of a table field, in a grid, and writes what the user types back into the Field
 * objects. Set stores the node, picks the indexing type's descriptors and field collection, and
 * PrivateSet calls Create to rebuild the grid. Edits return through ReadValue when a control loses
 * focus or Enter is pressed, then SetFieldValue and Validate; SetFieldValue also broadcasts
 * "UpdateFieldsetUIs" so other live instances showing the same field refresh it through OnEvent.
 * All instances share static state: the _fieldsets registry, the input-disabled flag, the Current
 * fieldset, cached styles and icons, and the drag source. The isRefreshing flag stops handlers
 * from re-entering while the grid is rebuilt or values are read back.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using System.Threading;
using System.Windows;
using System.Windows.Automation;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using IDRSNET;
using IPSx.Api;
using IPSxControls;
using IPSxControls.Fields;
using IPSxCore;
using IPSxCore.Expression;
using IPSxCore.Extensions;
using IPSxServiceApi;
using WPFLocalizeExtension.Engine;
using Binding=System.Windows.Data.Binding;
using BooleanToVisibilityConverter=System.Windows.Controls.BooleanToVisibilityConverter;
using Button=System.Windows.Controls.Button;
using ComboBox=System.Windows.Controls.ComboBox;
using DateControl=IPSxControls.DateControl;
using DatePicker=System.Windows.Controls.DatePicker;
using IEventListener=IPSx.Api.IEventListener;
using IIPSxField=IPSx.Api.IPSxField;
using Image=System.Windows.Controls.Image;
using Label=System.Windows.Controls.Label;
using ListControl=IPSxControls.ListControl;
using Log=IPSxCore.Log;
using NavigationCommands=IPSxControls.NavigationCommands;
using Rectangle=System.Windows.Shapes.Rectangle;
using RichTextBox=System.Windows.Controls.RichTextBox;
using TextBox=System.Windows.Controls.TextBox;
using Timer=IPSxCore.Timer;
using ToolTip=System.Windows.Controls.ToolTip;
using ToolTipEventArgs=System.Windows.Controls.ToolTipEventArgs;
using Zone=IPSxCore.Zone;

namespace IPSxDesigner
{
    public partial class FieldsetUI : EditableControl, IEventListener, IFieldsetUI
    {
        /// <summary>
        /// Shared by every instance and changed only through the IsInputDisabled setter, which
        /// pushes it to each registered fieldset; the Loaded handler copies it into IsEnabled for
        /// instances that load later.
        /// </summary>
        private static bool _isInputDisabled = false;
        /// <summary>
        /// True for the nested fieldsets that CreateFieldset builds for Void (table) fields. When
        /// set, Create collapses TableHeader, UpdateDrop shows no insert marker, labels get no
        /// ToolsMenu, and GetImage asks the nearest FieldsetUI ancestor for the page image.
        /// </summary>
        public static readonly DependencyProperty IsSubChildProperty = DependencyProperty.Register("IsSubChild", typeof(bool), typeof(FieldsetUI), new FrameworkPropertyMetadata(false,
            FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));
        /// <summary>
        /// Changing this calls Refresh, which rebuilds the grid; AddRow then places rows 9 and
        /// later into a second block of four columns.
        /// </summary>
        public static readonly DependencyProperty IsTwoColumnsProperty = DependencyProperty.Register("IsTwoColumns", typeof(bool), typeof(FieldsetUI), new FrameworkPropertyMetadata(false,
            FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (o, e) => (o as FieldsetUI).OnTwoColumnChanged((bool)e.NewValue)));
        /// <summary>
        /// _rowCount counts AddRow calls since the last Clear, _row is the grid row given to the
        /// field being placed, and _column is 0 or 4, the first grid column of the current block;
        /// Clear resets all three.
        /// </summary>
        private int _rowCount = 0;
        private int _row = 0;
        private int _column = 0;
        /// <summary>
        /// When true, CreateLabel builds clickable Button labels even for sub-fields whose parent
        /// field is Void, which would otherwise get a plain Label.
        /// </summary>
        public static readonly DependencyProperty HasActionsPopupProperty = DependencyProperty.Register("HasActionsPopup", typeof(bool), typeof(FieldsetUI), new FrameworkPropertyMetadata(false,
            FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

        /// <summary>
        /// Registered under the name "IsSelectingText" and read through the IsSelectingText
        /// property; when true, values written into a TextBox go into SelectedText instead of
        /// replacing Text.
        /// </summary>
        public static readonly DependencyProperty AutoSelectProperty = DependencyProperty.Register("IsSelectingText", typeof(bool), typeof(FieldsetUI), new FrameworkPropertyMetadata(false,
            FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

        /// <summary>
        /// Read by SetField(string), which passes it as autoAdvance so focus moves to the next
        /// field after a value is written.
        /// </summary>
        public static readonly DependencyProperty AutoNextFieldProperty = DependencyProperty.Register("AutoNextField", typeof(bool), typeof(FieldsetUI), new FrameworkPropertyMetadata(false,
            FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

        /// <summary>
        /// Bindable two-way icon size; its default is 16.
        /// </summary>
        public static readonly DependencyProperty IconSizeProperty = DependencyProperty.Register("IconSize", typeof(double), typeof(FieldsetUI), new FrameworkPropertyMetadata(16D,
            FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

        /// <summary>
        /// _fields is the collection shown, null when no node is set. _descriptors is the indexing
        /// type's descriptor collection that the create, delete and reorder code edits; it stays
        /// null unless the node is a batch, document or page with fields, and those commands then
        /// do nothing.
        /// </summary>
        private FieldCollection _fields;
        private FieldDescriptorCollection _descriptors;
        /// <summary>
        /// While true, text-change, selection, property-change and focus handlers return early.
        /// Most callers save the old value and restore it afterwards instead of writing false, so
        /// an inner guard never clears an outer one.
        /// </summary>
        private bool isRefreshing = false;
        /// <summary>
        /// Validity of the focused field captured when it gained focus; OnKeyDown uses it on Enter
        /// to decide whether to overrule validation.
        /// </summary>
        private bool _wasValid = false;
        /// <summary>
        /// Synthetic field for the indexing-type selector row. Its descriptor name "IndexingTypes"
        /// is what Create searches the collection for and what Update(Field, Control)
        /// special-cases; the overrule and delete commands refuse it.
        /// </summary>
        private readonly Field fieldType = new Field(new FieldDescriptor("IndexingTypes") { Label = "Type" }, null);
        /// <summary>
        /// Maps each displayed Field to its editing control. Create fills it and Clear empties it;
        /// focus, update and read-back code look controls up here, so a field without an entry is
        /// treated as not shown in this fieldset.
        /// </summary>
        private readonly Dictionary<Field, System.Windows.Controls.Control> controls = new Dictionary<Field, System.Windows.Controls.Control>(10);
        /// <summary>
        /// Held weakly so the fieldset does not keep the node alive; the Node getter returns null
        /// once the node has been collected.
        /// </summary>
        private WeakReference _node = null;

        /// <summary>
        /// Static registry of live instances used by DisableInput, GetOwner, UnselectField,
        /// SetFocused and Clear. Entries are added at construction when storeInSet is true and
        /// again on Loaded, and removed on Unloaded, in the finalizer and, for nested table
        /// fieldsets, in Clear. Being a set, repeated adds are ignored.
        /// </summary>
        private static ISet<FieldsetUI> _fieldsets = new HashSet<FieldsetUI>();
        private readonly bool _storeInSet;
        private BitmapImage attachImageSource;

        /// <summary>
        /// Grid row where the drag insert marker sits, or -1 when it is hidden; HideInsertPoint
        /// does nothing at -1.
        /// </summary>
        private int _insertRow = -1;
        /// <summary>
        /// Styles shared by all instances. textBoxStyle is looked up again by every constructor;
        /// the others are looked up only while still null.
        /// </summary>
        private static Style textBoxStyle;
        private static Style draggableLabelStyle;
        private static Style hyperLinkStyle;
        private static Style calendarStyle;
        private static Style comboStyle;

        /// <summary>
        /// Last field and text handled by FieldPropertyChanged, so a repeated notification with
        /// unchanged text does not queue another validation. Clear resets _lastField.
        /// </summary>
        private string _lastValue;
        private Field _lastField;
        /// <summary>
        /// Shared margin for value controls, the indexing-type combo and the error line of
        /// tooltips.
        /// </summary>
        private static Thickness margin = new Thickness(4, 0, 4, 1);

        /// <summary>
        /// True when Create placed the indexing-type row above the fields; drag and drop code then
        /// subtracts one from row-based indexes to skip that row.
        /// </summary>
        private bool showIndexingType;
        /// <summary>
        /// Snapshot of field values by name, taken by SaveValues before the descriptor collection
        /// changes and written back by LoadValues, so fields rebuilt from the new descriptors keep
        /// their values.
        /// </summary>
        private Dictionary<string, object> _values;

        /// <summary>
        /// Offsets of the four grid columns in each block: attach indicator, label, value and icon.
        /// They are added to _column, so the second block in two-column mode uses columns 4 to 7.
        /// </summary>
        private static class Column
        {
            public const int Attached = 0;
            public const int Label = 1;
            public const int Value = 2;
            public const int Icon = 3;
        }

        /// <summary>
        /// Indexes into Icons. LoadIcons fills only the Mandatory and Warning slots, so slot None
        /// stays null.
        /// </summary>
        private static class Icon
        {
            public const uint None = 0;
            public const uint Mandatory = 1;
            public const uint Warning = 2;
        }

        /// <summary>
        /// Filled lazily by LoadIcons the first time PrivateSet runs while the Warning slot is
        /// still null.
        /// </summary>
        private static readonly ImageSource[] Icons = new ImageSource[3];

        /// <summary>
        /// Handles GlobalContext events. "UpdateFieldsetUIs" carries [sending fieldset, field,
        /// value] as sent by SetFieldValue; it is ignored when the array has fewer than three
        /// items, when this instance sent it, when field or value is null, or when the field is not
        /// shown here. Otherwise the field's control is refreshed from the field and true is
        /// returned; any other event name returns false.
        /// </summary>
        public bool OnEvent(string name, object parameter)
        {
            switch (name)
            {
                case "UpdateFieldsetUIs":
                    object[] array = parameter as object[];
                    if (array == null || array.Length <= 2)
                    {
                        return false;
                    }
                    FieldsetUI fieldsetUI = array[0] as FieldsetUI;
                    Field field = array[1] as Field;
                    object value = array[2];
                    if (Equals(fieldsetUI, this) || field == null || value == null)
                    {
                        return false;
                    }
                    if (!controls.Keys.Contains(field))
                    {
                        return false;
                    }
                    System.Windows.Controls.Control control = controls[field];
                    Update(field, control);
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Static event raised at the end of SetFocused(item, field) each time a non-null field
        /// becomes the focused one in any fieldset.
        /// </summary>
        public static event FocusChangedEventHandler FocusChangedEvent;

        /// <summary>
        /// The fieldset that last took focus, set in SetFocused and FocusItem; OnStaticAssignValue
        /// forwards zone assignments to it.
        /// </summary>
        public static FieldsetUI Current { get; private set; } = null;

        /// <summary>
        /// Setting applies the flag to every registered fieldset. While true, OnKeyDown swallows
        /// keys and the Validate methods skip reading values back from controls.
        /// </summary>
        public static bool IsInputDisabled
        {
            get => _isInputDisabled;
            set => DisableInput(value);
        }

        /// <summary>
        /// Static flags shared by all instances. IsCaretAtEnd puts the caret after written text,
        /// IsAcceptingTab is copied into each new TextBox's AcceptsTab, and IsScanning makes
        /// FieldPropertyChanged stop after table updates and makes Set skip copying fields to
        /// global variables.
        /// </summary>
        public static bool IsSetFocus { get; set; } = true;
        public static bool IsFocusOnFirstInvalid { get; set; } = true;
        public static bool IsCaretAtEnd { get; set; } = true;
        public static bool IsAcceptingTab { get; set; } = false;
        public static bool IsScanning { get; set; } = false;


        /// <summary>
        /// Returns at once when the value is unchanged; otherwise enables or disables every
        /// registered fieldset.
        /// </summary>
        private static void DisableInput(bool value)
        {
            if (value == IsInputDisabled) return;
            _isInputDisabled = value;
            foreach (FieldsetUI fieldset in _fieldsets)
            {
                fieldset.IsEnabled = !value;
            }
        }

        /// <summary>
        /// Returns the first registered fieldset whose _fields contains the field, or null for a
        /// null field or when none does. A nested table fieldset holds the sub-field collection, so
        /// a sub-field resolves to that nested fieldset.
        /// </summary>
        public static FieldsetUI GetOwner(Field field) => field != null ? _fieldsets.FirstOrDefault(f => f.Contains(field)) : null;

        private bool Contains(Field field) => _fields != null && _fields.Contains(field);

        /// <summary>
        /// Clears IsSelected on the first selected field of each registered fieldset; fieldsets
        /// with no fields are skipped.
        /// </summary>
        public static void UnselectField()
        {
            foreach (var fieldset in _fieldsets)
            {
                var selected = fieldset._fields?.FirstOrDefault(f => f.IsSelected);
                if (selected != null) selected.IsSelected = false;
            }
        }

        /// <summary>
        /// Turns a position among visible fields into a collection index, skipping deleted fields,
        /// fields without a descriptor and hidden ones. Example: [A, B hidden, C] with index 1: A
        /// drops it to 0, B is skipped, C drops it to -1 and 2 is returned. An index at or past the
        /// visible count gives -1; a negative index gives the first visible field.
        /// </summary>
        private static int GetFieldIndex(FieldCollection fields, int index)
        {
            for (int i = 0; i < fields.Count; i++)
            {
                if (fields[i].IsDeleted || fields[i].Descriptor == null || fields[i].Descriptor.IsHidden)
                {
                    continue;
                }
                if (--index < 0) return i;
            }
            return -1;
        }

        public bool IsSubChild
        {
            get => (bool)GetValue(IsSubChildProperty);
            set => SetValue(IsSubChildProperty, value);
        }

        public bool IsTwoColumns
        {
            get => (bool)GetValue(IsTwoColumnsProperty);
            set => SetValue(IsTwoColumnsProperty, value);
        }

        /// <summary>
        /// Rebuilds through Refresh; nothing happens while no node is set.
        /// </summary>
        private void OnTwoColumnChanged(bool value)
        {
            Refresh();
        }

        public bool HasActionsPopup
        {
            get => (bool)GetValue(HasActionsPopupProperty);
            set => SetValue(HasActionsPopupProperty, value);
        }

        public bool IsSelectingText
        {
            get => (bool)GetValue(AutoSelectProperty);
            set => SetValue(AutoSelectProperty, value);
        }

        public bool AutoNextField
        {
            get => (bool)GetValue(AutoNextFieldProperty);
            set => SetValue(AutoNextFieldProperty, value);
        }

        public double IconSize
        {
            get => (double)GetValue(IconSizeProperty);
            set => SetValue(IconSizeProperty, value);
        }

        /// <summary>
        /// For a nested table fieldset, the Void field whose current line is shown; null at the top
        /// level. The table commands, key gestures and header counter act on it.
        /// </summary>
        public Field Field { get; set; }

        /// <summary>
        /// Control holding focus in this fieldset; in a parent fieldset it is the nested FieldsetUI
        /// once SetFocused reports upwards.
        /// </summary>
        public System.Windows.Controls.Control FocusedItem { get; set; } = null;

        public Field FocusedField { get; private set; } = null;

        /// <summary>
        /// The setter runs Set, which detaches the old node and rebuilds the grid.
        /// </summary>
        public Node Node
        {
            get => _node?.Target as Node;
            set => Set(value);
        }

        public ItemWithFields FieldsSource => (Node?.Item as ItemWithFields);

        /// <summary>
        /// Falls back to the default document type when the node's item has no fields or no node is
        /// set.
        /// </summary>
        public IndexingType IndexingType => FieldsSource?.IndexingType ?? IndexingTypeCollection.DefaultDocumentType;

        public FieldsetUI() : this(null) { }
        public FieldsetUI(Field field) : this(field, true) { }

        /// <summary>
        /// Passing a field makes this instance show that field's sub-fields. With storeInSet false
        /// the instance is not registered now or on Loaded, though Unloaded still removes it.
        /// Resources and named XAML elements such as ToolsMenu come from InitializeComponent, so it
        /// runs before the style lookup and the ToolsMenu data context.
        /// </summary>
        public FieldsetUI(Field field, bool storeInSet)
        {
            FocusedItem = null;
            
            if (field != null)
            {
                Field = field;
                _fields = field.Fields;
            }
           
            InitializeComponent();
            InitializeStyles();
            SetCommandBindings();
            DataContext = this;
            if (ToolsMenu != null) ToolsMenu.DataContext = this;

            // Registering here and again on Loaded covers controls that are unloaded and loaded
            // again, since Unloaded removes the entry.
            if (storeInSet) _fieldsets.Add(this);
            _storeInSet = storeInSet;
            Loaded += (s, e) =>
            {
                if (!_storeInSet) return;
                _fieldsets.Add(this);
                IsEnabled = !_isInputDisabled;
            };
            Unloaded += (s, e) => _fieldsets.Remove(this);

            // Application.FindResource throws when the key is missing; a resource of another type
            // gives null, and Create then adds no attach indicator.
            attachImageSource = Application.Current.FindResource("MetroAttachImage") as BitmapImage;
        }

        /// <summary>
        /// FindResource throws when a key is missing, while TryFindResource returns null; a null
        /// combo style gives new ComboBoxes the default theme style.
        /// </summary>
        private void InitializeStyles()
        {
            textBoxStyle = FindResource("TextBoxFUIStyle") as Style;
            if (hyperLinkStyle == null) hyperLinkStyle = FindResource("SmallButtonBaseStyle") as Style;
            if (draggableLabelStyle == null) draggableLabelStyle = FindResource("LabelStyle") as Style;
            if (comboStyle == null) comboStyle = TryFindResource("FieldStyleComboBox") as Style;
            if (calendarStyle == null) calendarStyle = TryFindResource("CalendarStyle") as Style;
        }

        /// <summary>
        /// Routes field design commands, zone assignment and table navigation to this instance.
        /// Design commands are gated by HasDesignPermission, table commands by Field.FieldIndex and
        /// FieldCount.
        /// </summary>
        private void SetCommandBindings()
        {
            CommandBindings.Add(new CommandBinding(FieldsetCommands.CreateField, CreateFieldCmd_Executed, CreateField_CanExecute));
            CommandBindings.Add(new CommandBinding(FieldsetCommands.UpdateField, UpdateFieldCmd_Executed, UpdateField_CanExecute));
            CommandBindings.Add(new CommandBinding(FieldsetCommands.OverruleValidation, OverruleValidationCmd_Executed, OverruleValidation_CanExecute));
            CommandBindings.Add(new CommandBinding(FieldsetCommands.DeleteField, DeleteFieldCmd_Executed, DeleteField_CanExecute));

            CommandBindings.Add(new CommandBinding(ZoneCommands.AssignValue, OnAssignValue));
            CommandBindings.Add(new CommandBinding(FieldsetCommands.PreviousLine, PreviousLineCmd_Executed, PreviousLineCmd_CanExecute));
            CommandBindings.Add(new CommandBinding(FieldsetCommands.NextLine, NextLineCmd_Executed, NextLineCmd_CanExecute));
            CommandBindings.Add(new CommandBinding(FieldsetCommands.TableAddField, TableAddFieldCmd_Executed, TableAddFieldCmd_CanExecute));
            CommandBindings.Add(new CommandBinding(FieldsetCommands.TableInsertBefore, TableInsertBeforeCmd_Executed, TableInsertBeforeCmd_CanExecute));
            CommandBindings.Add(new CommandBinding(FieldsetCommands.TableInsertAfter, TableInsertAfterCmd_Executed, TableInsertAfterCmd_CanExecute));
            CommandBindings.Add(new CommandBinding(FieldsetCommands.TableDeleteField, TableDeleteFieldCmd_Executed, TableDeleteFieldCmd_CanExecute));
            CommandBindings.Add(new CommandBinding(FieldsetCommands.TableMoveUp, TableMoveUpCmd_Executed, TableMoveUpCmd_CanExecute));
            CommandBindings.Add(new CommandBinding(FieldsetCommands.TableMoveDown, TableMoveDownCmd_Executed, TableMoveDownCmd_CanExecute));
        }

        /// <summary>
        /// Removes the instance from the static registry when it is finalized.
        /// </summary>
        ~FieldsetUI()
        {
            _fieldsets.Remove(this);
        }

        /// <summary>
        /// Project-wide switch; when on, a dropped temporary zone becomes permanent and the target
        /// field gets the formula "Image.&lt;zone name&gt;".
        /// </summary>
        private static bool AutoCapture => Project.Current != null && Project.Current.AutoCapture;

        public bool HasDesignPermission { get; set; }

        private void CreateField_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = HasDesignPermission;
        }

        /// <summary>
        /// The new descriptor goes after the descriptor of the field passed as parameter, or of the
        /// focused field; with neither, null is passed on to AddAfter.
        /// </summary>
        public void CreateFieldCmd_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            FieldDescriptor other = null;

            Field field = e.Parameter as Field ?? FocusedField;
            if (field != null) other = field.Descriptor;

            CreateField(other);
        }

        private void UpdateField_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = FocusedField != null && HasDesignPermission;
        }

        /// <summary>
        /// After the dialog is confirmed, RefreshFields recreates the item's fields from the edited
        /// definition while keeping values by name, then the node is validated.
        /// </summary>
        public void UpdateFieldCmd_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            Field field = e.Parameter as Field ?? FocusedField;
            if (field == null) return;

            bool? result = FieldDialog.Edit(field.Descriptor);
            if (result != true) return;

            RefreshFields();
            Node?.Validate(false);
        }

        /// <summary>
        /// Allowed only for a focused field that is invalid, not read-only by descriptor, and not
        /// the indexing-type field.
        /// </summary>
        private void OverruleValidation_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            Field field = FocusedField;
            e.CanExecute = field != null && !field.Descriptor.IsReadOnly && !field.IsValid && field != this.fieldType;
        }

        /// <summary>
        /// After overruling, RemoveFocus reads the control back and validates the node so the new
        /// state shows.
        /// </summary>
        public void OverruleValidationCmd_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            Field field = FocusedField;
            if (field == null)
            {
                return;
            }

            field.OverruleValidation();

            System.Windows.Controls.Control item;
            if (controls.TryGetValue(field, out item))
            {
                RemoveFocus(item);
            }
        }

        private void DeleteField_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = FocusedField != null && FocusedField != fieldType && HasDesignPermission;
        }

        /// <summary>
        /// After confirmation, values are saved by name, the descriptor removed and values restored
        /// onto the rebuilt fields. FocusedField is cleared if it was the deleted field, then the
        /// grid is rebuilt and validated.
        /// </summary>
        public void DeleteFieldCmd_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (_descriptors == null) return;

            Field field = e.Parameter as Field ?? FocusedField;
            if (field == null) return;

            if (IPSxControls.CMessageBox.Show(String.Format(Babl.GetString("DeleteFieldQuestion"), field.Name), Babl.GetString("ConfirmDeleteTitle"),
                IPSxControls.eMessageBoxButton.YesNo, IPSxControls.eMessageBoxImage.Question, IPSxControls.eMessageBoxResult.None) !=
                IPSxControls.eMessageBoxResult.Yes) return;

            SaveValues();
            _descriptors.Remove(field.Descriptor);
            LoadValues();
            if (field == FocusedField) FocusedField = null;
            Refresh();
            Validate();
        }

        /// <summary>
        /// Appends a table line; the grid follows through FieldPropertyChanged on FieldCount or
        /// FieldIndex.
        /// </summary>
        private void TableAddFieldCmd_Executed(object sender, RoutedEventArgs e)
        {
            Field.AddFields();
        }

        private void TableMoveUpCmd_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = Field != null && Field.FieldIndex > 0;
        }

        private void TableMoveUpCmd_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (Field.FieldIndex < 1) return;
            var value = Field.Value as List<List<Field>>;
            if (value == null) return;
            var fields = value[Field.FieldIndex - 1];
            value[Field.FieldIndex - 1] = value[Field.FieldIndex];
            value[Field.FieldIndex] = fields;
            Field.Value = value;
            Field.FieldIndex--;
            UpdateTableHeader();
            UpdateTable();
        }

        private void TableMoveDownCmd_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = Field != null && Field.FieldIndex < Field.FieldCount - 1;
        }

        private void TableMoveDownCmd_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (Field.FieldIndex >= Field.FieldCount - 1) return;
            var value = Field.Value as List<List<Field>>;
            if (value == null) return;
            var fields = value[Field.FieldIndex + 1];
            value[Field.FieldIndex + 1] = value[Field.FieldIndex];
            value[Field.FieldIndex] = fields;
            Field.Value = value;
            Field.FieldIndex++;
            UpdateTableHeader();
            UpdateTable();
        }

        /// <summary>
        /// Previous-line, insert-before and move-up need a current line above index 0.
        /// </summary>
        private void PreviousLineCmd_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = Field != null && Field.FieldIndex > 0;
        }

        /// <summary>
        /// Steps back one line, then refreshes the "n/m" counter and rebuilds the grid for the new
        /// line.
        /// </summary>
        private void PreviousLineCmd_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (Field.FieldIndex < 1) return;
            Field.FieldIndex--;
            UpdateTableHeader();
            UpdateTable();
        }

        private void NextLineCmd_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = Field != null && Field.FieldIndex < Field.FieldCount - 1;
        }

        /// <summary>
        /// Steps forward one line; blocked on the last line, where FieldIndex equals FieldCount -
        /// 1.
        /// </summary>
        private void NextLineCmd_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (Field.FieldIndex >= Field.FieldCount - 1) return;
            Field.FieldIndex++;
            UpdateTableHeader();
            UpdateTable();
        }

        private void TableInsertBeforeCmd_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = Field != null && Field.FieldIndex > 0;
        }

        private void TableAddFieldCmd_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = Field != null;
        }

        private void TableInsertBeforeCmd_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (Field.FieldIndex < 1) return;
            int index = Field.FieldIndex;
            Field.AddFields();
            var value = Field.Value as List<List<Field>>;
            if (value == null) return;
            value.Insert(index, value[Field.FieldIndex]);
            value.RemoveAt(value.Count - 1);
            Field.Value = value;
            Field.FieldIndex = index;
            UpdateTableHeader();
            UpdateTable();
        }

        private void TableInsertAfterCmd_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = Field != null;
        }

        /// <summary>
        /// On the last line a plain AddFields appends after it. Otherwise the same relocation as
        /// insert-before is used with index FieldIndex + 1, so the new line lands right after the
        /// current one.
        /// </summary>
        private void TableInsertAfterCmd_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if(Field.FieldIndex == Field.FieldCount - 1)
                Field.AddFields();
            else
            {
                int index = Field.FieldIndex + 1;
                Field.AddFields();
                var value = Field.Value as List<List<Field>>;
                if (value != null)
                {
                    value.Insert(index, value[Field.FieldIndex]);
                    value.RemoveAt(value.Count - 1);
                }
                Field.Value = value;
                Field.FieldIndex = index;
            }
            UpdateTableHeader();
            UpdateTable();
        }

        private void TableDeleteFieldCmd_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            if (Field == null) return;
            e.CanExecute = Field.FieldCount > 0;
        }

        /// <summary>
        /// Deletes through the table field; when no line is left a blank one is added, so the table
        /// keeps at least one line.
        /// </summary>
        private void TableDeleteFieldCmd_Executed(object sender, RoutedEventArgs e)
        {
            Field.DeleteFields();
            if (Field.FieldCount == 0)
                Field.AddFields();
        }

        /// <summary>
        /// Opens the table tools menu anchored to this fieldset.
        /// </summary>
        private void TableToolsButton_Click(object sender, RoutedEventArgs e)
        {
            TableToolsMenu.PlacementTarget = this;
            TableToolsMenu.IsOpen = true;
        }

        /// <summary>
        /// Writes the zone's Value text into the focused field, or shows an error box when no field
        /// is focused. The parameter is cast straight to Zone. This path passes only the text; the
        /// location is set only by the drop path through SetField(Field, Zone).
        /// </summary>
        public void OnAssignValue(object sender, ExecutedRoutedEventArgs e)
        {
            Field field = FocusedField;
            if (field == null)
            {
                IPSxControls.CMessageBox.Show(Babl.GetString("SelectField"), "", IPSxControls.eMessageBoxButton.OK,
                    IPSxControls.eMessageBoxImage.Error, IPSxControls.eMessageBoxResult.None);
                return;
            }

            Zone zone = (Zone)e.Parameter;
            SetField(field, zone.Value);
        }

        /// <summary>
        /// Static entry point that forwards to the fieldset that last took focus; nothing happens
        /// when there is none.
        /// </summary>
        public static void OnStaticAssignValue(object sender, ExecutedRoutedEventArgs e)
        {
            FieldsetUI fieldsetUI = Current;
            fieldsetUI?.OnAssignValue(sender, e);
        }

        /// <summary>
        /// Focuses the first editable, invalid field in collection order; returns false when there
        /// is none or no fields are set.
        /// </summary>
        private bool FocusFirstInvalid()
        {
            Field field = _fields?.FirstOrDefault(f => f.IsEditable && !f.IsValid);
            if (field == null) return false;
            FocusField(field);
            return true;
        }

        private void FocusFirst()
        {
            if (!controls.Any()) return;
            var item = controls.First();
            FocusItem(item.Value, item.Key);
        }

        /// <summary>
        /// A click on the fieldset while nothing is focused moves focus to the first invalid field,
        /// or else to the first control; otherwise the fieldset itself takes focus.
        /// </summary>
        protected override void OnMouseDown(MouseButtonEventArgs e)
        {
            if (FocusedField == null && controls.Any())
            {
                if (!FocusFirstInvalid()) FocusFirst();
            }
            else
            {
                Focus();
            }

        }

        /// <summary>
        /// Enter reads back and validates the focused control, may overrule validation, then moves
        /// to the next field. Tab without Ctrl moves forward or, with Shift, back; Ctrl+Tab and
        /// other keys go to the base handler. With no focused item keys are neither handled nor
        /// passed on.
        /// </summary>
        protected override void OnKeyDown(KeyEventArgs e)
        {
            if (IsInputDisabled)
            {
                e.Handled = true;
            }
            else if (FocusedItem != null)
            {
                if ((e.Key == Key.Return || e.Key == Key.Return))
                {
                    Validate(FocusedItem);

                    // Overrules only when the running assembly name matches one specific value,
                    // the field is not read-only, and it was already invalid when it took focus.
                    if (SystemVariables.AssemblyName == "VelvaNia File" && FocusedField != null && !FocusedField.Descriptor.IsReadOnly && !_wasValid)
                        FocusedField.OverruleValidation();

                    NavigationCommands.NextField.Execute(null);
                    e.Handled = true;
                }
                else if (e.Key == Key.Tab && !Keyboard.IsKeyDown(Key.LeftCtrl) && !Keyboard.IsKeyDown(Key.RightCtrl))
                {
                    OnTab();
                    e.Handled = true;
                }
                else
                {
                    base.OnKeyDown(e);
                }

            }
        }

        /// <summary>
        /// Reacts only to FieldCount, FieldIndex, Value and ValueAsString, and not while refreshing
        /// or dragging. A count change rebuilds the table at once; with IsScanning set it stops
        /// there. A value change shows the table's invalid marker and, unless the field and text
        /// equal the last ones seen, queues validation and a control update. An index change queues
        /// a rebuild.
        /// </summary>
        private void FieldPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (isRefreshing || SimpleDragHelper.IsDragging) return;

            bool fieldCount = e.PropertyName.Equals("FieldCount");
            bool fieldIndex = e.PropertyName.Equals("FieldIndex");
            bool setValue = e.PropertyName.Equals("Value") || e.PropertyName.Equals("ValueAsString");
            if (!fieldCount && !fieldIndex && !setValue) return;

            // isRefreshing is held true during this work so the synchronous rebuild does not call
            // back into this handler; the queued callbacks run later, after the old value has been
            // restored.
            var isRefreshingTemp = isRefreshing;
            try
            {
                isRefreshing = true;

                if (fieldCount)
                {
                    UpdateTable();
                    UpdateTableHeader();
                }

                if (IsScanning) return;

                if (setValue)
                {
                    UpdateTableInvalidLine();

                    Field field = sender as Field;
                    if (field == null) return;

                    if (_lastField == field && _lastValue == field.ValueAsString) return;
                    _lastField = field;
                    _lastValue = field.ValueAsString;

                    // Validation targets the node of the first NodePropertyChange in the current
                    // undo change, so the node the edit belongs to is validated; the fieldset's
                    // own node is the fallback.
                    Node node = null;
                    var changesCollection = UndoManager.CurrentChange as ChangeCollection;
                    if (changesCollection?.Any() == true)
                    {
                        var item = changesCollection.FirstOrDefault() as NodePropertyChange;
                        if (item != null) node = item.Node;
                    }
                    if (node == null) node = Node;
                    if (node != null)
                    {
                        Dispatcher.BeginInvoke(new Action(() =>
                        {
                            node.Validate(false);
                            Update(field, false);
                        }));
                    }
                }
                else
                {
                    Dispatcher.BeginInvoke(new Action(UpdateTable));
                }
            }
            finally
            {
                isRefreshing = isRefreshingTemp;
            }
        }

        /// <summary>
        /// Raised by the fields source subscribed in Set; triggers a full rebuild.
        /// </summary>
        private void OnFieldsChanged(object sender)
        {
            Refresh();
        }

        /// <summary>
        /// May be raised off the UI thread, so the work is marshalled. ReadAndRefresh first copies
        /// what the controls show into the fields, keeping typed text across the rebuild.
        /// </summary>
        private void OnFieldsDefinitionChanged(object sender)
        {
            if (!CheckAccess())
                Dispatcher.BeginInvoke(new Action(ReadAndRefresh));
            else
                ReadAndRefresh();
        }

        private void ReadAndRefresh()
        {
            ReadValues();
            Refresh();
        }

        /// <summary>
        /// Handler of the indexing-type combo; stores the chosen type on the item. Ignored while
        /// refreshing, when nothing was added, or when no item is shown.
        /// </summary>
        private void OnIndexingTypeChanged(object sender, SelectionChangedEventArgs e)
        {
            var item = FieldsSource;
            if (isRefreshing || e.AddedItems.Count == 0 || item == null) return;
            object value = e.AddedItems[0];
            var indexingType = value as IndexingType;
            if (indexingType != null) item.IndexingType = indexingType;
        }

        /// <summary>
        /// Right click on a label opens the tools menu for that label's field.
        /// </summary>
        private void item_MouseRightButtonDown(object sender, MouseButtonEventArgs e)
        {
            System.Windows.Controls.Control item = sender as System.Windows.Controls.Control;
            ShowToolsMenu(item);
        }

        /// <summary>
        /// Tooltip content is rebuilt from the field's current state each time it opens, and
        /// OnToolTipClosing empties it again. Nothing is rebuilt while a DateControl's drop-down is
        /// open.
        /// </summary>
        private void OnToolTipOpening(object sender, ToolTipEventArgs e)
        {
            System.Windows.Controls.Control item = (System.Windows.Controls.Control)sender;

            if (item is DateControl && (item as DateControl).IsOpen) return;

            Field field = GetField(item);
            item.ToolTip = CreateToolTip(field);
        }

        /// <summary>
        /// Builds a panel with the description (or display name), a crop of the page image at the
        /// field's location, the value or the localized "Unrecognized", and the error text in red.
        /// Void fields show no value line. Returns null for a null field.
        /// </summary>
        private ToolTip CreateToolTip(Field field)
        {
            if (field == null) return null;

            FieldDescriptor descriptor = field.Descriptor;

            string message = descriptor.HasDescription ? descriptor.Description : descriptor.DisplayName;
            StackPanel panel = new StackPanel();
            panel.Children.Add(new TextBlock { Text = message, HorizontalAlignment = System.Windows.HorizontalAlignment.Center });

            Int32Rect location = field.Location;
            if (location != Int32Rect.Empty)
            {
                var image = GetImage(field);
                if (image != null)
                {
                    // The stored location is scaled with the image's vertical DPI and 100, and the
                    // crop is added only when the result lies inside the bitmap, since
                    // CroppedBitmap rejects rectangles outside its source.
                    location = IdrsRect.Extensions.GetScaled(location, (int)image.DpiY, 100);
                    if (location.X >= 0 && location.Y >= 0 && location.X + location.Width <= image.PixelWidth &&
                        location.Y + location.Height <= image.PixelHeight)
                    {
                        panel.Children.Add(new TextBlock { Text = "", Height = 10 });
                        panel.Children.Add(new Image { Source = new CroppedBitmap(image, location) });
                    }
                }
            }

            if (descriptor.Type.BaseType != BaseType.Void)
            {
                string valueText = field.ValueAsString;
                if (String.IsNullOrEmpty(valueText))
                        valueText = Babl.GetString("Unrecognized");

                panel.Children.Add(new TextBlock
                {
                    Margin = new Thickness(0, 10, 0, 0),
                    Text = valueText
                });
            }

            message = CreateErrorMessage(field);
            if (!string.IsNullOrEmpty(message))
            {
                panel.Children.Add(new TextBlock { Margin = margin, Text = message, Foreground = Brushes.DarkRed, HorizontalAlignment = System.Windows.HorizontalAlignment.Center });
            }

            ToolTip tooltip = new ToolTip();
            tooltip.Style = null;
            tooltip.Content = panel;
            tooltip.Background = Brushes.White;
            tooltip.BorderThickness = new Thickness(1);
            tooltip.BorderBrush = Application.Current.TryFindResource("TextBoxSelectedBorderColor") as Brush;
            tooltip.UseLayoutRounding = true;
            tooltip.HasDropShadow = false;

            return tooltip;
        }

        /// <summary>
        /// The field's own ErrorMessage wins. Otherwise, for an invalid field, a project parameter
        /// is looked up: "Conditions.&lt;table&gt;.&lt;field&gt;[XX]", then
        /// "Conditions.&lt;field&gt;[XX]", XX being the upper-case two-letter interface language.
        /// Example: table "Invoice", field "Total", French interface gives
        /// "Conditions.Invoice.Total[FR]". The lookup needs a descriptor with a grandparent;
        /// otherwise an empty string comes back.
        /// </summary>
        private static string CreateErrorMessage(Field field)
        {
            if (field == null) return string.Empty;

            if (!string.IsNullOrEmpty(field.ErrorMessage))
                return field.ErrorMessage;

            if (!field.IsValid && Project.Current != null && IPSxGlobal.Instance.InterfaceCulture != null)
            {
                string culture = IPSxGlobal.Instance.InterfaceCulture.TwoLetterISOLanguageName.ToUpper();
                FieldDescriptor current = field.ParentField != null ? field.ParentField.Descriptor : field.Descriptor;
                if (current?.Parent?.Parent != null)
                {
                    string tableName = current.Parent.Parent.DisplayName;
                    var parameter = Project.Current.Parameters.GetParameter($"Conditions.{tableName}.{field.Descriptor.Name}[{culture}]");
                    if (string.IsNullOrEmpty(parameter?.Value))
                        parameter = Project.Current.Parameters.GetParameter($"Conditions.{field.Descriptor.Name}[{culture}]");
                    if (!string.IsNullOrEmpty(parameter?.Value))
                        return parameter.Value;
                }
            }
            return string.Empty;
        }

        /// <summary>
        /// Nested fieldsets delegate to the nearest FieldsetUI ancestor. Otherwise the field's own
        /// image node is used, or the first image node found under the node; null when neither
        /// exists.
        /// </summary>
        private System.Windows.Media.Imaging.BitmapSource GetImage(Field field)
        {
            Node node = Node;
            if (node == null || field == null) return null;

            if (IsSubChild)
            {
                var fldset = Helper.FindLogicalAncestor<FieldsetUI>(this);
                if (fldset != null)
                    return fldset.GetImage(field);
            }

            Node imageNode = field.Image;
            if (imageNode == null)
            {
                imageNode = node.Find(ItemType.Image);
                if (imageNode == null)
                {
                    return null;
                }
            }
            IPSxCore.Image image = imageNode.Item as IPSxCore.Image;
            return image?.GetBitmapSource();
        }

        /// <summary>
        /// Clicking a label button focuses the control of the label's field.
        /// </summary>
        private void OnSetFocus(object sender, RoutedEventArgs e)
        {
            FrameworkElement item = sender as FrameworkElement;
            Field field = GetField(item);
            FocusField(field);
        }

        private void ToolsMenu_ContextMenuOpening(object sender, ContextMenuEventArgs e)
        {
        }

        /// <summary>
        /// Typing removes the warning icon kept in the TextBox's Tag, except while the grid is
        /// being rebuilt.
        /// </summary>
        private void OnTextChanged(object sender, TextChangedEventArgs e)
        {
            if (isRefreshing) return;
            TextBox item = sender as TextBox;
            RemoveIcon(item);
        }

        /// <summary>
        /// The icon Image lives in the control's Tag. After removing it from the grid, the control
        /// widens into the freed column: Void fields span all four columns, others span value and
        /// icon.
        /// </summary>
        private void RemoveIcon(System.Windows.Controls.Control item)
        {
            Image icon = item.Tag as Image;
            if (icon == null) return;

            FieldsPanel.Children.Remove(icon);
            item.Tag = null;

            Field field = GetField(item);
            FieldDescriptor descriptor = null;
            if (field != null) descriptor = field.Descriptor;

            if (descriptor != null && descriptor.Type.BaseType == BaseType.Void)
                Grid.SetColumnSpan(item, 4);
            else
                Grid.SetColumnSpan(item, 2);
        }

        /// <summary>
        /// Adapter for the ListControl event, which is declared with plain EventArgs.
        /// </summary>
        private void SelectionChanged(object sender, EventArgs e)
        {
            OnSelectionChanged(sender, e as SelectionChangedEventArgs);
        }

        /// <summary>
        /// Writes the selected item into the field: the Key of a KeyValuePair, or the item's text.
        /// Editable combos mirror the text. Validate is called with readValue false so the stale
        /// combo text is not read back over the value just set.
        /// </summary>
        private void OnSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (isRefreshing) return;
            var combo = sender as ComboBox;

            if (e.AddedItems.Count == 0)
                return;

            object value = e.AddedItems[0];

            if (combo.IsEditable)
                combo.Text = value.ToString();

            Field field = GetField(combo);

            if (value is KeyValuePair<string, string> pair)
            {
                field.SetUserValue(Node, pair.Key);
                combo.SelectedItem = value;
            }
            else
            {
                field?.SetUserValue(Node, value.ToString());
            }

            Validate(combo, false);
        }

        /// <summary>
        /// Shift+Tab runs PrevField, Tab runs NextField.
        /// </summary>
        private void OnTab()
        {
            if (Keyboard.IsKeyDown(Key.LeftShift) || Keyboard.IsKeyDown(Key.RightShift))
            {
                NavigationCommands.PrevField.Execute(null);
            }
            else
            {
                NavigationCommands.NextField.Execute(null);
            }
        }

        /// <summary>
        /// FindResource throws when either image resource is missing.
        /// </summary>
        private static void LoadIcons()
        {
            Icons[Icon.Mandatory] = Application.Current.FindResource("MandatoryImage") as ImageSource;
            Icons[Icon.Warning] = Application.Current.FindResource("InvalidImage") as ImageSource;
        }

        /// <summary>
        /// Runs on the UI thread, re-queuing itself otherwise. Resets layout state, removes the
        /// second column block, unhooks focus and selection handlers so old controls stop reacting,
        /// and detaches nested table fieldsets from the registry, GlobalContext and their fields'
        /// change events before emptying the grid.
        /// </summary>
        private void Clear()
        {
            if (!CheckAccess())
            {
                Dispatcher.BeginInvoke((Action)Clear);
                return;
            }

            _lastField = null;
            _rowCount = 0;
            _row = 0;
            _column = 0;

            // Columns 4 to 7 exist only after AddRow started a second block in two-column mode.
            if (FieldsPanel.ColumnDefinitions.Count > 4)
                FieldsPanel.ColumnDefinitions.RemoveRange(4, 4);

            foreach (var item in controls)
            {
                var control = item.Value;
                control.GotFocus -= OnGotFocus;
                if (control is DatePicker datePicker)
                {
                    TextBox textBox = Helper.FindChild<TextBox>(datePicker);
                    if (textBox != null) textBox.GotFocus -= OnGotFocus;
                }
                control.LostFocus -= OnValueLostFocus;
                var combo = control as ComboBox;
                if (combo != null) combo.SelectionChanged -= OnSelectionChanged;

                Field field = item.Key;
                FieldDescriptor descriptor = null;
                if (field != null) descriptor = field.Descriptor;

                // Only Void fields own a nested fieldset, found in the registry by its Field.
                if (descriptor != null && descriptor.Type.BaseType == BaseType.Void)
                {
                    FieldsetUI fieldset = _fieldsets.FirstOrDefault(c => c.Field != null && c.Field == field);
                    if (fieldset != null)
                    {
                        _fieldsets.Remove(fieldset);
                        GlobalContext.Unregister(fieldset);
                        if (fieldset._fields != null)
                        {
                            foreach (var f in fieldset._fields)
                            {
                                f.PropertyChanged -= fieldset.FieldPropertyChanged;
                            }
                        }
                        field.PropertyChanged -= FieldPropertyChanged;
                        field.PropertyChanged -= fieldset.FieldPropertyChanged;
                    }
                }

                ((FrameworkElement)control).DataContext = null;
                ((FrameworkElement)control).ToolTip = null;
            }

            FieldsPanel.Children.Clear();
            FieldsPanel.RowDefinitions.Clear();

            // The attach-indicator column is 30 pixels wide, or collapsed to 0 in two-column mode.
            int size = 30;
            if (IsTwoColumns)
                size = 0;

            FieldsPanel.ColumnDefinitions[0].Width = new GridLength(size, GridUnitType.Pixel);
            controls.Clear();
        }

        /// <summary>
        /// Rebuilds the whole grid from GetFields: header and table chrome first, then an optional
        /// indexing-type row, then one row per visible field with its label, control, attach
        /// indicator and handlers. With no visible fields only CreateDummy runs. isRefreshing stays
        /// true while rows are built so the controls' initial values do not trigger write-back.
        /// </summary>
        public void Create()
        {
            Field tableNumberField = null;
            Clear();

            if (SystemVariables.EnableDragAndDropOnFields && ToolTip == null)
            {
                ToolTip = Babl.GetString("ReorderFields");
            }

            Node fieldset = Node;

            // At the top level the label column sizes to content and joins the shared size group
            // "Labels", so label widths line up with other grids in the same shared-size scope.
            if (Field == null)
            {
                FieldsPanel.ColumnDefinitions[1].Width = default(GridLength);
                FieldsPanel.ColumnDefinitions[1].SharedSizeGroup = "Labels";
            }
            
            SimpleDropHelper.SetIsDroppable(TableHeader, true);
            SimpleDropHelper.SetDropCallback(TableHeader, OnDrop);

            TableFieldName.Content = Field != null ? Field.Descriptor.Label : "";
            // A nested fieldset is drawn as a table only when the advanced-invoice feature is on
            // and the project parameter "LineItems" is "Yes"; a read-only table also needs at
            // least one line.
            bool isTable = (IsSubChild && Feature.HasInvoiceAdv() && Project.Current.Parameters.FindParameter("LineItems", "Yes"));
            if (Field != null && Field.Descriptor.IsReadOnly)
            {
                var value = Field.Value as List<List<Field>>;
                isTable = isTable && value != null && value.Count > 0;
            }

            TableHeader.Visibility = IsSubChild ? Visibility.Collapsed : Visibility.Visible;
            Name.DataContext = Node;
            TableFieldBorder.BorderThickness = isTable ? new Thickness(0, 1, 0, 1) : new Thickness(0, 0, 0, 0);
            TableFieldBorder.Visibility = IsSubChild && !isTable ? Visibility.Collapsed : Visibility.Visible;
            TableFieldHeader.Visibility = isTable ? Visibility.Visible : Visibility.Collapsed;
            TableToolsButton.Visibility = (Field != null && Field.Descriptor.IsReadOnly) ? Visibility.Collapsed : Visibility.Visible;
            
            UpdateTableHeader();

            // No fields or none visible: only the indexing-type selector is drawn.
            if (_fields == null || !_fields.HasVisible())
            {
                CreateDummy();
            }
            else
            {
                Timer timer = Log.Start("CreateFieldSet");
                isRefreshing = true;
                showIndexingType = false;

                // The type selector row appears at the top level when the collection has no
                // editable "IndexingTypes" field of its own (missing, or present but neither
                // editable nor hidden) and the project holds more than one batch or document of
                // this node's kind.
                if (!IsSubChild)
                {
                    if (!_fields.TryFind(fieldType.Name, ref tableNumberField, StringComparison.CurrentCultureIgnoreCase) || 
                        !tableNumberField.IsEditable && !tableNumberField.Descriptor.IsHidden)
                    {

                        int count = 0;
                        if (Node?.Item != null && Project.Current != null)
                        {
                            if (Node.Item.Type == ItemType.Batch) count = Project.Current.Batches.Count;
                            if (Node.Item.Type == ItemType.Document) count = Project.Current.Documents.Count;
                        }

                        if (count > 1)
                        {
                            AddRow();
                            CreateIndexingType();
                            showIndexingType = true;
                        }
                    }
                }

                // startRow ties grid rows to collection positions: it is decremented for each
                // skipped field, so _row - startRow keeps counting skipped entries. Example with
                // no type row, fields [A, B hidden, C]: A is row 0, index 0; B lowers startRow to
                // -1; C is row 1, index 1 - (-1) = 2.
                int startRow = _row;
                foreach (var field in GetFields())
                {
                    bool hideField = field.Descriptor != null && field.Descriptor.IsHidden;
                    // A matching external field, found by label equal to the field name, decides
                    // visibility instead of the descriptor's hidden flag.
                    IIPSxField ipsField = fieldset?.External?.Fields.FirstOrDefault(e => e.Label == field.Name);
                    if (ipsField != null)
                        hideField = !ipsField.IsVisible;

                    if (field.IsDeleted || hideField)
                    {
                        startRow--;
                        continue;
                    }

                    var fielddescriptor = field.Descriptor;

                    System.Windows.Controls.Control item = null;
                    // Multi-value or external-data fields with a data source become a list.
                    // Otherwise: Void gives a nested fieldset, registered with GlobalContext so it
                    // receives events; Date and DateTime give a DateControl; Boolean a True/False
                    // combo; formatted text a RichTextBox; read-only values with a data source a
                    // list; read-only fields or fields with neither history nor data source a
                    // TextBox; the rest an editable values combo.
                    if (fielddescriptor.IsMultiValues || fielddescriptor.IsEditExternalData)
                    {
                        if (fielddescriptor.HasDataSource)
                            item = CreateList(field);
                    }
                    if (item == null)
                    {
                        switch (fielddescriptor.Type.BaseType)
                        {
                            case BaseType.Void:
                                FieldsetUI fieldsetUI = CreateFieldset(field) as FieldsetUI;
                                GlobalContext.Register(fieldsetUI);
                                item = fieldsetUI;
                                break;
                            case BaseType.DateTime:
                            case BaseType.Date:
                                item = CreateDate(field);
                                break;
                            case BaseType.Boolean:
                                item = CreateTrueFalse(field);
                                break;
                            default:
                                if (fielddescriptor.IsFormatted)
                                    item = CreateRichTextBox(field);
                                else if (fielddescriptor.IsReadOnlyValues && fielddescriptor.HasDataSource)
                                    item = CreateList(field);
                                else
                                    item = (fielddescriptor.IsReadOnly || (!fielddescriptor.HasHistory && !fielddescriptor.HasDataSource)) ? 
                                        (System.Windows.Controls.Control)CreateTextBox(field) : CreateValuesCombo(field);
                                break;
                        }
                    }

                    if (item == null)
                    {
                        continue;

                    }

                    SimpleDropHelper.SetIsDroppable(item, true);
                    SimpleDropHelper.SetDropCallback(item, OnDrop);
                    SimpleDropHelper.SetCanDropCallback(item, CanDrop);

                    item.IsHitTestVisible = true;
                    // Inside a table: Ctrl+Left/Right step between lines and Alt+Left/Right move
                    // the current line.
                    if (Field != null)
                    {
                        item.InputBindings.Add(new InputBinding(FieldsetCommands.PreviousLine,
                            new KeyGesture(Key.Left, ModifierKeys.Control, "Ctrl+" + Babl.GetString("Left"))));
                        item.InputBindings.Add(new InputBinding(FieldsetCommands.NextLine,
                            new KeyGesture(Key.Right, ModifierKeys.Control, "Ctrl+" + Babl.GetString("Right"))));
                        item.InputBindings.Add(new InputBinding(FieldsetCommands.TableMoveUp,
                            new KeyGesture(Key.Left, ModifierKeys.Alt, "Alt+" + Babl.GetString("Left"))));
                        item.InputBindings.Add(new InputBinding(FieldsetCommands.TableMoveDown,
                            new KeyGesture(Key.Right, ModifierKeys.Alt, "Alt+" + Babl.GetString("Right"))));
                    }

                    // Only the first control per field is recorded, which is the one focus and
                    // updates use.
                    if (!controls.ContainsKey(field)) controls.Add(field, item);

                    // AddRow fixes _row and _column before anything of this field is placed.
                    AddRow();
                    if (fielddescriptor.Type.BaseType != BaseType.Void)
                    {
                        FrameworkElement label = CreateLabel(field, System.Windows.HorizontalAlignment.Left);
                        Grid.SetColumn(label, _column + Column.Label);
                        Grid.SetRow(label, _row);
                        FieldsPanel.Children.Add(label);
                    }
                    item.Margin = margin;

                    // An empty ToolTip is needed for ToolTipOpening to fire; the real content is
                    // built in OnToolTipOpening.
                    item.ToolTip = new ToolTip();
                    item.ToolTipOpening += OnToolTipOpening;                    
                    item.ToolTipClosing += OnToolTipClosing;
                    // Tooltips still show on disabled controls, such as read-only fields.
                    ToolTipService.SetShowOnDisabled(item, true);

                    if (item is ComboBox)
                        (item as ComboBox).DropDownOpened += Combo_Open;

                    // Void fields have no label and span all four columns of the block.
                    if (fielddescriptor.Type.BaseType == BaseType.Void)
                    {
                        Grid.SetColumn(item, _column);
                        Grid.SetColumnSpan(item, 4);
                    }
                    else
                    {
                        Grid.SetColumn(item, _column + Column.Value);
                    }

                    Grid.SetRow(item, _row);
                    // An exception while adding the control is logged and the loop carries on,
                    // still setting the data context and change subscription for the field.
                    try
                    {
                        FieldsPanel.Children.Add(item);
                    }
                    catch(Exception e)
                    {
                        Log.TraceException(e);
                    }
                   

                    item.DataContext = field;

                    // Removing before adding keeps exactly one subscription however often the grid
                    // is rebuilt.
                    field.PropertyChanged -= FieldPropertyChanged;
                    field.PropertyChanged += FieldPropertyChanged;


                    // For a field with no lines (FieldCount 0) an attach image is added whose
                    // visibility is bound to the descriptor's HasFormula. A non-Void control then
                    // spans value and icon columns.
                    int fieldDescrIndex = _row - startRow;
                    if (_fields != null && fieldDescrIndex < _fields.Count && _fields[fieldDescrIndex] != null)
                    {
                        if (_fields[fieldDescrIndex].FieldCount == 0)
                        {
                            if (attachImageSource != null)
                            {
                                Image indicatorImage = new Image();
                                indicatorImage.Source = attachImageSource;
                                indicatorImage.Width = 18;
                                Binding drawingBinding = new Binding("HasFormula")
                                {
                                    Source = field.Descriptor,
                                    Converter = new BooleanToVisibilityConverter(),
                                    Mode = BindingMode.OneWay,
                                    UpdateSourceTrigger = UpdateSourceTrigger.LostFocus
                                };
                                indicatorImage.SetBinding(VisibilityProperty, drawingBinding);
                                Grid.SetColumn(indicatorImage, _column + Column.Attached);
                                Grid.SetRow(indicatorImage, _row);
                                FieldsPanel.Children.Add(indicatorImage);
                            }
                            if(fielddescriptor.Type.BaseType != BaseType.Void)
                                Grid.SetColumnSpan(item, 2);
                        }
                    }

                }

                // Focus handlers are attached once all controls exist. A DatePicker's inner
                // TextBox exists only after its template is applied, so it is hooked on Loaded.
                foreach (var item in controls)
                {
                    var control = item.Value;
                    control.GotFocus += OnGotFocus;
                    if (control is DatePicker datePicker)
                    {
                        datePicker.Loaded += (o, e) =>
                        {
                            TextBox textBox = Helper.FindChild<TextBox>(datePicker);
                            if (textBox != null) textBox.GotFocus += OnGotFocus;
                        };
                    }
                    control.LostFocus += OnValueLostFocus;
                }
                
                // The table field is watched too, so FieldCount and FieldIndex changes rebuild
                // this nested grid.
                if (Field != null)
                {
                    Field.PropertyChanged -= FieldPropertyChanged;
                    Field.PropertyChanged += FieldPropertyChanged;
                }
                isRefreshing = false;
                Log.Stop(timer);
            }
        }

        /// <summary>
        /// Empties the tooltip so the next opening builds fresh content, except while a
        /// DateControl's drop-down is open.
        /// </summary>
        private void OnToolTipClosing(object sender, ToolTipEventArgs e)
        {
            var item = (System.Windows.Controls.Control)sender;
            if (item is DateControl && (item as DateControl).IsOpen)
                return;

            ToolTip tooltip = item.ToolTip as ToolTip;
            if (tooltip != null) tooltip.Content = null;
        }

        /// <summary>
        /// A WPF ComboBox toggles its drop-down on F4. When F4 is down as it opens, the drop-down
        /// is closed and an F4 KeyDown is raised on the main window so window-level F4 handling
        /// still runs.
        /// </summary>
        private void Combo_Open(object sender, EventArgs e)
        {
            if (sender is ComboBox && (Keyboard.GetKeyStates(Key.F4) & KeyStates.Down) > 0)
            {
                (sender as ComboBox).IsDropDownOpen = false;
                Application.Current.MainWindow.RaiseEvent(new KeyEventArgs(Keyboard.PrimaryDevice, PresentationSource.FromVisual(this), 0, Key.F4) { RoutedEvent = Keyboard.KeyDownEvent });
            }
        }

        /// <summary>
        /// The nested fieldset is registered like any other. Drops on it go to this parent's
        /// handlers, and it is not a focus scope, so keyboard focus stays within the parent's
        /// scope. It is built at once.
        /// </summary>
        private FrameworkElement CreateFieldset(Field field)
        {
            FieldsetUI fldset = new FieldsetUI(field)
            {
                IsSubChild = true
            };
            SimpleDropHelper.SetDropCallback(fldset, OnDrop);
            SimpleDropHelper.SetCanDropCallback(fldset, CanDrop);
            FocusManager.SetIsFocusScope(fldset, false);

            fldset.Create();
            return fldset;
        }

        /// <summary>
        /// Label text comes from project parameters "Labels.&lt;table&gt;.&lt;field&gt;[XX]", then
        /// "Labels.&lt;field&gt;[XX]", then "&lt;table&gt;.&lt;field&gt;[XX]" (XX the upper-case
        /// interface language), else the descriptor's label. A Button label, which focuses its
        /// field on click, is used unless the field sits inside a Void parent and HasActionsPopup
        /// is off; then a plain Label with the given alignment is used.
        /// </summary>
        private FrameworkElement CreateLabel(Field field, System.Windows.HorizontalAlignment alignment = System.Windows.HorizontalAlignment.Right)
        {
            FrameworkElement fe;
            FieldDescriptor descriptor = field.Descriptor;
            // False only for sub-fields of a Void parent field; it also decides whether the label
            // can be dragged.
            bool createFlag = field.ParentField?.Descriptor == null || field.ParentField.Descriptor.Type.BaseType != BaseType.Void;
            string labelName = descriptor.Label;
            if (Project.Current != null && IPSxGlobal.Instance.InterfaceCulture != null)
            {
                string culture = IPSxGlobal.Instance.InterfaceCulture.TwoLetterISOLanguageName.ToUpper();
                FieldDescriptor current = field.ParentField != null ? field.ParentField.Descriptor : field.Descriptor;
                if (current?.Parent?.Parent != null)
                {
                    string tableName = current.Parent.Parent.DisplayName;
                    ProjectParameter parameter = Project.Current.Parameters.GetParameter($"Labels.{tableName}.{descriptor.Name}[{culture}]");
                    if (string.IsNullOrEmpty(parameter?.Value))
                        parameter = Project.Current.Parameters.GetParameter($"Labels.{descriptor.Name}[{culture}]");
                    if (string.IsNullOrEmpty(parameter?.Value))
                        parameter = Project.Current.Parameters.GetParameter($"{tableName}.{descriptor.Name}[{culture}]");
                    if (!string.IsNullOrEmpty(parameter?.Value))
                        labelName = parameter.Value;
                }
            }
            // Doubling underscores keeps WPF from reading them as access-key markers, so
            // "Due_Date" shows literally.
            if (!string.IsNullOrEmpty(labelName))
                labelName = labelName.Replace("_", "__");

            if (createFlag || HasActionsPopup)
            {
                Button label = new Button()
                {
                    DataContext = field,
                    Content = labelName,
                    ToolTip = new ToolTip(),
                    IsTabStop = false,
                    HorizontalContentAlignment = System.Windows.HorizontalAlignment.Stretch,
                    HorizontalAlignment = System.Windows.HorizontalAlignment.Stretch,
                    Style = draggableLabelStyle,
                };

                label.Click += OnSetFocus;
                fe = label;
            }
            else
            {
                Label label = new Label()
                {
                    DataContext = field,
                    Content = labelName,
                    ToolTip = new ToolTip()
                };
                label.Style = FindResource("LabelStyleSupp") as System.Windows.Style;
                label.HorizontalAlignment = alignment;
                fe = label;
            }

            // Tag keeps the original tooltip object, while OnToolTipOpening replaces the ToolTip
            // itself.
            fe.Tag = fe.ToolTip;
            fe.ToolTipOpening += OnToolTipOpening;
            fe.ToolTipClosing += OnToolTipClosing;

            fe.VerticalAlignment = System.Windows.VerticalAlignment.Center;

            // Only labels of top-level or non-table fields can be dragged to reorder, and only
            // when drag and drop on fields is enabled.
            if (SystemVariables.EnableDragAndDropOnFields && createFlag)
            {
                SimpleDragHelper.SetIsDraggable(fe, true); 
                SimpleDragHelper.SetCancelCallback(fe, OnCancelDrop);

                SimpleDropHelper.SetIsDroppable(fe, true);
                SimpleDropHelper.SetDropCallback(fe, OnDrop);
                SimpleDropHelper.SetCanDropCallback(fe, CanDrop);
            }
            // Nested fieldsets do not attach the tools menu to their labels.
            if (!IsSubChild)
            {
                fe.ContextMenu = ToolsMenu;
                fe.MouseRightButtonDown -= item_MouseRightButtonDown;
                fe.MouseRightButtonDown += item_MouseRightButtonDown;
            }

            fe.Margin = new Thickness(0, 0, 10, 0);
            fe.IsEnabled = field.IsEditable;

            return fe;
        }


        /// <summary>
        /// Builds a dotted UI Automation id: a sub-field prefixes its parent field's id; otherwise
        /// the descriptor's grandparent display name is prefixed when a parent exists. Example:
        /// sub-field "Qty" under table field "Lines" whose descriptor has no parent gives
        /// "Lines.Qty".
        /// </summary>
        private string GetAutomationId(Field field)
        {
            if (field.ParentField != null)
                return GetAutomationId(field.ParentField) + "." + field.Descriptor.Name;
            if (field.Descriptor.Parent == null)
                return field.Descriptor.Name;
            else
                return field.Descriptor.Parent.Parent.DisplayName + "." + field.Descriptor.Name;
        }

        /// <summary>
        /// The automation name records validity once, when the control is created.
        /// </summary>
        private string GetAutomationName(Field field)
        {
            return field.IsValid ? "valid" : "invalid";
        }

        private RichTextBox CreateRichTextBox(Field field)
        {
            RichTextBox item = new RichTextBox() {DataContext = field};
            item.SetValue(AutomationProperties.NameProperty, GetAutomationName(field));
            item.SetValue(AutomationProperties.AutomationIdProperty, GetAutomationId(field));
            item.Document = new FlowDocument();
            return item;
        }

        /// <summary>
        /// Multi-line values are stored with ";" separators and shown with line breaks; ReadValue
        /// turns them back. Single-line boxes are capped at 29.6 times the vertical scale factor.
        /// </summary>
        private TextBox CreateTextBox(Field field)
        {
            FieldDescriptor descriptor = field.Descriptor;
            TextBox item = new TextBox() { DataContext = field, Style = textBoxStyle };
            item.SetValue(AutomationProperties.NameProperty, GetAutomationName(field));
            item.SetValue(AutomationProperties.AutomationIdProperty, GetAutomationId(field));
            if (descriptor.IsReadOnly)
            {
                item.IsReadOnly = true;
                item.IsTabStop = false;
            }

            if (field.HasValue)
            {
                string text = field.ValueAsString;
                if (descriptor.IsMultiLines) text = text.Replace(";", Environment.NewLine);
                if (IsSelectingText) item.SelectedText = text;
                else
                {
                    item.Text = text;
                    if (IsCaretAtEnd) item.CaretIndex = text.Length;
                }
                if (descriptor.IsRightAligned) item.TextAlignment = TextAlignment.Right;
                if (descriptor.IsNegativeInRed && field.IsNegative) item.Foreground = Brushes.Red;
            }

            item.AcceptsTab = IsAcceptingTab;

            if (descriptor.IsMultiLines)
            {
                item.VerticalScrollBarVisibility = System.Windows.Controls.ScrollBarVisibility.Auto;
                item.HorizontalScrollBarVisibility = System.Windows.Controls.ScrollBarVisibility.Auto;
                item.AcceptsReturn = true;
            }
            else
            {
                item.MaxHeight = 29.6 * SystemVariables.ScaleFactorY;
                item.VerticalScrollBarVisibility = System.Windows.Controls.ScrollBarVisibility.Hidden;
            }

            // More visible lines allow taller boxes: 29.6 plus 20 per extra line, so 3 lines give
            // 29.6 + 40 = 69.6.
            if (descriptor.VisibleLines > 1) item.MaxHeight = (29.6 + (int)((descriptor.VisibleLines - 1) * 20));
            item.TextChanged += OnTextChanged;
            return item;
        }

        /// <summary>
        /// The list control receives the field itself; its selection is written back through
        /// SelectionChanged.
        /// </summary>
        private ListControl CreateList(Field field)
        {
            ListControl item = new ListControl(field) {DataContext = field};
            item.SelectionChanged += SelectionChanged;

            item.SetValue(AutomationProperties.NameProperty, GetAutomationName(field));
            item.SetValue(AutomationProperties.AutomationIdProperty, GetAutomationId(field));
            return item;
        }

        /// <summary>
        /// The DateControl receives the field, the node and the current text.
        /// </summary>
        private DateControl CreateDate(Field field)
        {
            DateControl item = new DateControl() { DataContext = field, Field = field, Node = Node, SelectedText = field.ValueAsString};

            item.SetValue(AutomationProperties.NameProperty, GetAutomationName(field));
            item.SetValue(AutomationProperties.AutomationIdProperty, GetAutomationId(field));
            return item;
        }
        
        /// <summary>
        /// Read-only booleans show Boolean.TrueString or FalseString in a TextBox. Editable ones
        /// use a combo whose index 0 means true and 1 false, which ReadValue and Update rely on;
        /// with no value nothing is selected.
        /// </summary>
        private System.Windows.Controls.Control CreateTrueFalse(Field field)
        {
            if (field.Descriptor.IsReadOnly)
            {
                TextBox item = new TextBox() { Style = textBoxStyle, IsTabStop = false, IsReadOnly = true };
                item.IsReadOnly = true;

                item.SetValue(AutomationProperties.NameProperty, GetAutomationName(field));
                item.SetValue(AutomationProperties.AutomationIdProperty, GetAutomationId(field));
                item.Text = field.ValueAsBool ? Boolean.TrueString : Boolean.FalseString;
                return item;
            }
            else
            {
                ComboBox item = new ComboBox() { Style = comboStyle, DataContext = field, VerticalContentAlignment = System.Windows.VerticalAlignment.Top };
                item.Items.Add(Boolean.TrueString);
                item.Items.Add(Boolean.FalseString);
                if (field.HasValue) item.SelectedIndex = field.ValueAsBool ? 0 : 1;

                item.SetValue(AutomationProperties.NameProperty, GetAutomationName(field));
                item.SetValue(AutomationProperties.AutomationIdProperty, GetAutomationId(field));
                return item;
            }
        }

        /// <summary>
        /// Values come from the descriptor after UpdateValues. Selection is set before
        /// SelectionChanged is attached, so these assignments do not write back.
        /// </summary>
        private ComboBox CreateValuesCombo(Field field)
        {
            field.UpdateValues();
            FieldDescriptor descriptor = field.Descriptor;
            IEnumerable<object> values = descriptor.GetValues();
            ComboBox item =
                new ComboBox() { Style = comboStyle, DataContext = field, VerticalContentAlignment = System.Windows.VerticalAlignment.Top, MaxDropDownHeight = 200, ItemsSource = values };

            // The IsEditable line further down overrides this one, leaving the combo editable
            // exactly when values are not read-only.
            if (descriptor.HasHistory || descriptor.HasDataSource)
                item.IsEditable = !descriptor.IsReadOnlyValues;

            item.SelectedItem = field.ValueAsString;
            item.Text = field.ValueAsString;
            // With key/value pairs the combo shows Value and selects by Key; a stored value
            // matching no key stays visible as raw text.
            if (field.Descriptor.HasKeyValuePairs)
            {
                item.DisplayMemberPath = "Value";
                item.SelectedValuePath = "Key";
                if (field.HasValue)
                {
                    bool found = false;
                    foreach (KeyValuePair<string, string> keyvaluepair in values)
                    {
                        if (keyvaluepair.Key == field.ValueAsString)
                        {
                            item.SelectedItem = keyvaluepair;
                            found = true;
                            break;
                        }
                    }

                    if (!found) item.Text = field.ValueAsString;
                }
            }

            item.SelectionChanged += OnSelectionChanged;
            item.IsReadOnly = descriptor.IsReadOnly;
            item.IsEditable = !descriptor.IsReadOnlyValues;

            item.SetValue(AutomationProperties.NameProperty, GetAutomationName(field));
            item.SetValue(AutomationProperties.AutomationIdProperty, GetAutomationId(field));
            return item;
        }

        /// <summary>
        /// Adds the type selector in grid row 0, which Create reserved with AddRow. It is skipped
        /// when the project has a single batch or document of this kind or the node is neither.
        /// When the first type is named "default" and the item already has another type, the
        /// default is left out of the list.
        /// </summary>
        private void CreateIndexingType()
        {
            if (Node?.Item == null) return;

            fieldType.Value = IndexingType;
            IndexingTypeCollection types = null;

            if (Node.Item.Type == ItemType.Batch)
            {
                if (Project.Current != null && Project.Current.Batches.Count == 1) return;
                types = TypesContext.BatchTypes;
            }
            if (Node.Item.Type == ItemType.Document)
            {
                if (Project.Current != null && Project.Current.Documents.Count == 1) return;
                types = TypesContext.DocumentTypes;
            }
            if (types == null) return;

            bool isReadOnly = false;
            if (types.Count > 1 && types[0].HasName("default", StringComparison.InvariantCultureIgnoreCase))
            {
                ItemWithFields item = Node.Item as ItemWithFields;
                if (item != null && item.IndexingType != types[0]) isReadOnly = true;
            }

            FrameworkElement label = CreateLabel(fieldType, System.Windows.HorizontalAlignment.Left);
            Grid.SetColumn(label, _column + Column.Label);
            label.VerticalAlignment = System.Windows.VerticalAlignment.Top;
            FieldsPanel.Children.Add(label);

            if (SystemVariables.EnableDragAndDropOnFields)
                SimpleDragHelper.SetIsDraggable(label, false);

            // Selection is set before SelectionChanged is attached, so the initial value is not
            // written back to the item.
            System.Windows.Controls.ComboBox combo = new System.Windows.Controls.ComboBox()
            {
                Margin = margin,
                VerticalAlignment = System.Windows.VerticalAlignment.Top,
                VerticalContentAlignment = System.Windows.VerticalAlignment.Top,
                ItemsSource = (!isReadOnly ? types : types.Skip(1))
            };
            combo.IsReadOnly = true;
            combo.SelectedItem = IndexingType;
            combo.SelectionChanged += OnIndexingTypeChanged;
            combo.DropDownOpened += Combo_Open;
            Grid.SetColumn(combo, _column + Column.Value);
            Grid.SetColumnSpan(combo, 2);
            FieldsPanel.Children.Add(combo);
        }

        /// <summary>
        /// Single-column: every call appends an auto-height row and _row is its index. Two-column:
        /// the first eight calls add rows 0 to 7; later ones switch _column to 4 (adding four
        /// columns once) and reuse rows from 0. Example: the tenth call has rows 9, moves to the
        /// second block and sets _row to 1.
        /// </summary>
        private void AddRow()
        {
            int rows = _rowCount++;
            if (!IsTwoColumns)
            {
                _row = FieldsPanel.RowDefinitions.Count;
                FieldsPanel.RowDefinitions.Add(new RowDefinition() { Height = System.Windows.GridLength.Auto });
            }
            else
            {
                if (rows < 8)
                {
                    FieldsPanel.RowDefinitions.Add(new RowDefinition() { Height = System.Windows.GridLength.Auto });
                }
                else
                {
                    if (_column == 0)
                    {
                        _column = 4;

                        FieldsPanel.ColumnDefinitions.Add(new ColumnDefinition() { Width = new GridLength(30, GridUnitType.Pixel) });
                        FieldsPanel.ColumnDefinitions.Add(new ColumnDefinition() { Width = GridLength.Auto });
                        FieldsPanel.ColumnDefinitions.Add(new ColumnDefinition() { Width = new GridLength(1, GridUnitType.Star) });
                        FieldsPanel.ColumnDefinitions.Add(new ColumnDefinition() { Width = GridLength.Auto });
                    }
                    rows -= 8;
                }
                _row = rows;
            }
        }

        /// <summary>
        /// Compiled only when the BORDER symbol is defined; otherwise the Conditional attribute
        /// removes every call to it.
        /// </summary>
        [Conditional("BORDER")]
        private void CreateBorder(int row)
        {
            Rectangle rectangle = new Rectangle()
            {
                Visibility = Visibility.Hidden,
                Stroke = Brushes.Red,
                StrokeThickness = 1,
                Fill = null,
                Margin = margin
            };
            Grid.SetRow(rectangle, row);
            Grid.SetColumn(rectangle, _column + Column.Label);
            FieldsPanel.Children.Add(rectangle);
        }

        /// <summary>
        /// Clears the grid and shows only the indexing-type selector, which itself decides whether
        /// to appear.
        /// </summary>
        private void CreateDummy()
        {
            Clear();
            CreateIndexingType();     
        }

        #region sortable2

        private System.Windows.Controls.Button _insertPoint;

        /// <summary>
        /// Lazily built one-pixel line wrapped in a borderless button; it is itself a drop target,
        /// so releasing on the marker still reaches OnDrop.
        /// </summary>
        private System.Windows.Controls.Button InsertPoint
        {
            get
            {
                if (_insertPoint != null) return _insertPoint;
                Rectangle content = new Rectangle()
                {
                    Visibility = Visibility.Visible,
                    VerticalAlignment = System.Windows.VerticalAlignment.Center,
                    HorizontalAlignment = System.Windows.HorizontalAlignment.Stretch,
                    Height = 1,
                    Stroke = Application.Current.TryFindResource("InnerBackgroundColor_Pressed") as Brush,
                    StrokeThickness = 1,
                    Fill = Application.Current.TryFindResource("InnerBackgroundColor_Pressed") as Brush
                };
                _insertPoint = new System.Windows.Controls.Button()
                {
                    Content = content,
                    IsTabStop = false,
                    Style = null,
                    BorderBrush = Brushes.Transparent,
                    BorderThickness = new Thickness(0),
                    Background = Brushes.White,
                    VerticalAlignment = System.Windows.VerticalAlignment.Stretch,
                    HorizontalAlignment = System.Windows.HorizontalAlignment.Stretch,
                    MinHeight = 10
                };
                SimpleDropHelper.SetIsDroppable(_insertPoint, true);
                SimpleDropHelper.SetDropCallback(_insertPoint, OnDrop);
                SimpleDropHelper.SetCanDropCallback(_insertPoint, CanDrop);
                return _insertPoint;
            }
        }

        /// <summary>
        /// Static because a drag can cross fieldsets; EndDrop resets it.
        /// </summary>
        private static FieldsetUI _dragSource;

        /// <summary>
        /// The first call in a drag records this fieldset as drag source and answers false; later
        /// calls on the same instance answer true and other instances false. A Field from another
        /// collection is refused. A Zone is accepted when the row under the pointer maps to a field
        /// index, after skipping the type row. The insert marker is updated each time.
        /// </summary>
        public bool CanDrop(SimpleDropInfo info)
        {
            var isRefreshingTemp = isRefreshing;
            isRefreshing = true;

            bool result = false;
            if (_dragSource == null || Equals(_dragSource, this))
            {
                if (_dragSource == null) _dragSource = this;
                else result = true;
            }
            Field field = info.CurrentObject as Field;
            if (field != null && !Contains(field)) result = false;

            Zone zone = info.CurrentObject as Zone;
            if (zone != null && !result)
            {
                System.Windows.Point position = System.Windows.Input.Mouse.GetPosition(FieldsPanel);
                int index = GetFieldIndex(_fields, GetRow(FieldsPanel, position));
                if (showIndexingType)
                    index--;
                result = index > -1 && index < _fields.Count;
            }

            UpdateDrop(info);

            isRefreshing = isRefreshingTemp;
            return result;
        }

        public bool OnDrop(SimpleDropInfo info)
        {
            return OnDrop(info, false);
        }

        /// <summary>
        /// A drop on TableHeader means adding a field. toIndex is the marker row, minus one when
        /// the type row is shown, taken before the marker is hidden. Zones either fill a target
        /// field or, with design permission, create a new descriptor; Fields are reordered. Focus
        /// and drag state are cleared and true is always returned.
        /// </summary>
        public bool OnDrop(SimpleDropInfo info, bool addField)
        {
            addField = addField || Equals(info.DropContainer, TableHeader);
            Field field = GetField(info.DropContainer as FrameworkElement);

            var isRefreshingTemp = isRefreshing;
            isRefreshing = true;

            SimpleDragHelper.IsDragging = false;
            int toIndex = showIndexingType? _insertRow - 1 : _insertRow;
            HideInsertPoint(true);

            if (info.CurrentObject is Zone)
            {
                Zone zone = (Zone)info.CurrentObject;
                System.Windows.Point position = System.Windows.Input.Mouse.GetPosition(FieldsPanel);

                // With auto capture and design permission, a temporary zone becomes permanent: it
                // joins the zones of the first operation that has any, or of new settings from the
                // "ExtractData" factory, gets a generated name, and the project is refactored.
                if (zone.IsTemporary && AutoCapture && HasDesignPermission)
                {
                    Settings settings = Project.Current.AllOperations.FirstOrDefault(operation => operation.Zones != null);
                    if (settings == null)
                    {
                        settings = PluginManager.GetFactory("ExtractData").CreateSettings();
                        settings.Parent = Project.Current.Operations;
                    }
                    zone.IsTemporary = false;
                    zone.Parent = settings.Zones;
                    zone.GenerateName("Zone", zone.Parent);
                    Project.Current.Refactor();
                }

                // Without a control under the drop, the row under the pointer picks the target
                // field.
                if (field == null && !addField)
                {
                    toIndex = GetFieldIndex(_fields, GetRow(FieldsPanel, position));
                    if (showIndexingType)
                        toIndex--;
                    if (toIndex > -1 && toIndex < _fields.Count)
                        field = _fields[toIndex];
                }

                // Read-only fields are left untouched. Otherwise the zone's text and location are
                // written, a date control takes focus, and with auto capture the field's formula
                // becomes "Image.<zone name>".
                if (field != null)
                {
                    if (!field.Descriptor.IsReadOnly)
                    {
                        SetField(field, zone);
                        FocusDateTimeField(field);
                        if (AutoCapture && HasDesignPermission) field.Descriptor.Formula = new StringExpression("Image." + zone.DisplayName);
                    }
                }
                else if (HasDesignPermission && _descriptors != null)
                {
                    // The new descriptor gets a unique name and goes to the end; values are saved
                    // and restored around the change, and the new field is then found by name to
                    // receive the zone.
                    FieldDescriptor descriptor = new FieldDescriptor(Babl.GetString("Field"));
                    if (AutoCapture) descriptor.Formula = new StringExpression("Image." + zone.DisplayName);

                    _descriptors.SetUniqueName(descriptor);

                    SaveValues();
                    _descriptors.AddAfter(descriptor, null);
                    LoadValues();
                    if (Project.Current != null) Project.Current.Refactor();

                    if (zone != null)
                    {
                        field = _fields.FirstOrDefault(f => f.Descriptor.Name == descriptor.Name);
                        if (field != null) SetField(field, zone);
                    }
                }
            }

            if (info.CurrentObject is Field)
            {
                field = (Field)info.CurrentObject;

                // The source position comes from the descriptors, or from the field collection
                // when the descriptor is not there; the target from the visible position at the
                // marker. Without a target the last descriptor, or last field, is used.
                int fromIndex = _descriptors.IndexOf(field.Descriptor);
                if (fromIndex < 0) fromIndex = _fields.IndexOf(field);
                int index = GetFieldIndex(_fields, toIndex);

                if (index < 0) index = _descriptors.Count - 1;
                if (index < 0) index = _fields.Count - 1;

                if (index > -1 && fromIndex > -1)
                {
                    // Moving down shifts the target by one because the item leaves its old slot
                    // first. Example: [A, B, C, D], dragging B to the marker before D gives target
                    // 3, lowered to 2, so Move(1, 2) yields [A, C, B, D].
                    if (index > fromIndex)
                        index = Math.Max(0, index = index - 1);

                    // The field collection is moved the same way, and values are saved and
                    // restored by name around the change; dependencies are then recomputed and the
                    // grid rebuilt.
                    SaveValues();
                    _descriptors.Move(fromIndex, index);

                    fromIndex = _fields.IndexOf(field);
                    if (fromIndex > -1 && fromIndex < _fields.Count && index < _fields.Count)
                        _fields.Move(fromIndex, index);
                    LoadValues();

                    Update(field);
                    Create();
                }
            }

            FocusedField = null;
            EndDrop();
            isRefreshing = isRefreshingTemp;
            return true;
        }

        /// <summary>
        /// Only DateControls get this extra focus call; other controls are left alone.
        /// </summary>
        private void FocusDateTimeField(Field field)
        {
            System.Windows.Controls.Control item;
            if (!controls.TryGetValue(field, out item))
                return;

            DateControl dateControl = item as DateControl;
            dateControl?.SetFocus();
        }

        private void OnCancelDrop(SimpleDropInfo info)
        {
            EndDrop();
        }

        private void EndDrop()
        {
            _dragSource = null;
            HideInsertPoint(true);
        }

        /// <summary>
        /// Forces layout up to ten times, sleeping 100 ms on the calling thread between tries,
        /// until every row and every column but the last has a nonzero actual size; it gives up
        /// silently after the last try.
        /// </summary>
        private static void WaitForLayout(Grid grid)
        {
            grid.UpdateLayout();
            for (int _ = 0; _ < 10; _++)
            {
                bool ready = true;
                for (int i = 0; ready && i < grid.RowDefinitions.Count; i++)
                    ready = grid.RowDefinitions[i].ActualHeight != 0;
                for (int i = 0; ready && i < grid.ColumnDefinitions.Count - 1; i++)
                    ready = grid.ColumnDefinitions[i].ActualWidth != 0;

                if (ready) return;

                Thread.Sleep(100);
                grid.UpdateLayout();
            }
        }

        /// <summary>
        /// Subtracts row heights from the pointer's Y until it goes negative. Example: heights [30,
        /// 25, 40] and Y = 50: 50 - 30 = 20, 20 - 25 = -5, so row 1. Below all rows the row count
        /// is returned.
        /// </summary>
        private static int GetRow(Grid grid, System.Windows.Point position)
        {
            WaitForLayout(grid);
            double value = position.Y;
            for (int i = 0; i < grid.RowDefinitions.Count; i++)
            {
                value -= grid.RowDefinitions[i].ActualHeight;
                if (value < 0) return i;
            }
            return grid.RowDefinitions.Count;
        }

        /// <summary>
        /// Collects the elements of rows from to to-1 first, then shifts them by delta, so an
        /// element already moved is not matched again. The end is clamped to the row count.
        /// </summary>
        private static void MoveRows(Grid grid, int from, int to, int delta)
        {
            List<UIElement> elements = new List<UIElement>();
            to = Math.Min(to, grid.RowDefinitions.Count);
            for (int i = from; i < to; i++)
                elements.AddRange(grid.Children.Cast<UIElement>().Where(x => Grid.GetRow(x) == i).ToArray());
            foreach (var element in elements)
                Grid.SetRow(element, Grid.GetRow(element) + delta);
        }

        /// <summary>
        /// Hides any previous marker, adds the marker and one spare row on first use, pushes rows
        /// at and below the target down by one, and places the marker across label and value
        /// columns, 16 pixels narrower than the label column.
        /// </summary>
        private void ShowInsertPoint(int row)
        {
            HideInsertPoint();

            if (InsertPoint.Parent == null)
            {
                FieldsPanel.Children.Add(InsertPoint);
                FieldsPanel.RowDefinitions.Add(new RowDefinition { Height = System.Windows.GridLength.Auto });
            }

            MoveRows(FieldsPanel, row, FieldsPanel.RowDefinitions.Count - 1, 1);
            
            Grid.SetRow(InsertPoint, row);
            Grid.SetColumn(InsertPoint, _column + Column.Label);
            Grid.SetColumnSpan(InsertPoint, 2);
            (InsertPoint.Content as FrameworkElement).Width = FieldsPanel.ColumnDefinitions[Column.Label].ActualWidth - 16;

            _insertRow = row;
        }

        /// <summary>
        /// Undoes ShowInsertPoint: removes the marker, pulls rows back up and drops the spare row.
        /// Without reset _insertRow keeps its value, which ShowInsertPoint overwrites right after.
        /// </summary>
        private void HideInsertPoint(bool reset = false)
        {
            if (_insertRow == -1) return;

            FieldsPanel.Children.Remove(InsertPoint);
            MoveRows(FieldsPanel, _insertRow, FieldsPanel.RowDefinitions.Count, -1);

            FieldsPanel.RowDefinitions.RemoveAt(FieldsPanel.RowDefinitions.Count - 1);
            if (reset) _insertRow = -1;
        }
        #endregion


        /// <summary>
        /// Nested fieldsets show no marker, and zones or foreign fields hide it. Otherwise the
        /// marker moves only when the pointer is outside its own row and the row just below, which
        /// holds the field it displaced, so it does not jump back and forth.
        /// </summary>
        private void UpdateDrop(SimpleDropInfo info)
        {
            if (IsSubChild) return;

            System.Windows.Point position = System.Windows.Input.Mouse.GetPosition(FieldsPanel);
            bool isZone = info.CurrentObject is Zone;
            Field field = info.CurrentObject as Field;

            if (isZone || (field != null && !Contains(field)))
            {
                HideInsertPoint(true);
            }
            else
            {
                int row = GetRow(FieldsPanel, position);
                if (row == _insertRow || row == _insertRow + 1) return;
                ShowInsertPoint(row);
            }
        }

        /// <summary>
        /// Skips non-editable fields; past the end NextPage runs and false comes back, and false
        /// also comes back when the next field has no control. Focus leaves a DatePicker by setting
        /// the focused element directly; other controls use WPF's MoveFocus(Next).
        /// </summary>
        public bool NextField()
        {
            System.Windows.Controls.Control item = FocusedItem;
            if (item == null) return false;

            Field field = GetField(item);

            int current = _fields.IndexOf(field);
            do
            {
                current++;
                if (current >= _fields.Count)
                {
                    NavigationCommands.NextPage.Execute(null);
                    return false;
                }
            } while (!_fields[current].IsEditable);

            System.Windows.Controls.Control nextItem;
            if (!controls.TryGetValue(_fields[current], out nextItem))
                return false;
            nextItem.BringIntoView();

            if (item is System.Windows.Controls.DatePicker)
            {
                System.Windows.Input.FocusManager.SetFocusedElement(this, nextItem);
                return true;
            }
            else return item.MoveFocus(new TraversalRequest(FocusNavigationDirection.Next));
        }

        /// <summary>
        /// Moves focus back with WPF's MoveFocus(Previous); false with no focused item.
        /// </summary>
        public bool PreviousField()
        {
            System.Windows.Controls.Control item = FocusedItem;
            return item != null && item.MoveFocus(new TraversalRequest(FocusNavigationDirection.Previous));
        }

        public static IPSxControls.ContentDialog EditDialog { get; set; }

        /// <summary>
        /// Skipped while scanning unless panel refresh is enabled; marshals to the UI thread.
        /// Reloads descriptors and fields from the node and rebuilds, without the event
        /// subscriptions that Set makes.
        /// </summary>
        public void Refresh()
        {
            if (GlobalContext.Instance.IsScanning && !SystemVariables.FieldsPanelRefresh) return;
            if (!CheckAccess())
                Dispatcher.BeginInvoke((Action)Refresh);
            else
            {
                Node node = Node;
                if (node == null) return;

                _descriptors = IndexingType.Fields;
                PrivateSet(Node.GetFields(node));
            }
        }

        #region Set method

        /// <summary>
        /// Writes into the focused control, advancing and selecting as the AutoNextField and
        /// IsSelectingText properties say.
        /// </summary>
        public bool SetField(string text)
        {
            return SetField(text, AutoNextField, IsSelectingText);
        }

        /// <summary>
        /// Returns false when the field has no control in this fieldset.
        /// </summary>
        public bool SetField(Field field, string text, bool autoAdvance = false, bool autoSelectText = true, bool focused = false)
        {
            System.Windows.Controls.Control item;
            if (!controls.TryGetValue(field, out item))
                return false;
            return SetField(item, text, autoAdvance, autoSelectText, focused);
        }
        #endregion

        #region  Save/Load values

        /// <summary>
        /// Keyed by name; when two fields share a name the later value wins.
        /// </summary>
        private void SaveValues()
        {
            if (_fields == null) return;
            _values = new Dictionary<string, object>();
            foreach (Field field in _fields)
                _values[field.Name] = field.Value;
        }

        private void LoadValues()
        {
            if (_fields == null || _values == null) return;
            foreach (Field field in _fields)
                if (_values.ContainsKey(field.Name)) field.Value = _values[field.Name];
        }

        /// <summary>
        /// Creates a uniquely named descriptor and opens the editor. Only on confirmation is it
        /// inserted after other, with values saved and restored by name; then the project is
        /// refactored and the node validated.
        /// </summary>
        private void CreateField(FieldDescriptor other)
        {
            if (_descriptors == null) return;

            FieldDescriptor descriptor = new FieldDescriptor(Babl.GetString("Field"));
            _descriptors.SetUniqueName(descriptor);

            bool? result = FieldDialog.Edit(descriptor, true);

            if (result != true) return;

            SaveValues();
            _descriptors.AddAfter(descriptor, other);
            LoadValues();
            if (Project.Current != null) Project.Current.Refactor();

            Node?.Validate(false);
        }

        /// <summary>
        /// Static guard that keeps Update(Field) from re-entering, across all instances, while
        /// dependencies are recomputed and Refresh may rebuild the grid.
        /// </summary>
        private static bool _refreshingDependencies = false;

        /// <summary>
        /// Refreshes the field's control when this fieldset shows the field; otherwise nothing
        /// happens.
        /// </summary>
        public void Update(Field field, bool isHighlightingZone = true)
        {
            System.Windows.Controls.Control item;
            if (controls.TryGetValue(field, out item))
            {
                Update(field, item);
            }
        }

        #endregion

        /// <summary>
        /// Leaving a node validates it (reading controls), runs Core validation unless scanning,
        /// ends editing and unsubscribes, all before _node is retargeted because FieldsSource reads
        /// through it. Only batch, document and page nodes whose item has fields get descriptors
        /// and fields. Core.Select runs with event handling on, then the grid is rebuilt and
        /// validated.
        /// </summary>
        public void Set(Node node)
        {

            Node currentNode = Node;
            if (currentNode != null && node != currentNode)
            {
                Validate();
                if (!GlobalContext.Instance.IsScanning && SystemVariables.EventHandling) Core.Validate(currentNode);
                currentNode.EndEdit();

                var item = FieldsSource;
                if (item != null)
                {
                    item.FieldsDefinitionChangedEvent -= OnFieldsDefinitionChanged;
                    item.FieldsChangedEvent -= OnFieldsChanged;
                }
                FocusedField = null;
            }

            if (node == null)
            {
                _node = null;
                _fields = null;
                return;
            }

            if (_node == null)
                _node = new WeakReference(node);
            else
                _node.Target = node;

            
            FieldCollection fields = null;
            _descriptors = null;

            // A field collection missing on the item is created from the indexing type first.
            if ((node.Type == ItemType.Batch || node.Type == ItemType.Document || node.Type == ItemType.Page) && FieldsSource != null)
            {
                if (IndexingType != null)
                {
                    _descriptors = IndexingType.Fields;
                    if (FieldsSource.Fields == null) FieldsSource.SetKind(IndexingType);
                    fields = FieldsSource.Fields;
                    if (fields != null && !IsScanning)
                        fields.CopyToGlobalVariables();

                    // Edit mode and subscriptions start only for a new node, so setting the same
                    // node again does not subscribe twice.
                    if (node != currentNode)
                    {
                        node.BeginEdit();
                        FieldsSource.FieldsDefinitionChangedEvent += OnFieldsDefinitionChanged;
                        FieldsSource.FieldsChangedEvent += OnFieldsChanged;
                    }
                }
            }

            if (SystemVariables.EventHandling) Core.Select(node);
            PrivateSet(fields);
            Validate();
        }

        /// <summary>
        /// Icons load on first use, checked through the Warning slot.
        /// </summary>
        private void PrivateSet(FieldCollection fields)
        {
            _fields = fields;
            if (Icons[Icon.Warning] == null) LoadIcons();

            Create();
        }

        /// <summary>
        /// Publishes the item's type name as "Page.Type", "Batch.Type" or "Document.Type" (any
        /// other kind uses the document key), then every field value under its descriptor's
        /// variable.
        /// </summary>
        private void SetVariables()
        {
            if (_fields == null) return;

            ItemWithFields item = Node?.GetItemWithFields();
            if (item != null)
            {
                switch (item.Type)
                {
                    case ItemType.Page:
                        GlobalContext.Instance.Variables["Page.Type"] = item.TypeName;
                        break;
                    case ItemType.Batch:
                        GlobalContext.Instance.Variables["Batch.Type"] = item.TypeName;
                        break;
                    default:
                        GlobalContext.Instance.Variables["Document.Type"] = item.TypeName;
                        break;
                }
            }

            foreach (var field in _fields)
                GlobalContext.Instance.Variables[field.Descriptor.Variable] = field.Value;
        }
        /// <summary>
        /// Publishes all values, lets the field recompute dependent fields, and, for non-page items
        /// whose naming expression uses this field's variable, renames the node from the expression
        /// when it gives a non-empty name. A true result from SetDependencies triggers Refresh.
        /// </summary>
        private void Update(Field field)
        {
            if (_refreshingDependencies) return;
            _refreshingDependencies = true;

            SetVariables();
            bool result = field.SetDependencies(GlobalContext.Instance.Variables, _fields, true);
            if (Node != null && Node.Type != ItemType.Page && Node.Item is ItemWithFields )
            {
                ItemWithFields folder = (ItemWithFields)Node.Item;
                if (field.Descriptor != null && folder.IndexingType?.Naming != null)
                {
                    string variable = field.Descriptor.Variable;
                    if (folder.IndexingType.Naming.DependsOn(variable))
                    {
                        GlobalContext.Instance.Variables[variable] = field.Value;
                        string name = folder.IndexingType.Naming.Evaluate(GlobalContext.Instance.Variables, false) as string;
                        if (!string.IsNullOrEmpty(name)) Node.Rename(name, true, true);
                    }
                }
            }
            if (result) Refresh();
            _refreshingDependencies = false;
        }

        /// <summary>
        /// Pushes the field's value into its control. Data-source fields recompute dependencies
        /// first and lists refresh themselves. Dates and booleans without a value leave the control
        /// unchanged. The indexing-type combo shows the node's type; other combos reload through
        /// update.
        /// </summary>
        private void Update(Field field, System.Windows.Controls.Control item)
        {
            FieldDescriptor descriptor = field.Descriptor;
            if (descriptor != null && descriptor.HasDataSource)
                Update(field);

            if (item is ListControl)
            {
                (item as ListControl).Update();
                return;
            }


            // DateTime values go to SelectedDate; a DateControl gets the raw text when the value
            // is not a DateTime.
            switch (descriptor.Type.BaseType)
            {
                case BaseType.Date:
                case BaseType.DateTime:
                    {
                        DatePicker datePicker = item as DatePicker;
                        DateControl dateControl = item as DateControl;
                        if (field.HasValue)
                        {
                            DateTime? date = field.Value as DateTime?;
                            if (datePicker != null)
                            {
                                datePicker.SelectedDate = date;
                            }
                            else if (dateControl != null)
                            {
                                if (date != null)
                                    dateControl.SelectedDate = date.Value;
                                else
                                    dateControl.SelectedText = field.ValueAsString;
                            }
                        }
                        break;
                    }
                case BaseType.Boolean:
                    {
                        ComboBox combo = item as ComboBox;
                        if (field.HasValue)
                        {
                            combo.SelectedIndex = (bool)field.Value ? 0 : 1;
                        }
                        break;
                    }
                default:
                    {
                        // The field named "IndexingTypes" shows the node's indexing type instead
                        // of a value list.
                        if (item is ComboBox)
                        {
                            if (descriptor.Name.Equals("IndexingTypes", StringComparison.InvariantCultureIgnoreCase))
                            {
                                Node node = Node;
                                if (node != null) ((ComboBox)item).SelectedItem = (node.Item as Folder).IndexingType;
                            }
                            else update((ComboBox)item, field);
                        }
                        else if (item is TextBox)
                        {
                            string text = field.ValueAsString;
                            if (field.Descriptor.IsMultiLines) text = text.Replace(";", Environment.NewLine);
                            if (IsSelectingText) (item as TextBox).SelectedText = text;
                            else
                            {
                                (item as TextBox).Text = text;
                                if (IsCaretAtEnd) (item as TextBox).CaretIndex = text.Length;
                            }

                            if (descriptor.IsNegativeInRed)
                            {
                                if (field.IsNegative) item.Foreground = Brushes.Red;
                                else item.ClearValue(System.Windows.Controls.Control.ForegroundProperty);
                            }
                        }
                        else if (item is ContentControl)
                        {
                            // A ContentControl whose content is a DockPanel holding a ComboBox
                            // gets its field cleared and the combo's selection reset.
                            ContentControl contentControl = item as ContentControl;
                            DockPanel dockPanel = contentControl.Content as DockPanel;
                            if (dockPanel != null)
                            {
                                ComboBox combo = dockPanel.Children.OfType<ComboBox>().FirstOrDefault();
                                if (combo != null) item = combo;
                            }
                            if (item is ComboBox)
                            {
                                field.Clear();
                                (item as ComboBox).SelectedIndex = -1;
                            }
                        }
                        break;
                    }
            }
        }

        /// <summary>
        /// Reloads a combo's items from the descriptor and reselects: by key position for key/value
        /// pairs, else by text, with empty text meaning no selection.
        /// </summary>
        private void update(System.Windows.Controls.Control control, Field field)
        {
            if (control == null || field == null)
                return;

            if (control is ListControl)
            {
                ListControl list = control as ListControl;
                list.Update();
            }
            if (control is ComboBox)
            {
                ComboBox combo = control as ComboBox;
                IEnumerable<object> values = field.Descriptor.GetValues();
                combo.ItemsSource = values;

                int index = -1;

                if (field.Descriptor.HasKeyValuePairs)
                {
                    int i = 0;
                    foreach (KeyValuePair<string, string> keyvaluepair in values)
                    {
                        if (keyvaluepair.Key == field.ValueAsString)
                        {
                            combo.SelectedIndex = i;
                            index = i;
                            break;
                        }
                        i++;
                    }
                }

                if (index < 0)
                {
                    string text = field.ValueAsString;
                    combo.SelectedItem = string.IsNullOrEmpty(text) ? null : text;
                }
            }
            return;
        }

        /// <summary>
        /// Values are kept by name as text, the fields rebuilt from the current definition, and the
        /// text assigned back through Value; then the whole tree is validated from the root.
        /// </summary>
        private void RefreshFields()
        {
            var item = FieldsSource;
            if (item == null) return;

            Dictionary<string, object> values = new Dictionary<string, object>();
            foreach (var field in item.Fields)
                values[field.Name] = field.ValueAsString;

            item.CreateFields();

            foreach (var field in item.Fields)
                if (values.ContainsKey(field.Name))
                    field.Value = values[field.Name];

            item.Node.RootNode.Validate(false);
        }

        /// <summary>
        /// Off the UI thread the call is re-queued with focused false and reports true at once. The
        /// full text goes into the field through SetUserValue before any control is touched.
        /// </summary>
        private bool SetField(System.Windows.Controls.Control item, string text, bool autoAdvance = false, bool autoSelectText = true, bool focused = false)
        {
            if (!CheckAccess())
            {
                Dispatcher.BeginInvoke((Action)(() => SetField(item, text, autoAdvance, autoSelectText, false)));
                return true;
            }

            if (focused) Focus(item);

            Field field = GetField(item);
            field.SetUserValue(Node, text);
            field.PropertyChanged -= FieldPropertyChanged;
            field.PropertyChanged += FieldPropertyChanged;

            // Single-line fields show only the first line, while the field keeps what SetUserValue
            // stored.
            if (!field.Descriptor.IsMultiLines) text = text.FirstLine();

            DatePicker datePicker = item as DatePicker;
            if (datePicker != null)
            {
                // Date text that fails to parse is ignored; the field already holds the value.
                try
                {
                    datePicker.Text = text;
                }
                catch (Exception) { }

                if (autoAdvance) NextField();
                return true;
            }

            DateControl dateControl = item as DateControl;
            if (dateControl != null)
            {
                try
                {
                    dateControl.SelectedText = text;
                }
                catch (Exception) { }

                if (autoAdvance) NextField();
                return true;
            }

            ComboBox combo = item as ComboBox;
            if (combo != null)
            {
                // Editable combos take the text; others select by SelectedValue.
                if (combo.IsEditable)
                    combo.Text = text;
                else
                    combo.SelectedValue = text;

                if (autoAdvance) NextField();
                return true;
            }

            // A ListControl is refreshed, then the TextBox check fails and false is returned.
            ListControl list = item as ListControl;
            if (list != null)
                list.Update();

            TextBox textBox = item as TextBox;
            if (textBox != null)
            {
                if (field.Descriptor.IsMultiLines) text = text.Replace(";", Environment.NewLine);
                if (IsSelectingText) textBox.SelectedText = text;
                else
                {
                    textBox.Text = text;
                    if (IsCaretAtEnd) textBox.CaretIndex = text.Length;
                }
                if (autoAdvance) NextField();
                else if (autoSelectText) textBox.SelectAll();

                return true;
            }
            return false;
        }

        /// <summary>
        /// Uses the focused control; false when nothing is focused.
        /// </summary>
        private bool SetField(string value, bool autoAdvance = false, bool autoSelectText = true, bool focused = false)
        {
            System.Windows.Controls.Control item = FocusedItem;
            return item != null && SetField(item, value, autoAdvance, autoSelectText, focused);
        }

        /// <summary>
        /// The text comes from zone.Value, or from evaluating the zone when that is empty. The
        /// detected rectangle of a zone inside a collection is converted from pixels to hundredths
        /// of an inch with the zone's image info, or with the temporary zone's. A zone without a
        /// value gives an empty text and its bounding rectangle. The location is set before the
        /// text.
        /// </summary>
        private bool SetField(Field field, Zone zone, bool autoAdvance = false, bool autoSelectText = true, bool focused = false)
        {
            string value = "";
            CIDRSRect rectangle;
            if (zone.HasValue)
            {
                value = zone.Value;
                if (string.IsNullOrEmpty(value)) value = zone.GetValue((VariableCollection)null);
                rectangle = zone.DetectedRect;

                ZoneCollection zoneCollection = zone.Parent as ZoneCollection;
                if (zoneCollection != null)
                {
                    var image = zone.ImageInfo ?? (Zone.Temporary != null ? Zone.Temporary.ImageInfo : null);
                    if (image != null)
                        image.ConvertPixelToCentiInch(rectangle);
                }
            }
            else
            {
                rectangle = zone.BoundingRect;
            }
            field.SetLocation(rectangle);
            return SetField(field, value, autoAdvance, autoSelectText, focused);
        }

        /// <summary>
        /// Labels and value controls carry their Field as DataContext; any other element, or a
        /// non-Control, gives null.
        /// </summary>
        private static Field GetField(UIElement item)
        {
            System.Windows.Controls.Control control = item as System.Windows.Controls.Control;
            return control?.DataContext as Field;
        }

        /// <summary>
        /// A table fieldset shows the fields of the current line when the table field provides
        /// them.
        /// </summary>
        private IEnumerable<Field> GetFields()
        {
            if (Field?.CurrentFields != null) return Field.CurrentFields;
            return _fields;
        }

        /// <summary>
        /// The previous text is passed along as the old value, then other fieldsets showing the
        /// same field are told to refresh it.
        /// </summary>
        private void SetFieldValue(Field field, object value, bool withoutValidation = false)
        {
            field.SetUserValue(Node, value, withoutValidation, field.ValueAsString);
            GlobalContext.SendEvent("UpdateFieldsetUIs", new object[] { this, field, value });
        }

        /// <summary>
        /// Copies a control's content into its field, skipping non-editable fields. isRefreshing is
        /// held so writing the value does not trigger a rebuild. Finally non-data-source fields run
        /// dependency and naming updates here, data-source ones having done so in Update(Field,
        /// Control).
        /// </summary>
        private void ReadValue(System.Windows.Controls.Control item)
        {
            Field field = GetField(item);
            if (field == null || !field.IsEditable) return;

            var isRefreshingTemp = isRefreshing;
            isRefreshing = true;

            FieldDescriptor descriptor = field.Descriptor;
            switch (descriptor.Type.BaseType)
            {
                case BaseType.Date:
                case BaseType.DateTime:
                    {
                        // A DatePicker's inner TextBox gives both the picker's date and its text;
                        // the text is written last.
                        if (item is DateControl dateControl)
                        {
                            SetFieldValue(field, dateControl.SelectedText);
                        }
                        else if (item is Calendar calendar)
                        {
                            DateTime? date = calendar.SelectedDate;
                            if (date != null) SetFieldValue(field, calendar.SelectedDate);
                        }
                        else
                        {
                            DatePicker datePicker = Helper.GetParent<DatePicker>(item);
                            if (datePicker?.SelectedDate != null) SetFieldValue(field, datePicker.SelectedDate);

                            if (item is TextBox textBox) SetFieldValue(field, textBox.Text);
                        }
                        break;
                    }

                case BaseType.Boolean:
                    {
                        ComboBox combo = item as ComboBox;
                        var index = combo?.SelectedIndex;
                        // Index 0 is "True" as built in CreateTrueFalse; no selection leaves the
                        // field unchanged.
                        if (index >= 0) SetFieldValue(field, index == 0);
                        break;
                    }
                default:
                    {
                        ComboBox combo = item as ComboBox;
                        TextBox textBox = item as TextBox;

                        // A focused inner part of a combo falls back to the combo registered for
                        // the field.
                        if (combo == null && controls.ContainsKey(field)) combo = controls[field] as ComboBox;
                        if (combo != null)
                        {
                            string key = null;
                            // An editable combo gives its text, otherwise the selected item. A
                            // pair gives its Key; for key/value fields a display text is mapped
                            // back to its Key.
                            object value = combo.IsEditable ? combo.Text : combo.SelectedItem;

                            IEnumerable<object> values = field.Descriptor.GetValues();
                            if (value is KeyValuePair<string, string> pair)
                            {
                                value = pair.Key;
                                key = pair.Value;
                            }
                            else if (field.Descriptor != null && field.Descriptor.HasKeyValuePairs && value is string)
                            {
                                foreach (KeyValuePair<string, string> keyvaluepair in values)
                                {
                                    if (keyvaluepair.Value == (string)value)
                                    {
                                        value = keyvaluepair.Key;
                                        key = keyvaluepair.Value;
                                        break;
                                    }
                                }
                            }

                            // Only history or data-source combos are written; afterwards the combo
                            // shows the display text, or the field's text when no pair matched.
                            if (field.Descriptor != null && (field.Descriptor.HasHistory || field.Descriptor.HasDataSource) && 
                                controls.Keys.Contains(field) && controls[field] is ComboBox)
                            {
                                SetFieldValue(field, value);
                                if (key == null) key = field.ValueAsString;
                                combo.Text = key;
                            }
                        }
                        else if (textBox != null)
                        {
                            // Line breaks become ";" when stored. A valid value is written back in
                            // the field's own formatting, and a history or data-source combo for
                            // the same field mirrors the text.
                            string value = textBox.Text;
                            if (descriptor.IsMultiLines) value = value.Replace(Environment.NewLine, ";");
                            SetFieldValue(field, value);

                            if (field.HasValue && field.IsValid)
                            {
                                string text = field.ValueAsString;
                                if (descriptor.IsMultiLines) text = text.Replace(";", Environment.NewLine);
                                string fieldValue = text;
                                textBox.Text = fieldValue;
                                if (IsCaretAtEnd) textBox.CaretIndex = fieldValue.Length;
                            }
                            if (controls.Keys.Contains(field) && controls[field] is ComboBox && field.Descriptor != null && (field.Descriptor.HasHistory || field.Descriptor.HasDataSource))
                            {
                                var combo2 = controls[field] as ComboBox;
                                var valueAsString = field.ValueAsString;
                                combo2.Text = valueAsString;
                            }
                        }
                        if (descriptor.IsNegativeInRed)
                        {
                            if (field.IsNegative) item.Foreground = Brushes.Red;
                            else item.ClearValue(System.Windows.Controls.Control.ForegroundProperty);
                        }
                        break;
                    }
            }

            // Data-source fields already recomputed dependencies when their control was updated.
            if (field.Descriptor != null && !field.Descriptor.HasDataSource)
                Update(field);

            isRefreshing = isRefreshingTemp;
        }

        /// <summary>
        /// Reads only editable fields that have a control here.
        /// </summary>
        private void ReadValue(Field field)
        {
            System.Windows.Controls.Control item;
            if (field.IsEditable && controls.TryGetValue(field, out item))
            {
                ReadValue(item);
            }
        }

        /// <summary>
        /// Skipped while refreshing or when the grid holds at most one element. Field validation is
        /// suspended for the bulk read, and both flags are restored in finally.
        /// </summary>
        private void ReadValues()
        {
            if (isRefreshing || FieldsPanel.Children.Count <= 1) return;

            try
            {
                isRefreshing = true;
                Field.IsIgnoringValidation = true;
                foreach (Field field in _fields)
                    ReadValue(field);
            }
            finally
            {
                Field.IsIgnoringValidation = false;
                isRefreshing = false;
            }
        }
        #region table methods
        /// <summary>
        /// Only for table fieldsets: returns for a missing or deleted table field and throws when
        /// Field is not Void. Rebuilds, then focuses the first control.
        /// </summary>
        private void UpdateTable()
        {
            Field field = Field;
            if (field == null || field.IsDeleted)
                return;

            if (field.Descriptor.Type.BaseType != BaseType.Void)
                throw new Exception();

            Create();

            if (!controls.Any())
                return;

            var first = controls.First();
            var item = first.Value;
            Focus(item);
        }

        /// <summary>
        /// Shows a one-based counter clamped to the line count. Example: FieldIndex 2 of 5 shows
        /// "3/5"; with no lines min(1, 0) gives "0/0".
        /// </summary>
        private void UpdateTableHeader()
        {
            string tableCounter = null;
            if (Field != null)
            {
                int index = Math.Min(Field.FieldIndex + 1, Field.FieldCount);
                tableCounter = string.Format("{0}/{1}", index, Field.FieldCount);
            }
            TableFieldCounter.Content = tableCounter;
            UpdateTableInvalidLine();
        }

        /// <summary>
        /// Queued on the dispatcher, so it can be called from any handler; the marker shows when
        /// the table field is invalid.
        /// </summary>
        private void UpdateTableInvalidLine()
        {
            Dispatcher.BeginInvoke((Action)(() => 
            {
                imgExpressionInvalid.Visibility =
                (Field != null && !Field.IsValid) ? Visibility.Visible : Visibility.Collapsed;
            }));
        }
        #endregion

        #region Focus methods

        /// <summary>
        /// A field without a control here clears this fieldset's focus and returns false. Otherwise
        /// the fieldset takes focus and the control is focused unless the field is already the
        /// focused one.
        /// </summary>
        public bool FocusField(Field field)
        {
            System.Windows.Controls.Control item;
            if (!controls.TryGetValue(field, out item))
            {
                SetFocused(null, null);
                return false;
            }

            Focus();

            if (FocusedField != field)
                FocusItem(item, field);
            return true;
        }

        /// <summary>
        /// Records focus only when it lands on one of this fieldset's own controls, and not while
        /// refreshing.
        /// </summary>
        protected override void OnGotKeyboardFocus(KeyboardFocusChangedEventArgs e)
        {
            if (isRefreshing) return;
            base.OnLostKeyboardFocus(e);

            System.Windows.Controls.Control item = e.NewFocus as System.Windows.Controls.Control;
            if (item != null && controls.ContainsValue(item))
                SetFocused(item);
        }

        /// <summary>
        /// When focus moves from one control to another, the control losing it is read back and
        /// validated, except when both sit inside the same DateControl.
        /// </summary>
        protected override void OnLostKeyboardFocus(KeyboardFocusChangedEventArgs e)
        {
            if (isRefreshing) return;
            base.OnLostKeyboardFocus(e);

            System.Windows.Controls.Control item = e.NewFocus as System.Windows.Controls.Control;
            if (item != null)
            {
                System.Windows.Controls.Control old = e.OldFocus as System.Windows.Controls.Control;
                if (old != null)
                {
                    DateControl oldDateControl = Helper.GetParent<DateControl>(item);
                    if (oldDateControl != null)
                    {
                        DateControl newDateControl = Helper.GetParent<DateControl>(old);
                        if (newDateControl == oldDateControl)
                            return;
                    }

                    Validate(old);
                }
            }
        }

        /// <summary>
        /// GotFocus bubbles; marking it handled keeps a parent fieldset's handler on the nested
        /// fieldset from also taking it.
        /// </summary>
        private void OnGotFocus(object sender, RoutedEventArgs e)
        {
            SetFocused(sender as System.Windows.Controls.Control);
            e.Handled = true;
        }

        /// <summary>
        /// Acts only when the control itself raised the event, not when it bubbled up from one of
        /// its inner parts, and not while refreshing.
        /// </summary>
        private void OnValueLostFocus(object sender, RoutedEventArgs e)
        {
            if (isRefreshing || !Equals(e.OriginalSource, e.Source)) return;
            RemoveFocus(sender as System.Windows.Controls.Control);
        }

        /// <summary>
        /// Ignores null and the item already focused. Clearing goes through SetFocused(null, null),
        /// which deselects each fieldset's old field and resets its focus properties.
        /// </summary>
        private void SetFocused(System.Windows.Controls.Control item)
        {
            if (item == null || item == FocusedItem)
                return;

            // Fieldsets rule other fieldsets
            foreach (var fieldset in _fieldsets)
                fieldset.SetFocused(null, null);

            SetFocused(item, GetField(item));
        }

        /// <summary>
        /// Deselects the old field and, with event handling on, validates. Stores the new item and
        /// field, reports to the parent fieldset, and records the field's validity for the Enter
        /// key. The new field is marked selected, data-source combos reload, and FocusChangedEvent
        /// fires.
        /// </summary>
        private void SetFocused(System.Windows.Controls.Control item, Field field)
        {
            System.Windows.Controls.Control oldItem = FocusedItem;
            if (oldItem != null)
            {
                Field oldField = GetField(oldItem);
                if (oldField != null) oldField.IsSelected = false;
                if (SystemVariables.EventHandling) Validate(item);
            }

            if (field == null && item != null)
                field = GetField(item);

            FocusedItem = item;
            OnPropertyChanged("FocusedItem");

            // A fieldset reports to its parent
            if (item != null)
            {
                // The parent sees this nested fieldset as its focused item and the table field,
                // its DataContext from Create, as the focused field.
                FieldsetUI fieldset = Helper.FindLogicalAncestor<FieldsetUI>(this);
                if (fieldset != null)
                {
                    fieldset.FocusedItem = this;
                    fieldset.FocusedField = DataContext as Field;
                }
                Current = this;
            }

            FocusedField = field;
            _wasValid = field?.IsValid ?? true;
            OnPropertyChanged("FocusedField");


            if (field == null) return;
            field.IsSelected = true;

            if (field.Descriptor != null && field.Descriptor.HasDataSource)
                update(item, field);

            FocusChangedEvent?.Invoke(this);
        }

        /// <summary>
        /// Losing focus reads the control back and validates the node.
        /// </summary>
        private void RemoveFocus(System.Windows.Controls.Control item)
        {
            Validate(item);
        }
        #endregion

        #region focus directives
        /// <summary>
        /// Exceptions from Focus are swallowed.
        /// </summary>
        private void Focus(IInputElement item)
        {
            try
            {
                item.Focus();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// A DockPanel-wrapped combo is focused through its inner combo. Date and list controls
        /// focus themselves. Other controls are focused again at Input priority, after the current
        /// input handling; a TextBox is also focused right away. Then focus is recorded.
        /// </summary>
        private void FocusItem(System.Windows.Controls.Control item, Field field = null)
        {
            Focus();
            Current = this;
            if (item is ContentControl)
            {
                ContentControl contentControl = item as ContentControl;
                DockPanel dockPanel = contentControl.Content as DockPanel;
                if (dockPanel != null)
                {
                    ComboBox combo = dockPanel.Children.OfType<ComboBox>().FirstOrDefault();
                    if (combo != null) item = combo;
                }
            }

            item.BringIntoView();

            if (item is DateControl)
                ((DateControl)item).SetFocus();
            else if (item is ListControl)
                ((ListControl)item).SetFocus();
            else
            {
                if (item is TextBox) Focus(item);
                Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Input, (Action)(() => Focus(item)));
            }

            if (field == null) field = GetField(item);
            SetFocused(item, field);
        }

        #endregion

        /// <summary>
        /// Reads the control back unless input is disabled or readValue is false. Runs Core
        /// validation with event handling on, validates the node and, for non-batch nodes, its
        /// batch ancestor, and copies the node's fields to global variables. A true Core result
        /// rebuilds the grid. Returns whether the node is valid; with no node, true.
        /// </summary>
        private bool Validate(System.Windows.Controls.Control item, bool readValue = true)
        {
            if (!IsInputDisabled && readValue) ReadValue(item);

            Node fieldTable = Node;
            if (fieldTable == null) return true;
            var result = false;
            if(SystemVariables.EventHandling)
            {
                result = Core.Validate(fieldTable);
            }
            fieldTable.Validate(false);
            if (fieldTable.Type != ItemType.Batch)
            {
                Node node = fieldTable.GetAncestor(ItemType.Batch);
                node?.Validate(false);
                fieldTable.GetFields()?.CopyToGlobalVariables();
            }

            if (result) Create();
            return !fieldTable.IsInvalid;
        }

        /// <summary>
        /// Reads all controls back unless input is disabled, validates the node and returns whether
        /// the collection is valid; true when no fields are set.
        /// </summary>
        public bool Validate()
        {
            if (_fields == null) return true;
            if (!IsInputDisabled) ReadValues();
            Node node = Node;
            if (node != null) node.Validate(false);
            return !_fields.IsInvalid();
        }

        #region FieldTools

        /// <summary>
        /// The focused control is read back and validated first, then the sender is focused, with
        /// failures of FocusItem ignored. Menu entries 0, 1, 2, 4 and 5 show only with design
        /// permission; entry 3 is left as it is.
        /// </summary>
        public void ShowToolsMenu(System.Windows.Controls.Control sender = null)
        {
            if (FocusedItem != null) RemoveFocus(FocusedItem);

            if (sender != null)
            {
                Focus(sender);
                try
                {
                    FocusItem(sender);
                }
                catch
                { }
            }

            ToolsMenu.PlacementTarget = this;
            ToolsMenu.IsOpen = true;

            Helper.SetVisibility(HasDesignPermission, ToolsMenu.Items[0] as FrameworkElement, ToolsMenu.Items[1] as FrameworkElement, ToolsMenu.Items[2] as FrameworkElement, ToolsMenu.Items[4] as FrameworkElement, ToolsMenu.Items[5] as FrameworkElement);
        }

        /// <summary>
        /// Appends to the focused field's text; with no focused field SetValue does nothing.
        /// </summary>
        public void AppendValue(string text)
        {
            SetValue(FocusedField?.ValueAsString + text);
        }

        /// <summary>
        /// Does nothing while the fieldset is hidden or when the focused field is missing or not
        /// editable.
        /// </summary>
        public void SetValue(string text)
        {
            if (!IsVisible) return;
            Field field = FocusedField;
            if (field != null && field.IsEditable)
            {
                SetField(field, text);
                FocusDateTimeField(field);
            }
        }

        /// <summary>
        /// Routes the update to whichever registered fieldset shows the field; nothing happens when
        /// none does.
        /// </summary>
        public void UpdateField(Field field, bool highlight)
        {
            FieldsetUI owner = GetOwner(field);
            owner?.Update(field, highlight);
        }
        #endregion
		
		
		/// <summary>
		/// Alt with an arrow key passes through so the Alt+Left/Right table gestures still work;
		/// other Alt combinations are marked handled.
		/// </summary>
		private void OnKeyDown(object sender, KeyEventArgs e)
        {
            // Don't allow any Alt+Key combination for grids
            if (Keyboard.IsKeyDown(Key.LeftAlt) || Keyboard.IsKeyDown(Key.System))
            {
                if (Keyboard.IsKeyDown(Key.Left)
                    || Keyboard.IsKeyDown(Key.Right)
                    || Keyboard.IsKeyDown(Key.Down)
                    || Keyboard.IsKeyDown(Key.Up))
                {
                    return;
                }

                e.Handled = true;
            }
        }
	
    }
}
