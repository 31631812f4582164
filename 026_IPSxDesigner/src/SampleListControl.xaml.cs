/*
 * Shows image definitions (samples) in the list lst and keeps the owner's current image in step
 * with the selection. Setting Images moves the list selection to the collection's CurrentImage and
 * raises PropertyChanged. Selecting an item records it as the CurrentImage of its nearest
 * IndexingDefinition ancestor, else of the current project. Double-clicking does the same, then
 * selects the first operation for editing or, when there are none, hides this list and shows the
 * image in the shared ImageViewer. The Rename command edits the sample's ImageName through
 * RenameSampleControl.
 */
using IPSxCore;
using IPSxControls;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using IPSxServiceApi;


namespace IPSxDesigner
{
    /// <summary>
    /// Interaction logic for SampleListControl.xaml
    /// </summary>
    public partial class SampleListControl : UserControl, INotifyPropertyChanged
    {
        #region Properties

        private ImageDefinitionCollection _images;
        public ImageDefinitionCollection Images
        {
            get
            {
                return _images;
            }
            set
            {
                _images = value;
                // A null collection leaves the current selection untouched; PropertyChanged is
                // raised in both cases.
                if (_images != null)
                    lst.SelectedValue = _images.CurrentImage;
                OnPropertyChanged("Images");
            }
        }

        /// <summary>
        /// Static and reassigned by each constructor, so it refers to the list of the most recently
        /// created instance.
        /// </summary>
        public static System.Windows.Controls.ListView CurrentListView { get; private set; }
        #endregion // Properties

        #region Constructor

        public SampleListControl()
        {
            InitializeComponent();
            this.DataContext = this;
            CurrentListView = lst;
            SetCommandBindings();
        }

        private void SetCommandBindings()
        {
            this.CommandBindings.Add(new CommandBinding(IPSxControls.Commands.RenameSample.Command, RenameSample, CanRenameSample));
        }

        private void CanRenameSample(object sender, CanExecuteRoutedEventArgs canExecuteRoutedEventArgs)
        {
            // Rename is offered only while a sample is selected.
            canExecuteRoutedEventArgs.CanExecute = lst.SelectedItem != null;
        }

        private void RenameSample(object sender, ExecutedRoutedEventArgs executedRoutedEventArgs)
        {
            var selectedImageData = lst.SelectedItem as ImageDefinition;

            if (selectedImageData == null)
                return;

            string name = RenameSampleControl.ShowDialog(selectedImageData.ImageName);
            // Cancel or an empty result leaves ImageName unchanged.
            if (!string.IsNullOrEmpty(name))
                selectedImageData.ImageName = name;
        }
        #endregion Constructor

        public event PropertyChangedEventHandler PropertyChanged;

        internal void OnPropertyChanged(string propertyName)
        {
            // The null check lets the event be raised with no subscribers.
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }

        private void imagesList_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {  
            var selectedImageData = lst.SelectedItem as ImageDefinition;
            if (selectedImageData == null)
                return;

            // An indexing ancestor takes precedence over the project; with neither present the
            // selection is not recorded anywhere.
            var indexing = selectedImageData.FindAncestorOfType<IndexingDefinition>();
            if (indexing != null)
                indexing.CurrentImage = selectedImageData;
            else
                if (Project.Current != null)
                {
                    Project.Current.CurrentImage = selectedImageData;
                }
        }

        void Select(SettingsCollection operations, Node node)
        {
            // Null operations do nothing; a non-empty collection selects its first Settings for
            // editing.
            if (operations == null)
                return;
            else if (operations.Count > 0)
            {
                DesignerHelper.SelectItem(operations.First<Settings>());
            }
            else
            {
                // With no operations the list is hidden and the viewer shows the image's node, and
                // the empty collection itself is selected.
                Visibility = Visibility.Hidden;
                IPSxControls.ImageViewer.Instance.Set(node, null, false, true);
                IPSxControls.ImageViewer.Instance.Visibility = Visibility.Visible;
                DesignerHelper.SelectItem(operations);
            }
        }
        private void lst_PreviewMouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            var selectedImageData = lst.SelectedItem as ImageDefinition;
            if (selectedImageData == null)
                return;
            var indexing = selectedImageData.FindAncestorOfType<IndexingDefinition>();
            if (indexing != null)
            {
                indexing.CurrentImage = selectedImageData;
                Select(indexing.Operations, selectedImageData.Image.Node);
            }
            else
            {
                // Falls back to the current project when the sample has no indexing ancestor.
                var project = Project.Current;
                project.CurrentImage = selectedImageData;
                Select(project.Operations, selectedImageData.Image.Node);
            }
        }

        private void lst_Drop(object sender, DragEventArgs e)
        {
        }
        private void lst_DragEnter(object sender, DragEventArgs e)
        {
        }
    }
}
