/*
 * Lets the user pick or type a project server, connect to it after a login, and disconnect, with a
 * restart prompt after either. Server holds the chosen display name and raises PropertyChanged. It
 * gates the connect command and sets the list selection that UseServerList-style rebuilding in
 * UpdateServerList derives from the stored servers. Connect checks availability, logs in, records
 * a new server, enables the remote service just long enough to copy its groups, permissions and
 * users into a local Server folder, then disables it and sets UseRemoteServer. The static
 * callbacks are shared by all instances and run on both connect and disconnect, so the host must
 * assign them first.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Shapes;
using IPSxControls;
using IPSxCore;
using IPSxServiceApi;
using WPFLocalizeExtension.Engine;

namespace IPSxManager
{
    /// <summary>
    /// Interaction logic for ProjectManagerSettingsControl.xaml
    /// </summary>
    public partial class ProjectManagerSettingsControl : UserControl, INotifyPropertyChanged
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
        string server;
        public string Server
        {
            get { return server;  }
            set {
                // Assigning the current value returns early, so only a real change notifies
                // bindings.
                if (server == value)
                    return;
                
                server = value;
                OnPropertyChanged("Server");
            }
        }
#endregion
#region PrivateProperties
        ObservableCollection<CustomContentSample> samples { get; set; }
        ManagedProjectServiceSettings settings = ManagedProjectServiceSettings.Settings;
#endregion
#region Constructor
        public ProjectManagerSettingsControl()
        {
            CommandBindings.Add(new CommandBinding(ProjectManagerCommands.ConnectServiceCommand, OnConnectService, CanConnectService));
            CommandBindings.Add(new CommandBinding(ProjectManagerCommands.DisconnectServiceCommand, OnDisconnectService, CanDisconnectService));
            DataContext = this;
            this.InitializeComponent();
            // With no current server, Server starts empty, which keeps the connect command
            // disabled and leaves the list without a selection.
            if (ManagedProjectServiceSettings.Settings.CurrentServer == null)
                Server = String.Empty;
            else
                Server = ManagedProjectServiceSettings.Settings.CurrentServer.DisplayName;
            UpdateServerList();
        }
        private void UpdateServerList()
        {
            // The list is rebuilt from scratch on each call, one entry per stored server, with its
            // display name used for both values.
            samples = new ObservableCollection<CustomContentSample>();
            foreach (ManagedProjectServer reposServer in ManagedProjectServiceSettings.Settings.Servers)
                samples.Add(new CustomContentSample(reposServer.DisplayName, reposServer.DisplayName));
            serverList.ItemsSource = samples;
            if (string.IsNullOrEmpty(Server))
                return;
            foreach (CustomContentSample item in samples)
            {
                // Matching ignores case, so a Server of "alpha" selects a stored "Alpha"; the
                // first match wins.
                if (item.CustomContent.Equals(Server, StringComparison.InvariantCultureIgnoreCase))
                {
                    serverList.SelectedItem = item;
                    return;
                }
            }
        }
#endregion
#region CanCommands
        void CanConnectService(object sender, CanExecuteRoutedEventArgs e)
        {
            // e.CanExecute is only ever set to true; with an empty Server it keeps its default of
            // false.
            if(!String.IsNullOrEmpty(Server))
                e.CanExecute = true;
        }
        void CanDisconnectService(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = true;
        }
        void serverList_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            // Return connects only while UseRemoteServer is false, so the key does nothing while
            // already connected.
            if (e.Key == Key.Return && !settings.UseRemoteServer)
                Connect();
        }
#endregion
#region ClickCommands
        void OnConnectService(object sender, ExecutedRoutedEventArgs e)
        {
            Connect();
        }
        void OnDisconnectService(object sender, ExecutedRoutedEventArgs e)
        {            
            // Unlike Connect, the save and close callbacks run here before the restart prompt.
            settings.UseRemoteServer = false;            
            SaveCallback();
            CloseCallback();
            DisableCloseFileButton();
            AskRestart(settings.UseRemoteServer);
            UpdateRulesCallback();
        }
#endregion
#region PublicMethods
        void Connect()
        {
            // Reads the field server directly; an empty value ends Connect before any network
            // check.
            if (string.IsNullOrEmpty(server))
                return;
            // This local shadows the settings field of the same name.
            ManagedProjectServiceSettings settings = ManagedProjectServiceSettings.Settings;
            bool samePath = false;

            ManagedProjectRemoteService serviceTest = null;
            // A new server object is built from the typed text, initialized and probed; when it is
            // unavailable its ConnectionError is shown and Connect ends.
            ManagedProjectServer mpServer = new ManagedProjectServer ( server );
            mpServer.Init();
            mpServer.CheckAvailability();
            if (!mpServer.Available)
            {
                CMessageBox.Show(mpServer.ConnectionError, "Connection error");
                return;
            }
            // samePath is true only when both name and port equal those of the current server; in
            // that case CurrentServer is kept rather than replaced.
            if (settings.CurrentServer != null && settings.CurrentServer.Name == mpServer.Name && settings.CurrentServer.Port == mpServer.Port)
                samePath = true;
            if (!samePath)
                settings.CurrentServer = mpServer;
            serviceTest = new ProjectManagerRemoteService(mpServer);
            // A null or false login result ends Connect; only true continues.
            bool? result = LoginDialog.ServerLogin(serviceTest);
            if (result== null || !result.Value)
                return;
            // Added to the stored list only when it is not the current server and no stored entry
            // has the same host and port; Server and the list are then refreshed to show it.
            if (!samePath && !settings.Servers.Any(s => s.Host == mpServer.Host && s.Port == mpServer.Port))
            {
                settings.Servers.Add(mpServer);
                Server = mpServer.DisplayName;
                UpdateServerList();
            }

            // The remote service is turned on only to read its configuration, and it is turned off
            // again once the three files are written.
            ManagedProjectServiceFacade.SetRemoteService(true);


            if (ManagedProjectServiceFacade.RemoteService == null)
            {
                CMessageBox.Show(serviceTest.ConnectionError, Babl
                    .GetString("ConnectionError"));
                return;
            }
            // Files go to a Server subfolder of the local repository, which is created when
            // absent.
            string saveFolder = System.IO.Path.Combine(ProjectManager.LocalRepositoryPath, "Server");
            if (!Directory.Exists(saveFolder))
                Directory.CreateDirectory(saveFolder);
            var projectManager = ManagedProjectServiceFacade.RemoteService.ProjectManagerService.CurrentConfiguration;
            projectManager.SaveGroups(saveFolder);
            projectManager.SavePermissions(saveFolder);
            projectManager.SaveUsers(saveFolder);
            ManagedProjectServiceFacade.SetRemoteService(false);

            settings.UseRemoteServer = true;
            // AskRestart receives true here, so its message names CurrentServer.
            AskRestart(settings.UseRemoteServer);
            DisableCloseFileButton();
            SaveCallback();
            CloseCallback();
            UpdateRulesCallback();
        }
        void AskRestart(bool connected)
        {
            string restrartMessage = string.Empty;
            if (connected)
                restrartMessage = string.Format(Babl.GetString("ConnectionSuccessfullTo"), settings.CurrentServer.Name);
            else
                restrartMessage = Babl.GetString("ApplicationDisconnected");

            if (CMessageBox.Show(restrartMessage, "MelmeNex 10", eMessageBoxButton.YesNo, eMessageBoxImage.Information, eMessageBoxResult.None) == eMessageBoxResult.Yes)
            {

                string exeName = Process.GetCurrentProcess().Modules[0].FileName;
                ProjectManagerService service = new ProjectManagerService(ProjectManager.LocalRepositoryPath);
                // A connect always sets LoginAsked on a confirmed restart; after a disconnect it
                // is set only when the current user is missing from the local configuration.
                if (connected || (service.CurrentConfiguration.AccessControl.Users.Children.OfType<IHierarchicalData>().FirstOrDefault(x => x.DisplayName == ProjectManager.CurrentUser.Name) == null))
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
            // Copying the event to a local means a subscriber that unsubscribes between the check
            // and the call cannot cause a null invocation.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null){
                handler(this, new PropertyChangedEventArgs(propertyName));
            }
        }
#endregion
    }
}
