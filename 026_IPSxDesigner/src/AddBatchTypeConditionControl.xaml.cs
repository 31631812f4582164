/*
 * Wizard page that lets the user pick when a new batch starts and turns that choice into a
 * condition expression on the shared WizardControl. The constructor hides options the current
 * project cannot support. UpdateControls re-applies visibility whenever the counter box is
 * clicked. The wizard calls IsValid, Validate and Next on this page. Validate rebuilds the
 * condition from scratch each time, and Next only queues extra separation pages for page-type or
 * extract-data splitting.
 */
using IPSxServiceApi;
using System.Collections.Generic;
using IPSxControls;
using IPSxCore.Expression;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;

namespace IPSxDesigner
{
    /// <summary>
    /// Interaction logic for AddBatchTypeConditionControl.xaml
    /// </summary>
    public partial class AddBatchTypeConditionControl : WizardPageControl
    {
        private WizardControl _wizard;

        public AddBatchTypeConditionControl(WizardControl wizard)
        {
            _wizard = wizard;
            this.DataContext = this;
            InitializeComponent();

            // GetPages fills this list through ref; with no current project it stays empty, which
            // hides the page-type option below.
            var pages = new List<PageDefinition>();

            if (Project.Current != null)
                Project.Current.GetPages(ref pages);
            
            PageType.Visibility = Helper.GetVisibility(pages.Count > 0);
            ExtractData.Visibility = Helper.GetVisibility(Project.Current != null && Project.Current.GetVariablesFromOperations().Count > 0);

            // Every page is the preselected choice, so IsValid passes as soon as a project is
            // open.
            EveryPage.IsChecked = true;

            UpdateControls();
        }

        private void UpdateControls()
        {
            var scanFromFiles = Project.Current != null && Project.Current.ScanFromFiles;

            EveryFile.Visibility =
            EveryFolder.Visibility = Helper.GetVisibility(scanFromFiles);
            // The count input only appears while the counter option is checked; Counter_Click
            // calls back here to keep it in step.
            Count.Visibility = Helper.GetVisibility(Counter.IsChecked == true);
        }

        public override bool Next()
        {
            if (PageType.IsChecked == true)
                _wizard.AddSeparationBasedOnPageType(false);

            if (ExtractData.IsChecked == true)
                _wizard.AddSeparationBasedOnExtractData(false);

            return true;
        }

        public override bool CanNext()
        {
            // Next is offered only when a page-type or extract-data page still has to follow.
            return PageType.IsChecked == true || ExtractData.IsChecked == true;
        }

        public override bool IsValid()
        {
            if (Project.Current == null)
                return false;

            return Counter.IsChecked == true ||
                   PageType.IsChecked == true ||
                   BlankPage.IsChecked == true ||
                   EveryFile.IsChecked == true ||
                   EveryPage.IsChecked == true ||
                   EveryFolder.IsChecked == true ||
                   ExtractData.IsChecked == true;
        }

        public override bool Validate()
        {
            if (Project.Current == null)
                return false;

            // Clearing first stops a condition from an earlier pass through this page from
            // surviving.
            _wizard.Condition = null;

            if (EveryPage.IsChecked == true)
                _wizard.SetCondition("Page.Index > 0");

            if (EveryFile.IsChecked == true)
                _wizard.SetCondition("Input.PageIndex == 1");

            if (EveryFolder.IsChecked == true)
                _wizard.SetCondition("Input.Folder != Input.Folder.LastValue");

            // For example, a count of 5 gives "Document.Count > 5".
            if (Counter.IsChecked == true)
                _wizard.SetCondition("Document.Count > " + Count.Value);

            if (BlankPage.IsChecked == true)
            {
                Variable var = Project.Current.FindVariable("Page.IsBlank");

                // Page.IsBlank only exists once a blank-extraction step is present, so one is
                // added when the variable is missing.
                if (var == null)
                    _wizard.AddExtractBlank();

                _wizard.SetCondition("Page.IsBlank");
            }

            return true;
        }

        private void Counter_Click(object sender, RoutedEventArgs e)
        {
            UpdateControls();
        }
    }
}
