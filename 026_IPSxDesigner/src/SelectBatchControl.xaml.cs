/*
 * Wizard page that lists the current project's batch definitions, preselects the first and, on
 * validation, stores the chosen one on the wizard. Depending on the wizard flow, the choice also
 * becomes the settings' type option, the condition of the batch definition, or a clause appended
 * to the wizard's expression.
 */
using System.Windows;
using IPSxControls;
using IPSxCore.Expression;
using IPSxServiceApi;

namespace IPSxDesigner
{
    /// <summary>
    /// Wizard page for selecting batches
    /// </summary>
    public partial class SelectBatchControl : WizardPageControl
    {
        private readonly WizardControl _wizard;

        public SelectBatchControl(WizardControl wizard)
        {
            _wizard = wizard;
            DataContext = this;
            InitializeComponent();
            lstBatches.ItemsSource = Batches;
            lstBatches.SelectedIndex = 0;
        }

        /// <summary>
        /// This is null when no project is open, which leaves the list empty.
        /// </summary>
        private static BatchDefinitionCollection Batches => Project.Current?.Batches; 

        private void listViewItem_MouseDoubleClick(object sender, RoutedEventArgs e)
        {
            _wizard?.OnNext();
        }

        public override bool CanNext()
        {
            // True while the current step is before the last page index. With 3 pages, for
            // example, step 1 allows Next and step 2 does not.
            return _wizard.Step < _wizard.Pages.Count - 1;
        }

        public override bool IsValid()
        {
            if (Project.Current == null)
                return false;

            return lstBatches.SelectedItem != null;
        }

        public override bool Validate()
        {
            if (Project.Current == null) return false;
            if (lstBatches.SelectedItem == null) return false;

            _wizard.BatchDefinition = lstBatches.SelectedItem as BatchDefinition;
            if (_wizard.BatchDefinition == null) return false;

            if (_wizard.Flow == WizardFlow.addCustomBatchSeparation || _wizard.Flow == WizardFlow.addCustomBatchIdentification)
                _wizard.Settings.SetOption("type", _wizard.BatchDefinition.DisplayName);

            // When no expression is being built, the choice only sets the wizard's batch
            // definition.
            if (_wizard.ExpressionBase == null) return true;

            if (_wizard.Flow == WizardFlow.zoneOperation) // zone operation
            {
                _wizard.BatchDefinition.Condition = _wizard.ExpressionBase as BooleanExpression;
                return true;
            }

            // Existing text is joined with &&, so X becomes X && Batch.Type == "Name". An empty
            // expression becomes just the type test.
            if (!string.IsNullOrEmpty(_wizard.ExpressionBase.Expression))
                _wizard.ExpressionBase.Expression += " && ";

            _wizard.ExpressionBase.Expression += "Batch.Type == \"" + _wizard.BatchDefinition.DisplayName + "\"";

            return true;
        }
    }
}
