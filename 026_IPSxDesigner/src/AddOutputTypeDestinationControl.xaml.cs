/*
 * Wizard page listing output destinations to pick from; the selection is copied into the wizard on
 * Validate and Next, and a double-click on an item advances the wizard.
 */
using IPSxControls;
using IPSxCore;
using IPSxServiceApi;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;

namespace IPSxDesigner
{
    public partial class AddOutputTypeDestinationControl : WizardPageControl
    {
        private WizardControl wizard;

        public ObservableCollection<OutputDestination> Destinations
        {
            get
            {
                // Each read builds a list: the full set when a Plugins folder exists in the
                // project directory, otherwise every destination except the one whose Id is "BOF",
                // compared case-insensitively.
                if (System.IO.Directory.Exists(System.IO.Path.Combine(SystemVariables.ProjectDirectory, "Plugins")))
                    return OutputDestination.AllDestinations;

                var filteredDestinations =
                    OutputDestination.AllDestinations.Where(d => !d.Id.Equals("BOF", System.StringComparison.InvariantCultureIgnoreCase));
                return new ObservableCollection<OutputDestination>(filteredDestinations);
            }
        }

        public AddOutputTypeDestinationControl(WizardControl wizard)
        {
            this.wizard = wizard;

            DataContext = this;

            InitializeComponent();
        }

        private void listViewItem_MouseDoubleClick(object sender, RoutedEventArgs e)
        {
            if (wizard != null)
                wizard.OnNext();
        }

        public override bool Next()
        {
            if (lstDestinations.SelectedItem != null )
            {
                var source = lstDestinations.SelectedItem as OutputDestination;
                // A copy of the selected destination is passed, so the shared list entry is not
                // altered by later edits.
                wizard.AddOutputTypeDestination(
                    new OutputDestination(source), false, true);
            }

            return true;
        }

        public override bool IsValid()
        {
            return lstDestinations.SelectedItem != null;
        }

        public override bool Validate()
        {
            if (lstDestinations.SelectedItem != null)
            {
                var source = lstDestinations.SelectedItem as OutputDestination;
                // An existing wizard destination is kept; a copy is made only when none has been
                // set yet.
                if (wizard.OutputDestination == null)
                    wizard.OutputDestination = new OutputDestination(source);
            }

            return true;
        }
    }
}
