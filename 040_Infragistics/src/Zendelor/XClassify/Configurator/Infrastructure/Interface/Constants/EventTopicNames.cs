namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Constants
{
    public class EventTopicNames
    {
        // Shell Events
        public const string ShellOpened = "event://ConfiguratorShell/ShellOpened";
        public const string ShellClosing = "event://ConfiguratorShell/ShellClosing";
        public const string ShellClosed = "event://ConfiguratorShell/ShellClosed";
        public const string VisibleDocumentChanged = "event://ConfiguratorShell/VisibleDocumentChanged";
        public const string VisibleClassChanged = "event://ConfiguratorShell/VisibleClassChanged";

        /// <summary>
        /// These three names start with Set, unlike the past or -ing forms above and below, and
        /// cover the visible document, the visible class and the global class group.
        /// </summary>
        public const string SetVisibleDocument = "event://ConfiguratorShell/SetVisibleDocument";
        public const string SetVisibleClass = "event://ConfiguratorShell/SetVisibleClass";
        public const string SetGlobalClassGroup = "event://ConfiguratorShell/SetGlobalClassGroup";

        /// <summary>
        /// Every settings dialog topic except Loaded comes as a pair, one ending in -ing and one in
        /// -ed, for canceling and for closing.
        /// </summary>
        public const string SettingsDialogLoaded = "event://ConfiguratorShell/SettingsDialogLoaded";
        public const string SettingsDialogCanceling = "event://ConfiguratorShell/SettingsDialogCanceling";
        public const string SettingsDialogCanceled = "event://ConfiguratorShell/SettingsDialogCanceled";
        public const string SettingsDialogClosing = "event://ConfiguratorShell/SettingsDialogClosing";
        public const string SettingsDialogClosed = "event://ConfiguratorShell/SettingsDialogClosed";
    }
}
