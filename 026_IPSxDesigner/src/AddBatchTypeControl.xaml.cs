/*
 * Wizard page that names a new batch definition, picks how batches are separated, and can make the
 * batch the project's default. The batch being edited belongs to the WizardControl and is exposed
 * through BatchDefinition so the XAML name box can bind to it. Validate writes a BooleanExpression
 * to the wizard's Condition, the delete-first-page flag and the default marker. Next adds the
 * page-type or extract-data separation pages using the same delete flag.
 */
using System;
using System.Linq;
using IPSxControls;
using IPSxCore.Expression;
using IPSxServiceApi;
using System.Windows;
using System.Windows.Controls;

namespace IPSxDesigner
{
    /// <summary>
    /// Interaction logic for AddBatchTypeControl.xaml
    /// </summary>
    public partial class AddBatchTypeControl : WizardPageControl
    {
        private WizardControl _wizard;
        /// <summary>
        /// Stays false while InitializeComponent runs, so change handlers fired then skip
        /// UpdateControls and CanDeleteFirstPage returns false.
        /// </summary>
        private bool _initialized;

        public BatchDefinition BatchDefinition
        {
            get { return _wizard.BatchDefinition; }
        }

        public AddBatchTypeControl(WizardControl wizard)
        {
            _wizard = wizard;
            this.DataContext = this;
            InitializeComponent();
            txtName.Object = this.BatchDefinition;

            // Page-type separation needs more than one page definition in the project.
            PageType.Visibility = Helper.GetVisibility(Project.Current != null && Project.Current.Pages.Count > 1);
            ExtractData.Visibility = Helper.GetVisibility(Project.Current != null && Project.Current.GetVariablesFromOperations().Count > 0);
            
            _initialized = true;
            UpdateControls();
        }

        private bool CanDeleteFirstPage()
        {
            if (!_initialized)
                return false;

            // Deleting the separator page is only offered when some separation is chosen, that is,
            // when None is not checked.
            return None.IsChecked != true;
        }

        private bool DeleteFirstPage()
        {
            if (CanDeleteFirstPage() && DeleteSeparator.IsChecked == true)
                return true;

            return false;
        }

        private void UpdateControls()
        {
            if (!_initialized)
                return;

            var scanFromFiles = Project.Current != null && Project.Current.ScanFromFiles;

            EveryFile.Visibility =
            EveryFolder.Visibility = Helper.GetVisibility(scanFromFiles);
            // The count box stays visible here and is just disabled until the counter option is
            // checked.
            Count.IsEnabled = Counter.IsChecked == true;

            DeleteSeparator.IsEnabled = CanDeleteFirstPage();
        }

        private void UpdateControls(Object sender, RoutedEventArgs e)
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
            if (this.txtName.HasError)
                return false;

            return !string.IsNullOrEmpty(this.BatchDefinition.DisplayName);
        }

        public override bool Validate()
        {
            if (Project.Current == null)
                return false;

            // Each checked option below overwrites Condition, so if several were checked the later
            // one in this order would win, with blank page last.
            _wizard.Condition = null;

            if (EveryFolder.IsChecked == true)
                _wizard.Condition = new BooleanExpression("Input.Folder != Input.Folder.LastValue");

            if (EveryFile.IsChecked == true)
                _wizard.Condition = new BooleanExpression("Input.PageIndex == 1");

            if (EveryPage.IsChecked == true)
                _wizard.Condition = new BooleanExpression("Page.Index > 0");

            // The count is cast to int before joining, so a value of 3 yields "Document.Count >
            // 3".
            if (Counter.IsChecked == true)
                _wizard.Condition = new BooleanExpression("Document.Count > " + (int)Count.Value);

            if (BlankPage.IsChecked == true)
            {
                // ExtractBlank is added to the project only when CheckExtractBlank reports false
                // for the current operations.
                if (!_wizard.CheckExtractBlank(Project.Current.Operations))
                    Project.Current.AddOperation("ExtractBlank");

                _wizard.Condition = new BooleanExpression("Page.IsBlank");
            }
            
            // By this point the condition has already been stored, so only the batch-specific
            // settings are skipped.
            if (this.BatchDefinition == null)
                return true;

            this.BatchDefinition.DeleteFirstPage = DeleteFirstPage();

            if (SetAsDefault.IsChecked != true)
                return true;

            // The loop iterates a copy because reassigning Parent may change the Batches
            // collection during the loop. Each batch is detached, cleared of IsDefault and
            // reattached, after which this definition alone is set as default.
            BatchDefinition[] children = Project.Current.Batches.ToArray();
            
            foreach (BatchDefinition child in children)
            {
                child.Parent = null;
                child.IsDefault = false;
                child.Parent = Project.Current.Batches;
            }

            this.BatchDefinition.IsDefault = true;

            return true;
        }
    }
}
