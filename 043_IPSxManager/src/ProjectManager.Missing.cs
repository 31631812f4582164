// The rest of the Project Manager that the folder lacks, written from its callers: its commands, the helper the panels
// and the users/groups tree call, the server login dialog and the server list entry.
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using IPSxControls;
using IPSxCore;
using IPSxServiceApi;

namespace IPSxManager
{
    public static class ProjectManagerCommands
    {
        public static readonly RoutedUICommand ConnectServiceCommand = new RoutedUICommand("Connect", "ConnectService", typeof(ProjectManagerCommands));
        public static readonly RoutedUICommand DisconnectServiceCommand = new RoutedUICommand("Disconnect", "DisconnectService", typeof(ProjectManagerCommands));
    }

    /// <summary>An entry of the server list: its shown text and what it stands for.</summary>
    public class CustomContentSample
    {
        public CustomContentSample(string customContent, object content) { CustomContent = customContent; Content = content; }
        public string CustomContent { get; private set; }
        public object Content { get; private set; }
    }

    /// <summary>What the Project Manager does with the users, groups and permissions of the open repository.</summary>
    public static class ProjectManagerHelper
    {
        private static ProjectManager Configuration
        {
            get { return ManagedProjectServiceFacade.ProjectManagerService.CurrentConfiguration; }
        }

        /// <summary>Writes changed users and groups and the permissions to the repository.</summary>
        public static void SaveConfiguration()
        {
            var configuration = Configuration;
            configuration.SaveAccessControlChanges();
            configuration.SavePermissions(ProjectManager.LocalRepositoryPath);
        }

        /// <summary>Adds a user when a user (or the users) is selected, a group when a group (or the groups) is.</summary>
        public static void AddElement()
        {
            var selected = ProjectManagerTreeControl.Current == null ? null : ProjectManagerTreeControl.Current.SelectedData;
            var accessControl = Configuration.AccessControl;
            if (selected is User || selected is UserCollection)
                Configuration.AddUser(UniqueName("User", accessControl.Users), string.Empty, default(UserStatus), new ObservableCollection<Guid> { Group.AllUserId });
            else if (selected is Group || selected is GroupCollection)
                Configuration.AddGroup(UniqueName("Group", accessControl.Groups), string.Empty, new ObservableCollection<Guid>());
        }

        /// <summary>Removes the selected user or group.</summary>
        public static void DeleteElement()
        {
            var selected = ProjectManagerTreeControl.Current == null ? null : ProjectManagerTreeControl.Current.SelectedData;
            var accessControl = Configuration.AccessControl;
            if (selected is User)
                accessControl.Users.Remove((User)selected);
            else if (selected is Group)
                accessControl.Groups.Remove((Group)selected);
        }

        public static void ChangeSelection(SelectionsChangedEventArgs e)
        {
            if (ProjectManagerTreeControl.Current != null && e.AddedItems != null && e.AddedItems.Count > 0)
                ProjectManagerTreeControl.Current.SelectedData = e.AddedItems[0] as IHierarchicalData;
        }

        public static void AddUserToGroup(Group group, User user)
        {
            Configuration.AddUserToGroup(group, user);
        }

        public static void AddGroupMembershipToUser(User user, Group group)
        {
            Configuration.AddGroupMembershipToUser(user, group);
        }

        /// <summary>"User 1", "User 2"…: the first name that no element of the list bears.</summary>
        public static string UniqueName(string stem, System.Collections.IEnumerable existing)
        {
            var names = existing == null ? new string[0] : existing.OfType<IHierarchicalData>().Select(x => x.DisplayName).ToArray();
            int i = 1;
            while (names.Contains(stem + " " + i, StringComparer.InvariantCultureIgnoreCase))
                i++;
            return stem + " " + i;
        }
    }

    /// <summary>Asks a user name and password for a project server and logs in with them.</summary>
    public static class LoginDialog
    {
        /// <summary>True when the login is taken (the credentials are kept for the server), false when refused, null when cancelled.</summary>
        public static bool? ServerLogin(ManagedProjectRemoteService service)
        {
            var settings = ManagedProjectServiceSettings.Settings;
            var window = new Window { Title = "Login", SizeToContent = SizeToContent.WidthAndHeight, Owner = Application.Current == null ? null : Application.Current.MainWindow };
            var user = new TextBox { Text = settings.CurrentServerUsername ?? string.Empty, MinWidth = 200 };
            var password = new PasswordBox { MinWidth = 200 };
            var ok = new Button { Content = "OK", IsDefault = true, Margin = new Thickness(0, 10, 0, 0) };
            ok.Click += (s, e) => window.DialogResult = true;
            var panel = new StackPanel { Margin = new Thickness(10) };
            panel.Children.Add(user);
            panel.Children.Add(password);
            panel.Children.Add(ok);
            window.Content = panel;
            if (window.ShowDialog() != true)
                return null;
            return Login(service, user.Text, password.Password);
        }

        public static bool Login(ManagedProjectRemoteService service, string userName, string password)
        {
            if (!service.Open() || !service.Login(userName, password))
                return false;
            var settings = ManagedProjectServiceSettings.Settings;
            settings.CurrentServerUsername = userName;
            settings.CurrentServerPassword = password;
            return true;
        }
    }
}
