/*
 * Declares a settings dialog with a title and key that collects smart parts as panes, optionally
 * with smart part info and a pane priority. Also declares a service that shows a dialog by title.
 */
using System.Collections.ObjectModel;
using Microsoft.Practices.CompositeUI.SmartParts;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Services
{
    public interface ISettingsDialog
    {
        string Title { get; }
        string Key { get; }

        void AddSettingsPane(object smartPart);
        void AddSettingsPane(object smartPart, SettingsDialogPanePriority priority);
        void AddSettingsPane(object smartPart, ISmartPartInfo smartPartInfo);
        void AddSettingsPane(object smartPart, ISmartPartInfo smartPartInfo, SettingsDialogPanePriority priority);

        ReadOnlyCollection<object> SettingsPanes { get; }
    }

    public interface ISettingsDialogService
    {
        void Show(string title);
    }
}
