/*
 * Wizard page that offers a fixed list of six output connectors for the select-once action and
 * records the chosen one in the wizard summary. The constructor registers a summary entry under
 * the code selectonceconnector. Next refills that entry with the connector's Id followed by its
 * display name, and the summary page reads the name at index 1.
 */
using System.Collections.ObjectModel;
using System.Windows;
using IPSxControls;
using IPSxServiceApi;
using WPFLocalizeExtension.Engine;

namespace IPSxDesigner
{
    /// <summary>
    /// Wizard page for selecting the connector of the select once action
    /// </summary>
    public partial class SelectOnceControl : WizardPageControl
    {
        /// <summary>
        /// Every connector is created with the same first argument and identified by a lowercase
        /// Id, which Next stores as the summary entry's first value.
        /// </summary>
        public ObservableCollection<OutputDestination> Connectors { get; } = new ObservableCollection<OutputDestination>
        {
            new OutputDestination("ConnectorDrareNo", "CMIS") // HTTP Server
            {
                Id = "cmis"
            },
            new OutputDestination("ConnectorDrareNo", "FTP") // FTP Server
            {
                Id = "ftp"
            },
            new OutputDestination("ConnectorDrareNo", "ODBC") // Database
            {
                Id = "odbc"
            },
            new OutputDestination("ConnectorDrareNo", "SharePoint") // SharePoint
            {
                Id = "sharepoint"
            },
            new OutputDestination("ConnectorDrareNo", "Therefore") // Therefore
            {
                Id = "therefore"
            },
            new OutputDestination("ConnectorDrareNo", "Toolbox") // Toolbox
            {
                Id = "toolbox"
            }
        };
        private readonly WizardControl _wizard;

        public SelectOnceControl(WizardControl wizard)
        {
            _wizard = wizard;
            // Next clears this entry's values before adding new ones, so going back and pressing
            // Next again does not pile up values.
            wizard.Summary.Add(new WizardControlSummaryItem("selectonceconnector", Babl.GetString("WizardSelectOnce")));

            foreach (var connector in Connectors)
            {
                // Every connector is shown with the same icon name.
                connector.Settings.IconString = "Box";
            }

            DataContext = this;
            InitializeComponent();
        }

        private void listViewItem_MouseDoubleClick(object sender, RoutedEventArgs e)
        {
            _wizard?.OnNext();
        }

        public override bool Next()
        {
            // With nothing selected, the summary keeps its earlier values and Next still returns
            // true.
            if (lstConnectors.SelectedItem != null)
            {
                if (_wizard.FindSummaryItem("selectonceconnector") != null)
                    _wizard.FindSummaryItem("selectonceconnector").Values.Clear();
                var connector = lstConnectors.SelectedItem as OutputDestination;
                _wizard.AddSummaryItem("selectonceconnector", connector?.Id);
                _wizard.AddSummaryItem("selectonceconnector", connector?.DisplayName);
            }

            return true;
        }

        public override bool IsValid()
        {
            return lstConnectors.SelectedItem != null;
        }

        public override bool CanFinish()
        {
            // Finishing is not offered from this page.
            return false;
        }

        public override bool Validate()
        {
            return lstConnectors.SelectedItem != null;
        }
    }
}
