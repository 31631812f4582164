/*
 * Wizard page that lists the current project's document definitions, preselects the first and, on
 * validation, stores the chosen one on the wizard. Depending on the flow, the choice also sets the
 * settings' type option, becomes the document definition's condition, or is appended to the
 * wizard's expression as a type test.
 */
using System.Windows;
using IPSxControls;
using IPSxCore.Expression;
using IPSxServiceApi;

namespace IPSxDesigner
{
    /// <summary>
    /// Wizard page for selecting documents
    /// </summary>
    public partial class SelectDocumentControl : WizardPageControl
    {
        private readonly WizardControl _wizard;

        public SelectDocumentControl(WizardControl wizard)
        {
            _wizard = wizard;
            DataContext = this;
            InitializeComponent();
            lstDocuments.ItemsSource = Documents;
            lstDocuments.SelectedIndex = 0;
        }

        /// <summary>
        /// This is null when no project is open, so the list shows nothing and IsValid fails.
        /// </summary>
        private static DocumentDefinitionCollection Documents => Project.Current?.Documents; 

        private void listViewItem_MouseDoubleClick(object sender, RoutedEventArgs e)
        {
            _wizard?.OnNext();
        }

        public override bool CanNext()
        {
            // Next is offered only while the current step is before the last page index. With 4
            // pages, step 3 is the last and disables Next.
            return _wizard.Step < _wizard.Pages.Count - 1;
        }

        public override bool IsValid()
        {
            if (Project.Current == null)
                return false;

            return lstDocuments.SelectedItem != null;
        }

        public override bool Validate()
        {
            if (Project.Current == null) return false;
            if (lstDocuments.SelectedItem == null) return false;

            _wizard.DocumentDefinition = lstDocuments.SelectedItem as DocumentDefinition;
            if (_wizard.DocumentDefinition == null) return false;

            if (_wizard.Flow == WizardFlow.addCustomDocumentSeparation || _wizard.Flow == WizardFlow.addCustomDocumentIdentification)
                _wizard.Settings.SetOption("type", _wizard.DocumentDefinition.DisplayName);

            // When no expression is being built, the choice only sets the wizard's document
            // definition.
            if (_wizard.ExpressionBase == null) return true;

            if (_wizard.Flow == WizardFlow.zoneOperation) // zone operation
            {
                _wizard.DocumentDefinition.Condition = _wizard.ExpressionBase as BooleanExpression;
                return true;
            }

            // A non-empty expression is joined with &&, so Page.Type == "A" becomes Page.Type ==
            // "A" && Document.Type == "B".
            if (!string.IsNullOrEmpty(_wizard.ExpressionBase.Expression))
                _wizard.ExpressionBase.Expression += " && ";

            _wizard.ExpressionBase.Expression += "Document.Type == \"" + _wizard.DocumentDefinition.DisplayName + "\"";

            return true;
        }
    }
}
