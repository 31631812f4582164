/*
 * Property panel for one ScriptType: its name, compiled functions, errors and warnings. Initialize
 * must be called before the commands run, since Browse, Edit and refresh all dereference the
 * scriptType field, which the constructor leaves null while binding a new ScriptType(null).
 * Choosing a file sets the script's relative path and recompiles; refresh compiles the whole
 * parent ScriptTypeCollection, rebinds the three lists and picks the tab to show. Column headers
 * sort the function list, toggling direction on repeated clicks, and double-clicking a row or
 * pressing its call button opens FunctionTypeDialog.
 */
using IPSxControls;
using IPSxCore;
using IPSxServiceApi;
using Microsoft.Win32;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;
using Commands = IPSxControls.Commands;

namespace IPSxDesigner
{
    /// <summary>
    /// Interaction logic for ScriptTypeProperties.xaml
    /// </summary>
    public partial class ScriptTypeProperties : IPSxControls.EditableControl
    {
        #region Field

        /// <summary>
        /// Stays null until Initialize sets it.
        /// </summary>
        private ScriptType scriptType;
        /// <summary>
        /// Together with lastDirection this remembers the sorted column, so a second click on it
        /// reverses the order.
        /// </summary>
        private GridViewColumnHeader lastHeaderClicked = null;
        private ListSortDirection lastDirection = ListSortDirection.Ascending;

        #endregion //Field

        #region Constructor

        public ScriptTypeProperties()
        {
            // Set before InitializeComponent so bindings created while loading the XAML already
            // have an object.
            DataContext = new ScriptType(null);
            InitializeComponent();
            SetCommandBindings();
        }

        #endregion //Constructor

        #region Methods

        public void Initialize(ScriptType scriptType)
        {
            this.scriptType = scriptType;
            DataContext = scriptType;
            // The name box edits this object directly; EndEdit's ForceSave pushes pending text
            // into it.
            txtName.Object = scriptType;

            refresh();
        }

        private void Browse(object sender, RoutedEventArgs e)
        {
            if (Project.Current == null)
                return;

            string path = scriptType.FullPath;
            var dlg = new OpenFileDialog();
            dlg.Title = WPFLocalizeExtension.Engine.Babl.GetString("SelectScript");
            dlg.RestoreDirectory = true;
            // Example: with an empty FullPath the dialog opens in the project folder; otherwise it
            // starts from the script's own path.
            dlg.InitialDirectory = string.IsNullOrWhiteSpace(path) ? Project.Current.Path : path;
            // Only .dll, .cs and .vb files are listed, under a localized description.
            dlg.Filter = WPFLocalizeExtension.Engine.Babl.GetString("ScriptFiles") + "|*.dll;*.cs;*.vb";
            if (dlg.ShowDialog() != true)
                return;

            // Reached only when the dialog returns true.
            OnPathChanged(dlg.FileName);
        }

        private void Edit(object sender, RoutedEventArgs e)
        {
            string path = scriptType.FullPath;
            if (string.IsNullOrWhiteSpace(path))
                return;

            try
            {
                var process = new System.Diagnostics.Process();
                process.StartInfo.FileName = path;
                process.StartInfo.Verb = "Open";
                // With the Open verb and shell execution, the operating system launches whatever
                // application is associated with the file's extension; any exception from Start is
                // caught and dropped.
                process.StartInfo.UseShellExecute = true;
                process.StartInfo.CreateNoWindow = true;
                process.StartInfo.RedirectStandardOutput = false;
                process.Start();
            }
            catch (Exception)
            {
            }
        }

        private void refresh()
        {
            (scriptType.Parent as ScriptTypeCollection).CompileScripts();
            ctlFunctions.ItemsSource = scriptType.Functions;
            ctlErrors.ItemsSource = scriptType.Errors;
            ctlWarnings.ItemsSource = scriptType.Warnings;

            // When the first compile yields no functions, the collection is compiled a second
            // time.
            if (scriptType.Functions.Count == 0)
                (scriptType.Parent as ScriptTypeCollection).CompileScripts();

            // With errors present the Errors tab is brought forward and the count shown; otherwise
            // the Functions tab is selected.
            if (scriptType.Errors.Count > 0)
            {
                tabErrors.IsSelected = true;
                txtNbErrors.Visibility = Visibility.Visible;
            }
            else
            {
                txtNbErrors.Visibility = Visibility.Hidden;
                tabFunctions.IsSelected = true;
            }
        }

        private void Refresh(object sender, RoutedEventArgs e)
        {
            refresh();
        }

        private void GridViewColumnHeader_Click(object sender, RoutedEventArgs e)
        {
            var headerClicked = e.OriginalSource as GridViewColumnHeader;
            if (headerClicked != null)
            {
                // The padding header is the filler area to the right of the last column, which has
                // no data to sort.
                if (headerClicked.Role != GridViewColumnHeaderRole.Padding)
                {
                    ListSortDirection direction;
                    // Example: clicking a new column sorts ascending, clicking it again
                    // descending, and a third click ascending again.
                    if (!ReferenceEquals(headerClicked, lastHeaderClicked))
                    {
                        direction = ListSortDirection.Ascending;
                    }
                    else
                    {
                        if (lastDirection == ListSortDirection.Ascending)
                        {
                            direction = ListSortDirection.Descending;
                        }
                        else
                        {
                            direction = ListSortDirection.Ascending;
                        }
                    }

                    // The header text is used as the sort property path, so header strings must
                    // match FunctionType property names.
                    var columnBinding = headerClicked.Column.Header as string;
                    Sort(columnBinding, direction);

                    if (direction == ListSortDirection.Ascending)
                    {
                        headerClicked.Column.HeaderTemplate = Resources["HeaderTemplateArrowUp"] as DataTemplate;
                    }
                    else
                    {
                        headerClicked.Column.HeaderTemplate = Resources["HeaderTemplateArrowDown"] as DataTemplate;
                    }

                    // Remove arrow from previously sorted header 
                    if (lastHeaderClicked != null && !ReferenceEquals(lastHeaderClicked, headerClicked))
                    {
                        lastHeaderClicked.Column.HeaderTemplate = null;
                    }

                    lastHeaderClicked = headerClicked;
                    lastDirection = direction;
                }
            }
        }

        private void Sort(string sortBy, ListSortDirection direction)
        {
            // The default view is shared by every control bound to the same collection; clearing
            // its descriptions first keeps the sort to a single column.
            ICollectionView dataView = CollectionViewSource.GetDefaultView(ctlFunctions.ItemsSource);

            dataView.SortDescriptions.Clear();
            SortDescription sortDescription = new SortDescription(sortBy, direction);
            dataView.SortDescriptions.Add(sortDescription);

            dataView.Refresh();
        }

        private void CallButton_Click(object sender, RoutedEventArgs e)
        {
            // Walks up from the clicked button to its row, whose DataContext is that row's
            // FunctionType.
            var item = Helper.GetParent<ListViewItem>(sender);
            if (item == null)
                return;

            var functionType = item.DataContext as FunctionType;
            FunctionTypeDialog.ShowDialog(functionType, null);
        }

        private void ctlFunctions_PreviewMouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            if (ctlFunctions.SelectedItem == null)
                return;

            // make sure the row was clicked
            var visual = e.OriginalSource as DependencyObject;
            // Climbs from the clicked element to its nearest Control ancestor to learn which part
            // of the list was hit.
            while (!(visual is Control))
            {
                visual = VisualTreeHelper.GetParent(visual);
            }

            // Double-clicks on scroll bar parts (RepeatButton, Thumb) or on column headers are
            // ignored, so only rows open the dialog.
            if (!(visual is RepeatButton || (visual is Thumb || visual is GridViewColumnHeader)))
            {
                var functionType = ctlFunctions.SelectedItem as FunctionType;

                FunctionTypeDialog.ShowDialog(functionType, null);
            }
        }

        void SetCommandBindings()
        {
            CommandBindings.Add(new System.Windows.Input.CommandBinding(Commands.Browse.Command, new ExecutedRoutedEventHandler(Browse)));
            CommandBindings.Add(new System.Windows.Input.CommandBinding(Commands.EditScript.Command, new ExecutedRoutedEventHandler(Edit)));
            CommandBindings.Add(new System.Windows.Input.CommandBinding(Commands.RefreshScript.Command, new ExecutedRoutedEventHandler(Refresh)));
        }

        void OnPathChanged(string newPath)
        {
            // The path is stored before refresh so recompilation uses the newly chosen file.
            scriptType.SetRelativePath(newPath);

            refresh();
        }

        #endregion //Methods

        public override void EndEdit()
        {
            // Commits any pending text in the name box when editing ends.
            txtName.ForceSave();
        }
    }
}
