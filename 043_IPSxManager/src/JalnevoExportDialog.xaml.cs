/*
 * Collects export choices through a modal dialog: the caller fills a JalnevoExportUiOptions,
 * ShowDialog builds the dialog from it and shows it through CMessageBox, and on an OK result it
 * copies the radio and list state into the static Options field. The constructor enables the
 * application target and its list only when exactly one project is in the ZIP. CanAccept refuses
 * acceptance while that target is checked with no application chosen. Choosing an entry in the
 * list checks the application target.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Input;
using IPSxControls;
using IPSxServiceApi;

namespace IPSxManager
{
    /// <summary>
    /// Options handed in by the caller. FolderTarget is stored as the inverse of JalnevoTarget, so
    /// setting either one flips the other.
    /// </summary>
    public class JalnevoExportUiOptions
    {
        /// <summary>
        /// Not stored per instance; every options object returns the same DCoreAPI.AllApplications
        /// collection.
        /// </summary>
        public ObservableCollection<KeyValuePair<int, string>> JalnevoApplications
        {
            get { return DCoreAPI.AllApplications; }
        }

        /// <summary>
        /// Shown above the choices only when non-empty; a null or empty value collapses the
        /// description control.
        /// </summary>
        public string Description;

        public bool JalnevoTarget { get; set; }

        public bool FolderTarget
        {
            get { return !JalnevoTarget; }
            set { JalnevoTarget = !value; }
        }

        /// <summary>
        /// Only the value 1 enables the application target and its list; any other count leaves the
        /// folder option as the only usable choice.
        /// </summary>
        public int ProjectsInZIP { get; set; }
    }

    /// <summary>
    /// Result of an accepted dialog: JalnevoTarget mirrors the application radio, and ApplicationID
    /// is the key of the chosen list entry, or 0 when nothing was selected.
    /// </summary>
    public class JalnevoExportOptions
    {
        public bool JalnevoTarget;

        public int ApplicationID;
    }

    /// <summary>
    /// Interaction logic for JalnevoExportDialog.xaml
    /// </summary>
    public partial class JalnevoExportDialog : EditableControl
    {
        /// <summary>
        /// Static, so it holds the result of the most recent accepted ShowDialog call and is
        /// replaced on the next accept; a dialog that does not return OK leaves the previous value
        /// in place.
        /// </summary>
        public static JalnevoExportOptions Options;

        private JalnevoExportUiOptions _uiOptions;

        /// <summary>
        /// DataContext is set before InitializeComponent so the ComboBox binding to
        /// JalnevoApplications resolves against these options on first load.
        /// </summary>
        public JalnevoExportDialog(JalnevoExportUiOptions uiOptions)
        {
            _uiOptions = uiOptions;
            DataContext = _uiOptions;
            InitializeComponent();

            if (!String.IsNullOrEmpty(_uiOptions.Description))
            {
                DescriptionCtrl.Visibility = Visibility.Visible;
                DescriptionCtrl.Text = _uiOptions.Description;
            }
            else
            {
                DescriptionCtrl.Visibility = Visibility.Collapsed;
            }

            ctlFolder.IsChecked = !_uiOptions.JalnevoTarget;
            // Example: JalnevoTarget true with ProjectsInZIP 3 leaves both radios unchecked,
            // because the folder box was cleared on the line above and this one needs a count of
            // 1.
            ctlJalnevoApplication.IsChecked = uiOptions.JalnevoTarget && (uiOptions.ProjectsInZIP == 1);
            ctlJalnevoApplication.IsEnabled = (uiOptions.ProjectsInZIP == 1);
            ctlJalneVoApplications.IsEnabled = (uiOptions.ProjectsInZIP == 1);
        }

        public static bool ShowDialog(Window owner, JalnevoExportUiOptions uiOptions, string title, string description = null, eMessageBoxImage icon = eMessageBoxImage.Question)
        {
            Theme.Apply("RibbonLightStyle", -0.3f);

            var dialog = new JalnevoExportDialog(uiOptions);

            var buttons = eMessageBoxButton.OKCancel;
            var defaultButton = eMessageBoxResult.OK;
            // OK is the result ShowDialog treats as acceptance; any other result returns false
            // without touching Options.
            var cancelButton = eMessageBoxResult.OK;

            if (CMessageBox.Show(dialog, null, owner, description, false, title,
                buttons, icon, defaultButton) == cancelButton)
            {
                Options = new JalnevoExportOptions();

                Options.JalnevoTarget = dialog.ctlJalnevoApplication.IsChecked.Value;

                if (dialog.ctlJalneVoApplications.SelectedItem != null)
                {
                    Options.ApplicationID = ((KeyValuePair<int, string>)dialog.ctlJalneVoApplications.SelectedItem).Key;
                }

               

                return true;
            }

            return false;
        }

        private void ExportDialog_Loaded(object sender, RoutedEventArgs e)
        {
            Keyboard.Focus(ctlFolder);
        }

        public override bool CanCancel()
        {
            return (true);
        }

        public override bool CanAccept()
        {
            // Accepts whenever the application radio is not true (false or null); when it is true,
            // a list selection with SelectedIndex 0 or above is required.
            return (ctlJalnevoApplication.IsChecked != true || (ctlJalneVoApplications.SelectedIndex >= 0));
        }

        private void ctlJalneVoApplications_SelectionChanged(object sender, System.Windows.Controls.SelectionChangedEventArgs e)
        {
            // Choosing an application checks the application radio, so CanAccept passes as soon as
            // an item is selected.
            ctlJalnevoApplication.IsChecked = true;
        }
    }
}
