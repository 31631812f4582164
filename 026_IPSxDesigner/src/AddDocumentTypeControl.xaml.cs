/*
 * Collects the name and the separation rule for a new document type and applies them to the
 * wizard's DocumentDefinition. UpdateControls keeps the count box, the per-file and per-folder
 * choices and the delete-separator box in step with the checked rule. Validate turns the checked
 * rule into the wizard's Condition and may add a blank-page extraction operation. It also records
 * whether the separator page is dropped and can make this type the project default. Next forwards
 * the same delete choice to the separation steps.
 */
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using IPSxCore.Expression;
using IPSxControls;
using IPSxServiceApi;

namespace IPSxDesigner
{
    /// <summary>
    /// Interaction logic for AddDocumentTypeControl.xaml
    /// </summary>
    public partial class AddDocumentTypeControl : WizardPageControl
    {
        private readonly WizardControl _wizard;
        /// <summary>
        /// Set only after InitializeComponent, so handlers run while the XAML is loaded return
        /// early.
        /// </summary>
        private readonly bool _initialized;

        public DocumentDefinition DocumentDefinition
        {
            get { return _wizard.DocumentDefinition; }
        }

        public AddDocumentTypeControl(WizardControl wizard)
        { 
            _wizard = wizard;
            DataContext = this;
            InitializeComponent();

            txtName.Object = DocumentDefinition;
            // Page-type separation is offered only when the project has more than one page.
            PageType.Visibility = Helper.GetVisibility(Project.Current != null && Project.Current.Pages.Count > 1);
			ExtractData.Visibility = Helper.GetVisibility(Project.Current != null && Project.Current.GetVariablesFromOperations().Count > 0);

			_initialized = true;
            UpdateControls();
        }

        private bool CanDeleteFirstPage()
        {
            if (!_initialized)
                return false;
            // With a counter, the separator can be dropped only when documents hold more than one
            // page: a count of 1 gives false, 2 gives true.
            if (Counter.IsChecked == true)
                return Count.Value > 1;
            return None.IsChecked != true;
        }

        private bool DeleteFirstPage()
        {
            return CanDeleteFirstPage() && DeleteSeparator.IsChecked == true;
        }

        private void UpdateControls()
        {
            if (!_initialized)
                return;

            bool scanFromFile = Project.Current != null && Project.Current.ScanFromFiles;            
            EveryFile.Visibility = EveryFolder.Visibility = Helper.GetVisibility(scanFromFile);
            Count.IsEnabled = Counter.IsChecked == true;
            DeleteSeparator.IsEnabled = CanDeleteFirstPage();
        }

        private void UpdateControls(object sender, RoutedEventArgs e)
        {
            UpdateControls();
        }

        private void CountChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            UpdateControls();
        }

		public override bool Next()
		{
			if (PageType.IsChecked == true)
				_wizard.AddSeparationBasedOnPageType(DeleteFirstPage());
			if (ExtractData.IsChecked == true)
				_wizard.AddSeparationBasedOnExtractData(DeleteFirstPage());
			return true;
		}

        public override bool IsValid()
        {
            if (txtName.HasError)
                return false;

            return !string.IsNullOrEmpty(DocumentDefinition.DisplayName);
        }

        public override bool Validate()
        {
            if (Project.Current == null)
                return false;

            _wizard.Condition = null;

            // Each check overwrites Condition, so when several are checked the last one wins, in
            // the order BlankPage, Counter, EveryPage, EveryFile, EveryFolder.
            if (EveryFolder.IsChecked == true)
                _wizard.Condition = new BooleanExpression("Input.Folder != Input.Folder.LastValue");
            if (EveryFile.IsChecked == true)
                _wizard.Condition = new BooleanExpression("Input.PageIndex == 1");
            if (EveryPage.IsChecked == true)
                _wizard.Condition = new BooleanExpression("Page.Index > 0");
            // The cast truncates, so a count of 3.7 yields "Page.Count > 3".
            if (Counter.IsChecked == true)
                _wizard.Condition = new BooleanExpression("Page.Count > " + (int)Count.Value);
            if (BlankPage.IsChecked == true)
            {
                // ExtractBlank is added only when CheckExtractBlank returns false for the
                // project's operations.
                if (!_wizard.CheckExtractBlank(Project.Current.Operations))
                    Project.Current.AddOperation("ExtractBlank");

                _wizard.Condition = new BooleanExpression("Page.IsBlank");
            }

            if (DocumentDefinition == null)
                return true;

            DocumentDefinition.DeleteFirstPage = DeleteFirstPage();

            if (SetAsDefault.IsChecked == true)
            {
                //reset default
                DocumentDefinition[] documents = Project.Current.Documents.ToArray();
                // The loop runs over an array snapshot, so the set stays fixed even if reassigning
                // Parent changes Project.Current.Documents. Each document is detached, cleared of
                // IsDefault and reattached before this one is marked as the default.
                foreach (DocumentDefinition document in documents)
                {
                    document.Parent = null;
                    document.IsDefault = false;
                    document.Parent = Project.Current.Documents;
                }
                DocumentDefinition.IsDefault = true;
            }
            return true;
        }
    }
}
