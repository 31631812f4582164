/*
 * Edits the input types of the current project: a list shows them, and selecting one asks the
 * plugin's factory for a settings control, which is shown in the Settings host below the list.
 * Routed commands rename the selected input type through a dialog, or delete it after a
 * confirmation, moving the selection to a neighbour. BeginEdit must run before the commands can
 * act, because it binds Project to Project.Current and publishes AddSource and DeleteInputType
 * through static delegates so that code holding no reference to this control can trigger them.
 */
using IPSxCore;
using IPSxServiceApi;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using InputType = IPSxServiceApi.InputType;
using Commands = IPSxControls.Commands;

namespace IPSxDesigner
{
    /// <summary>
    /// Interaction logic for ProjectSourceControl.xaml
    /// </summary>
    public partial class ProjectSourceControl : IPSxControls.EditableControl
    {
        /// <summary>
        /// Holds the settings control built by the plugin factory for the selected input type, or
        /// null when nothing is selected or the plugin has no factory.
        /// </summary>
        public static readonly DependencyProperty UserInterfaceProperty = DependencyProperty.Register("UserInterface", typeof(UserControl), typeof(ProjectSourceControl));

        public static readonly DependencyProperty ProjectProperty = DependencyProperty.Register("Project", typeof(Project), typeof(ProjectSourceControl));

        /// <summary>
        /// Static, so BeginEdit on any instance overwrites them with that instance's methods; they
        /// stay null until some instance has begun editing.
        /// </summary>
        public static System.Action AddSourceCallBack = null;
        public static System.Action DeleteInputTypeCallBack = null;

        public Project Project
        {
            get { return (Project)GetValue(ProjectProperty); }
            set { SetValue(ProjectProperty, value); }
        }

        public UserControl UserInterface
        {
            get { return (UserControl)GetValue(UserInterfaceProperty); }
            set { SetValue(UserInterfaceProperty, value); }
        }

        public ProjectSourceControl()
        {
            InitializeComponent();
            // Bindings in the XAML resolve against this control's own Project and UserInterface
            // properties.
            DataContext = this;

            CommandBindings.Add(new System.Windows.Input.CommandBinding(Commands.AddInputType.Command, new ExecutedRoutedEventHandler(btnAdd_Click)));
            CommandBindings.Add(new System.Windows.Input.CommandBinding(Commands.DeleteInputType.Command, new ExecutedRoutedEventHandler(DeleteInputType_Executed), new CanExecuteRoutedEventHandler(DeleteInputType_CanExecute)));
            CommandBindings.Add(new System.Windows.Input.CommandBinding(Commands.RenameInputType.Command, new ExecutedRoutedEventHandler(RenameInputType_Executed), new CanExecuteRoutedEventHandler(RenameInputType_CanExecute)));
        }

        public override void BeginEdit()
        {
            // With no open project the method returns early, leaving Project and both callbacks
            // unchanged.
            var project = Project.Current;
            if (project == null)
                return;

            Project = project;

            AddSourceCallBack = AddSource;
            DeleteInputTypeCallBack = DeleteInputType;
        }

        void DeleteInputType_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CanDelete();
        }

        bool CanDelete()
        {
            // The routed Delete command is disabled while one or no input type remains, so it
            // cannot remove the last entry.
            return Project != null && Project.InputTypes != null && Project.InputTypes.Count > 1;
        }

        public void DeleteInputType_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            DeleteInputType();
        }

        void RenameInputType_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // A selection is required; the count check only guards against a missing project or
            // list.
            e.CanExecute = Project != null && Project.InputTypes != null && Project.InputTypes.Count >= 1 && ListInputTypes.SelectedItem != null;
        }

        public void RenameInputType_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            var selectedInputData = ListInputTypes.SelectedItem as InputType;

            if (selectedInputData != null)
            {
                // ShowDialog returns null on cancel; an empty name is also ignored, so a rename
                // cannot blank the display name.
                string name = RenameSampleControl.ShowDialog(selectedInputData.DisplayName);

                if (!string.IsNullOrEmpty(name))
                    selectedInputData.DisplayName = name;
            }
        }

        void btnAdd_Click(object sender, RoutedEventArgs e)
        {
            AddSource();
        }

        void AddSource()
        {
        }

        void DeleteInputType()
        {
            if (ListInputTypes.SelectedItem == null)
                return;

            // The prompt joins the localized "Delete" text with the item's ToString, and only an
            // explicit Yes continues.
            var result = IPSxControls.CMessageBox.Show(WPFLocalizeExtension.Engine.Babl.GetString("Delete") + " " + ListInputTypes.SelectedItem.ToString() + "?", WPFLocalizeExtension.Engine.Babl.GetString("ConfirmDeleteTitle"),
                                                       IPSxControls.eMessageBoxButton.YesNo, IPSxControls.eMessageBoxImage.Question, IPSxControls.eMessageBoxResult.None);

            if (result != IPSxControls.eMessageBoxResult.Yes)
                return;

            // The index is captured before removal, because removing the item changes the list's
            // selection.
            var selectedIndex = ListInputTypes.SelectedIndex;

            var inputData = ListInputTypes.SelectedItem as InputType;

            if (inputData == null)
                return;

            Project.InputTypes.Remove(inputData);
            // Example: deleting index 2 selects index 1; deleting index 0 gives -1, so index 0 is
            // reselected, which now holds the former second item.
            var toSelectIndex = selectedIndex - 1;

            if (Project.InputTypes.Count > 0)
            {
            if (toSelectIndex >= 0)
                ListInputTypes.SelectedIndex = toSelectIndex;
            else
                ListInputTypes.SelectedIndex = selectedIndex;
            }
            else
            {
                // Once the list is empty, the selection is cleared and the separator border drawn
                // by SelectionChanged is hidden again.
                ListInputTypes.SelectedIndex = -1;
                brdContent.BorderThickness = new Thickness(0);
            }
        }

        private void ListInputTypes_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            var inputData = ListInputTypes.SelectedItem as InputType;

            if (inputData == null)
            {
                // This early return also skips the Settings.Content and border updates made
                // further down.
                UserInterface = null;
                return;
            }

            // The factory is found from the input type's plugin and builds its UI from the type's
            // own Settings; the cast throws if the result is not a UserControl.
            var factory = PluginManager.GetFactory(inputData.Plugin);
            if (factory != null)
                UserInterface = (UserControl)factory.CreateUserInterface(inputData.Settings, "IPSx");
            else
                UserInterface = null;

            Settings.Content = UserInterface;

            // TryFindResource returns null when the key is absent, which leaves the border without
            // a brush.
            var brush = TryFindResource("ForegroundColored") as System.Windows.Media.Brush;
            brdContent.BorderBrush = brush;
            // Only the top edge gets a 1-unit line, separating the settings from the list.
            brdContent.BorderThickness = new Thickness(0, 1, 0, 0);
        }
    }
}
