/*
 * Wizard page that chooses how a page type is identified: blank page, fingerprint, fixed page
 * index or extracted data. Validate turns the first three into a BooleanExpression stored on the
 * wizard and copied into ExpressionBase, adding the needed extraction operation when the project
 * lacks its variable. Only the extracted-data choice continues to further pages, added in Next.
 */
using IPSxControls;
using IPSxCore;
using IPSxCore.Expression;
using IPSxServiceApi;
using System.Collections.ObjectModel;
using System.Windows;

namespace IPSxDesigner
{
    /// <summary>
    /// Interaction logic for AddPageTypeConditionControl.xaml
    /// </summary>
    public partial class AddPageTypeConditionControl : WizardPageControl
    {
        private WizardControl wizard;

        public PageDefinition PageDefinition => wizard.PageDefinition;

        public ObservableCollection<Variable> Variables { get; private set; }

        public AddPageTypeConditionControl(WizardControl wizard)
        {
            Variables = new ObservableCollection<Variable>();

            this.wizard = wizard;
            
            DataContext = this;

            InitializeComponent();
            
            // determine if it is relevant to show the radio button 
            var variables = Project.Current.GetVariablesFromOperations();
            // The extracted-data option is offered only when project operations produce at least
            // one variable.
            ExtractData.Visibility = variables.Count > 0 ? Visibility.Visible : Visibility.Collapsed;

            // Blank page is the default choice, so the page starts valid.
            BlankPage.IsChecked = true;

            updateControls();
        }

        public override bool CanNext()
        {
            // The three built-in choices are completed on this page, so Next is disabled and the
            // wizard ends here; only extracted data defers to the base check.
            if (BlankPage.IsChecked == true
                || FingerPrint.IsChecked == true
                    || PageIndex.IsChecked == true)
                return false;

            return base.CanNext();
        }

        public override bool Next()
        {
            if (ExtractData.IsChecked == true)
                wizard.AddIdentificationBasedOnExtractData();

            return true;
        }
        
        public override bool IsValid()
        {
            if (Project.Current == null)
                return false;

            if (BlankPage.IsChecked != true
                && FingerPrint.IsChecked != true
                 && PageIndex.IsChecked != true
                 && ExtractData.IsChecked != true)
                return false;

            return true;
        }
        
        public override bool Validate()
        {
            // Unlike the other pages, this fails validation when there is no page definition or
            // expression to fill.
            if (wizard.PageDefinition == null || wizard.ExpressionBase == null)
                return false;

            if (BlankPage.IsChecked == true)
            {
                // An extraction operation is added only when no variable of this name exists, so
                // repeated runs do not add it twice.
                var variable = Project.Current.FindVariable("Page.IsBlank");
                if (variable == null)
                    wizard.AddExtractBlank();

                wizard.Condition = new BooleanExpression();
                wizard.Condition.Expression = "Page.IsBlank";
                wizard.ExpressionBase.Expression = wizard.Condition.Expression;
            }

            if (FingerPrint.IsChecked == true)
            {
                var variable = Project.Current.FindVariable("Image.Fingerprint");
                if (variable == null)
                    wizard.AddExtractFingerPrint();

                wizard.Condition = new BooleanExpression();
                // The page type's display name is quoted into the expression, e.g. "Invoice" gives
                // Image.Fingerprint == "Invoice".
                wizard.Condition.Expression = "Image.Fingerprint == \"" + PageDefinition.DisplayName + "\"";
                wizard.ExpressionBase.Expression = wizard.Condition.Expression;
            }

            if (PageIndex.IsChecked == true)
            {
                wizard.Condition = new BooleanExpression();
                // Example: an index of 3 gives "Page.Index == 3".
                wizard.Condition.Expression = "Page.Index == " + Index.Value;
                wizard.ExpressionBase.Expression = wizard.Condition.Expression;
            }

            return true;
        }

        private void PageIndex_Checked(object sender, RoutedEventArgs e)
        {
            updateControls();            
        }

        /// <summary>
        /// The index input is visible only while the page-index option is checked.
        /// </summary>
        private void updateControls()
        {
            Index.Visibility = PageIndex.IsChecked == true
                ? Visibility.Visible
                : Visibility.Collapsed;
        }
    }
}
