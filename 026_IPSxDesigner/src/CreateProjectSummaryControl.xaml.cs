/*
 * Final wizard page that shows a read-only summary of the choices gathered by earlier pages,
 * reading each one from the wizard's summary items by code. UpdateControls runs at construction
 * and again in SetFocus, so the page reflects changes made after it was created. CanNext always
 * returns false.
 */
using System.Windows;
using System.Windows.Controls;


namespace IPSxDesigner
{
    /// <summary>
    ///     Interaction logic for CreateProjectSummaryControl.xaml
    /// </summary>
    public partial class CreateProjectSummaryControl
    {
        private readonly WizardControl _wizard;

        public IPSxServiceApi.Project Project { get { return _wizard.Project; } }

        public CreateProjectSummaryControl(WizardControl wizard)
        {
            _wizard = wizard;

            DataContext = this;

            InitializeComponent();
            UpdateControls();
        }

        /// <summary>
        /// Shows the label and value only when the item exists and has at least one value; only the
        /// first value is displayed, otherwise both are collapsed.
        /// </summary>
        private void Set(string code, ContentControl label, TextBlock value)
        {
            var visibility = Visibility.Collapsed;

            WizardControlSummaryItem item = _wizard.FindSummaryItem(code);
            if (item != null && item.Values.Count > 0)
            {
                label.Content = item.Name;
                value.Text = item.Values[0];

                visibility = Visibility.Visible;
            }

            label.Visibility = value.Visibility = visibility;
        }

        private void UpdateControls()
        {
            tblName.Text = Project.DisplayName;

            Set("input", lblInput, tblInput);

            var visibility = Visibility.Collapsed;

            // Each operations value becomes its own TextBlock. The panel is cleared first so that
            // repeated SetFocus calls don't duplicate lines.
            WizardControlSummaryItem operations = _wizard.FindSummaryItem("operations");
            if (operations != null && operations.Values.Count > 0)
            {
                pnlOperations.Children.Clear();
                foreach (var item in operations.Values)
                {
                    var operation = new TextBlock {Text = item};
                    pnlOperations.Children.Add(operation);
                }

                lblOperations.Content = operations.Name;

                visibility = Visibility.Visible;
            }

            lblOperations.Visibility = pnlOperations.Visibility = visibility;

            Set("batchSeparation", lblBatchSeparation, tblBatchSeparation);
            Set("documentSeparation", lblDocumentSeparation, tblDocumentSeparation);

            // For this one assembly name, the output format and destination rows are always
            // hidden, whatever the summary items hold.
            if (IPSxCore.SystemVariables.AssemblyName == "IPSxForJalnevo")
            {
                lblOutputFormat.Visibility = Visibility.Collapsed;
                tblOutputFormat.Visibility = Visibility.Collapsed;

                lblOutputDestination.Visibility = Visibility.Collapsed;
                tblOutputDestination.Visibility = Visibility.Collapsed;
            }
            else
            {
                Set("outputFormat", lblOutputFormat, tblOutputFormat);
                Set("outputDestination", lblOutputDestination, tblOutputDestination);
            }           
        }

        public override bool CanNext()
        {
            return false;
        }

        /// <summary>
        /// Refreshes the summary whenever the page gets focus.
        /// </summary>
        public override void SetFocus()
        {
            UpdateControls();
        }
    }
}
