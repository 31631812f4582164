/*
 * Edits a project's properties: its name, icon, input types, the authorized group of each managed
 * activity, and the batch and document counters. BeginEdit reads the current project into this
 * control and takes snapshots of the counters and of each activity's group. EndEdit compares the
 * edited values against those snapshots and writes back only what changed, saving the
 * configuration and calling RefreshPermCallback when groups differ. A name typed into the bound
 * DisplayName is checked and then passed to Rename, which calls the static StopDataUpdate,
 * OnRename and StartDataUpdate delegates in that order. Input types are added, renamed and deleted
 * through routed commands, and the selected type's settings view comes from its plugin factory.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using InputType = IPSxServiceApi.InputType;
using System.Windows.Media.Imaging;

using IPSxControls; // EditableControl CMessageBox
using IPSxCore; // PluginManager, GlobalContext
using IPSxManager;
using IPSxPlugin;  // InputFileSettings
using IPSxServiceApi;
using Microsoft.Win32;
using WPFLocalizeExtension;

namespace IPSxDesigner
{
    /// <summary>
    /// Project Properties
    /// </summary>
    public partial class ProjectPropertiesControl : EditableControl
    {
        //We use name property for undo/redo management since we manipulate a managed project
        public static readonly DependencyProperty DisplayNameProperty =
            DependencyProperty.Register("DisplayName", typeof(string), typeof(ProjectPropertiesControl),
            new PropertyMetadata("", (o, e) => ((ProjectPropertiesControl)o).OnNameChanged((string)e.NewValue)));

        /// <summary>
        /// Runs from the DisplayName change callback. It returns without action while the value is
        /// being set from code (_isRefreshing) or when it equals the stored name. An invalid name
        /// only shows the reason and leaves the typed text in place, so nothing is renamed.
        /// </summary>
        private void OnNameChanged(string value)
        {
            if (_isRefreshing || value == Project.Properties.Name)
                return;

            string reason = null;
            // IsValidName fills reason with the text shown to the user when it returns false.
            bool ok = Project.IsValidName(value, out reason);
            if (!ok)
            {
                CMessageBox.Show(reason, "", eMessageBoxButton.OK, eMessageBoxImage.Error);
                //still leaves the undoredo issue with SetValue on Name but not a blocking issue
            }
            else
                Rename();
        }

        public string DisplayName
        {
            get { return (string)GetValue(DisplayNameProperty); }
            // WPF bindings call SetValue directly and skip this wrapper, so only assignments made
            // from code raise _isRefreshing. User edits still reach OnNameChanged and can trigger
            // a rename.
            set
            {
                _isRefreshing = true;
                SetValue(DisplayNameProperty, value);
                _isRefreshing = false;
            }
        }

        public static readonly DependencyProperty ProjectProperty =
            DependencyProperty.Register("Project", typeof(Project), typeof(ProjectPropertiesControl));

        public static readonly DependencyProperty UserInterfaceProperty =
            DependencyProperty.Register("UserInterface", typeof(UserControl), typeof(ProjectPropertiesControl));

        // Factory Delegates
        public static Action RefreshPermCallback = null;
        /// <summary>
        /// Rename calls these delegates without a null check, so they must be assigned before a
        /// name change is accepted. RefreshPermCallback is optional and is invoked only when
        /// EndEdit saves changed activity groups.
        /// </summary>
        public static Action<bool> StopDataUpdate = null;
        public static Action StartDataUpdate = null;
        public static Action<Guid, string> OnRename = null;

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

        /// <summary>
        /// True only while the DisplayName setter runs, so OnNameChanged can ignore values set from
        /// code.
        /// </summary>
        bool _isRefreshing = false;

        /// <summary>
        /// Maps each activity's display name to its authorized group as it was at BeginEdit.
        /// EndEdit compares against this map to decide whether to save; when two activities share a
        /// display name, the later one's group is kept.
        /// </summary>
        Dictionary<string, Guid> _activities;
        /// <summary>
        /// Counter values read in BeginEdit. EndEdit writes the counters only if the spin boxes
        /// differ from these.
        /// </summary>
        int _batchCounterValue;
        int _documentCounterValue;

        /// <summary>
        /// Icon choices shown in cbIcons, filled from the main icon folder and, when it exists, the
        /// large icon folder.
        /// </summary>
        readonly ObservableCollection<ProjectIcon> _icons = new ObservableCollection<ProjectIcon>();

        public ProjectPropertiesControl()
        {
            InitializeComponent();
            DataContext = this;
            string iconsDirectory = Path.Combine(SystemVariables.GetDataDir(), "Icons", "Main");
            // Directory.EnumerateFiles throws when the folder is missing, so the main icon folder
            // must exist before this control is constructed.
            foreach (var file in Directory.EnumerateFiles(iconsDirectory, "*.*"))
                _icons.Add(new ProjectIcon(file));
            iconsDirectory = Path.Combine(SystemVariables.InstallDir, "Icons", "Large");
            if (Directory.Exists(iconsDirectory))
            {
                foreach (var file in Directory.EnumerateFiles(iconsDirectory, "*.*"))
                    _icons.Add(new ProjectIcon(file));
            }
            KeyDown += ProjectPropertiesControl_KeyDown;
            // These bindings make the routed add, delete and rename commands act on this control's
            // input-type list.
            CommandBindings.Add(new CommandBinding(IPSxControls.Commands.AddInputType.Command, btnAdd_Click));
            CommandBindings.Add(new CommandBinding(IPSxControls.Commands.DeleteInputType.Command, DeleteInputType_Executed, DeleteInputType_CanExecute));
            CommandBindings.Add(new CommandBinding(IPSxControls.Commands.RenameInputType.Command, RenameInputType_Executed, RenameInputType_CanExecute));
        }

        void DeleteInputType_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // Deletion is allowed only while more than one input type exists, so this command
            // cannot remove the last one.
            e.CanExecute = Project?.InputTypes != null && Project.InputTypes.Count > 1;
        }

        /// <summary>
        /// Input type delete command
        /// </summary>
        public void DeleteInputType_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            DeleteInputType();
        }

        void RenameInputType_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // Rename needs a selected item, because the executed handler works on
            // ListInputTypes.SelectedItem.
            e.CanExecute = Project?.InputTypes != null && Project.InputTypes.Count > 0 && ListInputTypes.SelectedItem != null;
        }

        public void RenameInputType_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            InputType inputType = ListInputTypes.SelectedItem as InputType;
            if (inputType == null)
                return;
            // A null or empty result, for example from a cancelled dialog, leaves the name
            // unchanged.
            string name = RenameSampleControl.ShowDialog(inputType.DisplayName);
            if (!string.IsNullOrEmpty(name))
                inputType.DisplayName = name;
        }

        /// <summary>
        /// Delete pressed inside the list deletes the selected type when more than one exists,
        /// applying the same limit as the command. The key is marked handled either way.
        /// </summary>
        private void ProjectPropertiesControl_KeyDown(object sender, KeyEventArgs e)
        {
            if (ListInputTypes.IsKeyboardFocusWithin && e.Key == Key.Delete)
            {
                if (Project?.InputTypes != null && Project.InputTypes.Count > 1)
                    DeleteInputType();
                e.Handled = true;
            }

            // A Delete press anywhere else in this control is also marked handled, so it does not
            // reach parent elements.
            if (IsKeyboardFocusWithin && e.Key == Key.Delete)
                e.Handled = true;
        }

        private void ListInputTypes_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // set the UI contained in the selected item
            InputType selectedInputType = ListInputTypes.SelectedItem as InputType;
            // With no selection the settings area is cleared. A plugin with no registered factory
            // also leaves it empty.
            if (selectedInputType == null)
                // for the moment one must select an item in order to set the user
                // interface
                UserInterface = null;
            else
            {
                // find the factory to create the view
                PluginFactory factory = PluginManager.GetFactory(selectedInputType.Plugin);
                if (factory != null)
                    // creates the view
                    UserInterface = (UserControl)factory.CreateUserInterface(selectedInputType.Settings, "IPSx");
                else
                    UserInterface = null;
            }
        }

        public override void BeginEdit()
        {
            // Reads the static current project, not the bound Project property, which is assigned
            // from it further down.
            Project project = Project.Current;
            if (project == null)
                return;

            #region UI
            // Creates a UI for the g_currentProject output settings : DrareNo settings
            //      Only JalneVo BRAROZO Connect settings are supported at the moment
            if (SystemVariables.AssemblyName == "IPSxForJalnevo")
            {      
                // Clear the previously displayed UI
                ctlJalneVo.Children.Clear();

              
                // Check if the g_currentProject has DrareNo outputs settings
                Settings loutputsettings = (null != Project.Current && Project.Current.OutputTypes != null && Project.Current.OutputTypes.Count > 0 && Project.Current.OutputTypes[0].Destinations != null && Project.Current.OutputTypes[0].Destinations.Count > 0) ? 
                    Project.Current.OutputTypes[0].Destinations[0].Settings : 
                    null ;
                

                Control lbrowsecontrol = null;
                // Run the View factory for the ConnectorDrareNo plugin
                PluginFactory factory = PluginManager.GetFactory("ConnectorDrareNo");
                if (factory != null) 
                    lbrowsecontrol = factory.CreateUserInterface(loutputsettings, "BrowseControl");

                // Embeds the returned view in the appropriate grid 
                if (null != lbrowsecontrol)
                    ctlJalneVo.Children.Add(lbrowsecontrol);

                // The label and its host are shown only when the plugin actually returned a browse
                // control.
                Helper.SetVisibility(lbrowsecontrol != null, lblJalneVo, ctlJalneVo);
            } 
            #endregion

            // The values read back right after setting -1 become the baseline that EndEdit
            // compares against.
            project.BatchCounterValue = -1;
            project.DocumentCounterValue = -1;
            Project = project;
            _batchCounterValue = project.BatchCounterValue;
            _documentCounterValue = project.DocumentCounterValue;
            BatchCounter.Value = _batchCounterValue;
            DocumentCounter.Value = _documentCounterValue;
            // A fresh map on each edit, so groups from an earlier edit session cannot mark this
            // one as modified.
            _activities = new Dictionary<string, Guid>();
            ManagedProject managedProject = ManagedProjectServiceFacade.ManagedProject;
            if (managedProject != null)
            {
                #region UI
                // Hides the trigger UI elements in JalneVo
                if (SystemVariables.AssemblyName == "IPSxForJalnevo")
                {
                    lblActivities.Visibility = ActivityList.Visibility = Visibility.Collapsed;
                } 
                #endregion
                foreach (var activity in managedProject.Activities)
                {
                    _activities[activity.DisplayName] = activity.AuthorizedGroup;
                    // Only capture activities get the handler, and EndEdit detaches it from the
                    // same set.
                    if (activity.IsCapture)
                        ((IHierarchicalData)activity).PropertyChanged += Activity_PropertyChanged;
                }
                ActivityList.ItemsSource = managedProject.Activities;
            }

            //set selection
            string file = System.IO.Path.GetFileName(project.IconString);
            if (!string.IsNullOrEmpty(file))
                cbIcons.SelectedItem = _icons.FirstOrDefault(icon => icon.Path.EndsWith(file));
            
            // Goes through the wrapper, so _isRefreshing stops this assignment from starting a
            // rename.
            this.DisplayName = project.Properties.Name; //must be after DataContext

        }

        /// <summary>
        /// the captureAsWatchedFolderCheckBox call view method every time its value change
        /// that's why we must add checking code here allow to force the value according to the task
        /// </summary>
        private void Activity_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            // Only a change of AuthorizedGroup matters here. When the capture activity is
            // automatic, one warning is shown for each input type whose file settings are
            // interactive.
            if (e.PropertyName != "AuthorizedGroup")
                return;
            ManagedProject managedProject = ManagedProjectServiceFacade.ManagedProject;
            if (managedProject != null)
            {
                Activity task = managedProject.Activities.GetActivity("Capture");
                if (task.IsAutomatic)
                {
                    foreach (var inputType in Project.InputTypes)
                    {
                        InputFileSettings inputFileSettings = inputType.Settings as InputFileSettings;
                        if (inputFileSettings != null)
                            if (inputFileSettings.IsInteractive)
                            {
                                CMessageBox.Show(Engine.Babl.GetString("WarningMessageCaptureAsServiceBrowse"),
                                    Engine.Babl.GetString("Warning"), eMessageBoxButton.OK, eMessageBoxImage.Warning);
                            }
                    }
                }
            }
        }

        public override void EndEdit()
        {
            ActivityCollection activities = ActivityList.ItemsSource as ActivityCollection;
            // EndEdit needs the activity list that BeginEdit bound; without one it throws instead
            // of saving.
            if (activities == null || activities.Count < 1)
                throw new Exception("missing activities");
            var task = activities.FirstOrDefault(activity => activity.IsCapture);
            // The project counts as a watched folder only when a capture activity exists and is
            // automatic.
            GlobalContext.IsWatchedFolder = task != null && task.IsAutomatic;
            if (ctlWatchedFolders.IsVisible && task != null)
                task.AuthorizedGroup = ctlWatchedFolders.IsChecked == true ? Group.ServiceGroupId : Group.AllUserId;

            ManagedProject managedProject = ManagedProjectServiceFacade.ManagedProject;
            if (managedProject == null)
                return;
            // Only activities present in the BeginEdit snapshot are compared. An activity whose
            // name is not in the map never marks the edit as modified.
            bool modified = activities.Any(activity => _activities.ContainsKey(activity.DisplayName) &&
                _activities[activity.DisplayName] != activity.AuthorizedGroup);
            foreach (var activity in managedProject.Activities)
            {
                if (activity.IsCapture)
                    ((IHierarchicalData)activity).PropertyChanged -= Activity_PropertyChanged;
            }
            if (modified)
            {
                // Groups are written back and saved only when at least one has changed.
                managedProject.Activities = activities;
                ProjectManagerHelper.SaveConfiguration();
                RefreshPermCallback?.Invoke();
            }
            // Counters are written only when either spin box differs from its snapshot, and then
            // both are written together.
            if ((int)BatchCounter.Value != _batchCounterValue || 
                (int)DocumentCounter.Value != _documentCounterValue)
            {
                Project.BatchCounterValue = (int)BatchCounter.Value;
                Project.DocumentCounterValue = (int)DocumentCounter.Value;
                Project.WriteCounters();
            }
        }

        #region Rename

        /// <summary>
        /// Skips the rename when the name is unchanged or when the managed project's name differs
        /// from this project's display name. Otherwise updates stop, OnRename receives the managed
        /// project's id and the new name, and updates start again.
        /// </summary>
        public void Rename()
        {
            Project project = this.Project;
            if (DisplayName.Equals(project.Properties.Name))
                return;
            if (ManagedProjectServiceFacade.ManagedProject?.Name != project.DisplayName)
                return;
            StopDataUpdate(false);
            OnRename(ManagedProjectServiceFacade.ManagedProject.Id, DisplayName);
            StartDataUpdate();
        }

        #endregion

        private void btnAdd_Click(object sender, RoutedEventArgs e)
        {
            WizardControl control = new WizardControl();
            // The wizard returns null when no input type was created, and then nothing is added.
            InputType type = control.AddInputType(640, 480);
            if (type == null)
                return;
            InputFileSettings inputFileSettings = type.Settings as InputFileSettings;
            // For invoice projects a newly added file input's PDF converter resolution is set to
            // 300.
            if (inputFileSettings != null && Project.Invoice)
                inputFileSettings.PDFConverter.Resolution = 300;

            // add in collection colSource
            ((IHierarchicalData)type).Parent = Project.InputTypes;
            // select it
            ListInputTypes.SelectedValue = type;
        }

        /// <summary>
        /// Asks for confirmation, removes the selected type, then selects the previous one.
        /// Removing index 2 selects index 1; removing index 0 keeps index 0, which now holds the
        /// item that moved up. When the list becomes empty the selection is cleared and the content
        /// border is set to zero thickness.
        /// </summary>
        private void DeleteInputType()
        {
            // The prompt uses the selected item's string form as its name.
            eMessageBoxResult messageBoxResult = CMessageBox.Show(Engine.Babl.GetString("Delete") + " " + ListInputTypes.SelectedItem + "?",
                Engine.Babl.GetString("ConfirmDeleteTitle"), eMessageBoxButton.YesNo, eMessageBoxImage.Question);
            if (messageBoxResult != eMessageBoxResult.Yes)
                return;
            int selIndex = ListInputTypes.SelectedIndex;
            InputType inputType = ListInputTypes.SelectedItem as InputType;
            if (inputType == null)
                return;
            Project.InputTypes.Remove(inputType);

            int index = selIndex - 1;
            if (Project.InputTypes.Count > 0)
                ListInputTypes.SelectedIndex = index >= 0 ? index : selIndex;
            else
            {
                ListInputTypes.SelectedIndex = -1;
                brdContent.BorderThickness = new Thickness(0.0);
            }
        }

        #region Icons

        /// <summary>
        /// Exposed for binding the icon combo box.
        /// </summary>
        public ObservableCollection<ProjectIcon> Icons { get => _icons; }

        /// <summary>
        /// Works only while some icon is already selected. The chosen file is copied into the main
        /// icon folder under its own name with a .png extension; for example, C:\pics\logo.jpg
        /// becomes Main\logo.png.
        /// </summary>
        private void NewIcon(object sender, RoutedEventArgs e)
        {
            ProjectIcon selectedIcon = cbIcons.SelectedItem as ProjectIcon;
            if (selectedIcon == null)
                return;

            OpenFileDialog openFileDialog = new OpenFileDialog
            {
                Title = Engine.Babl.GetString("SelectInputFiles"),
                Multiselect = false,
                RestoreDirectory = true,
                DefaultExt = ".png",
                Filter = "PNG Files (*.png)|*.png|JPEG Files (*.jpeg)|*.jpeg|JPG Files (*.jpg)|*.jpg|GIF Files (*.gif)|*.gif|Icon files (*.ico)|*.ico",
                InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyPictures)
            };

            if (openFileDialog.ShowDialog(Helper.GetOwner(this)) != true)
                return;
            string srcIconPath = openFileDialog.FileName;
            // The target path is built from the base name only, so two source files with the same
            // base name map to the same destination.
            string dstIconPath = SystemVariables.IconsDirectory + "\\Main\\" + Path.GetFileNameWithoutExtension(srcIconPath) + ".png";

            selectedIcon = new ProjectIcon(srcIconPath);
            Project project = this.Project;

            if (!string.IsNullOrEmpty(selectedIcon.Path) && System.IO.File.Exists(selectedIcon.Path))
            {
                if (!File.Exists(dstIconPath))
                {
                    // An icon wider than 35 copies only after the user confirms the size warning.
                    if (selectedIcon.Icon.Width > 35)
                        if (CMessageBox.Show(Engine.Babl.GetString("IconSizeWarning"),
                           Engine.Babl.GetString("Attention"), eMessageBoxButton.YesNo, eMessageBoxImage.Warning) != eMessageBoxResult.Yes)
                            return;

                    System.IO.File.Copy(srcIconPath, dstIconPath);
                }
                else if (CMessageBox.Show(Engine.Babl.GetString("ExistingIconError"),
                    Engine.Babl.GetString("Attention"), eMessageBoxButton.OK, eMessageBoxImage.Warning) == eMessageBoxResult.OK)
                        return;
                    
                selectedIcon = new ProjectIcon(dstIconPath);
                // IconString stores the file name without its folder or extension.
                project.IconString = Path.GetFileNameWithoutExtension(selectedIcon.Path);
                _icons.Insert(_icons.Count, selectedIcon);
                // Selecting the new last item also raises cbIcons_SelectionChanged, which sets
                // IconString again from the same path.
                cbIcons.SelectedIndex = _icons.Count - 1;
            }
        }

        private void cbIcons_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            Project project = this.Project;
            ProjectIcon selectedIcon = cbIcons.SelectedItem as ProjectIcon;
            // A null selection or a path whose file no longer exists leaves IconString unchanged.
            if (!string.IsNullOrEmpty(selectedIcon?.Path) && System.IO.File.Exists(selectedIcon.Path))
                project.IconString = Path.GetFileNameWithoutExtension(selectedIcon.Path);
        }

        #endregion
    }

    public class InputTypeTemplateSelector : DataTemplateSelector
    {
        public DataTemplate Template { get; set; }
        public DataTemplate DummyTemplate { get; set; }

        public override DataTemplate SelectTemplate(object item, DependencyObject container)
        {
            // Returns Template for every item, whatever the item or container is.
            return (Template);
        }
    }

    /// <summary>
    /// Loads the bitmap as soon as it is constructed, so an invalid or relative path fails in the
    /// constructor. Name is always null.
    /// </summary>
    public class ProjectIcon
    {
        public ProjectIcon(string path)
        {
            Name = null;
            Path = path;
            Icon = new BitmapImage(new Uri(path));
        }

        public string Name { get; }
        public string Path { get; }
        public BitmapImage Icon { get; }
    }
}
