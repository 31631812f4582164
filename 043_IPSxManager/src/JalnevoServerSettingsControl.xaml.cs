/*
 * Lets the user switch the Jalnevo server on or off through two routed commands and then asks
 * whether to restart the application. Both commands can always execute. Connect sets
 * UseJalnevoServer to true and disconnect sets it to false, and each then runs the static
 * callbacks the host assigns and shows a restart prompt. The callbacks are static, so every
 * instance shares the last ones set, and each must be assigned before a command runs or the call
 * throws. A confirmed restart saves the configuration and user settings, starts a new process with
 * /restart and shuts down the current application.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using IPSxControls;
using IPSxCore;
using IPSxServiceApi;

namespace IPSxManager
{
    /// <summary>
    /// Interaction logic for JalnevoServerSettingsControl.xaml
    /// </summary>
    public partial class JalnevoServerSettingsControl : UserControl, INotifyPropertyChanged
    {
#region PublicProperties

        public static Action CloseCallback
        {
            get;set;
        }
        public static Action SaveCallback
        {
            get;set;
        }
        public static Action DisableCloseFileButton
        {
            get;set;
        }
        public static Action UpdateRulesCallback
        {
            get;set;
        }
        public static Action KillAutoUpdate
        {
            get;set;
        }
#endregion
#region PrivateProperties
        ObservableCollection<CustomContentSample> samples { get; set; }
        /// <summary>
        /// Read from ManagedProjectServiceSettings.Settings when the control is constructed.
        /// </summary>
        ManagedProjectServiceSettings settings = ManagedProjectServiceSettings.Settings;
#endregion
#region Constructor
        public JalnevoServerSettingsControl()
        {
            CommandBindings.Add(new CommandBinding(ProjectManagerCommands.ConnectServiceCommand, OnConnectService, CanConnectService));
            CommandBindings.Add(new CommandBinding(ProjectManagerCommands.DisconnectServiceCommand, OnDisconnectService, CanDisconnectService));
            // DataContext is the control itself, so the XAML bindings resolve against its own
            // properties.
            DataContext = this;
            this.InitializeComponent();
        }
        void CanConnectService(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = true;
        }
        void CanDisconnectService(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = true;
        }
        void OnConnectService(object sender, ExecutedRoutedEventArgs e)
        {
            Connect();
        }
        /// <summary>
        /// The restart prompt is driven by UseRemoteServer, not UseJalnevoServer, so the message
        /// wording follows the project-server state.
        /// </summary>
        void OnDisconnectService(object sender, ExecutedRoutedEventArgs e)
        {
            // Disconnect saves and closes through the callbacks before it prompts for a restart,
            // the reverse of the order in Connect.
            settings.UseJalnevoServer = false;
            SaveCallback();
            CloseCallback();
            DisableCloseFileButton();
            AskRestart(settings.UseRemoteServer);
            UpdateRulesCallback();
        }
#endregion
#region PublicMethods
        /// <summary>
        /// Here the restart prompt comes before SaveCallback; a confirmed restart saves the
        /// configuration and user settings on its own inside AskRestart.
        /// </summary>
        void Connect()
        {
            settings.UseJalnevoServer = true;
            AskRestart(settings.UseJalnevoServer);
            DisableCloseFileButton();
            SaveCallback();
            CloseCallback();
            UpdateRulesCallback();
        }
        void AskRestart(bool connected)
        {
            string restrartMessage = string.Empty;
            // connected picks the message: true formats the localized connect text with a server
            // label, false uses the localized disconnect text.
            if (connected)
                restrartMessage = string.Format(WPFLocalizeExtension.Engine.Babl.GetString("AboutToBeConnectedTo"), "EvvaTro Server");
            else
                restrartMessage = WPFLocalizeExtension.Engine.Babl.GetString("ApplicationDisconnected");

            if (CMessageBox.Show(restrartMessage, SystemVariables.ApplicationName, eMessageBoxButton.YesNo, eMessageBoxImage.Information, eMessageBoxResult.None) == eMessageBoxResult.Yes)
            {

                // Modules[0] is the main module, and its file name is the executable path used to
                // relaunch.
                string exeName = Process.GetCurrentProcess().Modules[0].FileName;
                ProjectManagerService service = new ProjectManagerService(ProjectManager.LocalRepositoryPath);
                // When no user in the local repository configuration has a display name equal to
                // the current user's name, LoginAsked is set to true before the restart.
                if (service.CurrentConfiguration.AccessControl.Users.Children.OfType<IHierarchicalData>().FirstOrDefault(x=>x.DisplayName == ProjectManager.CurrentUser.Name) == null)
                        UserSettings.Current.LoginAsked = true;

                // Compares the last ten characters of the executable path with the debugger host
                // suffix; on a match a message is shown instead of restarting.
                if (exeName.Substring(exeName.Length - 10).CompareTo("vshost.exe") == 0)
                {
                    CMessageBox.Show("Restart doesn't work if the application is launched from Visual Studio");
                }
                else
                {
                    // SAVE GROUPS , USERS, PERMISSIONS
                    ProjectManagerHelper.SaveConfiguration();

                    // SAVE USER SETTINGS
                    UserSettings.Save();

                    // The new process is started before this one shuts down, with /restart on its
                    // command line.
                    Process.Start(exeName, "/restart");
                    Application.Current.Shutdown();
                }
            }
        }
#endregion
#region INotifyPropertyHandler
	    public event PropertyChangedEventHandler PropertyChanged;
        private void OnPropertyChanged(string propertyName)
        {
            // Copying the event to a local means a subscriber that unsubscribes between the null
            // check and the call cannot cause a null invocation.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null){
                handler(this, new PropertyChangedEventArgs(propertyName));
            }
        }
#endregion
    }
}
