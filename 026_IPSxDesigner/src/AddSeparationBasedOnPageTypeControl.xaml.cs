/*
 * Wizard page that separates on page type: the user picks a page definition, and Validate writes a
 * Page.Type equality test into the shared wizard's Condition and ExpressionBase. When the
 * separator page is to be deleted, it also creates a Delete operation carrying the same
 * expression. That operation is attached to the batch or document operations, chosen by the
 * wizard's flow.
 */
using System.Collections.Generic;
using IPSxServiceApi;
using IPSxCore;

namespace IPSxDesigner
{
    /// <summary>
    /// Interaction logic for AddSeparationBasedOnPageTypeControl.xaml
    /// </summary>
    public partial class AddSeparationBasedOnPageTypeControl : IPSxControls.WizardPageControl
    {
        /// <summary>
        /// Filled once from the project's pages; with no project open it is cached as an empty
        /// list, so later reads do not pick up a project opened afterwards.
        /// </summary>
        public List<PageDefinition> Pages
        {
            get
            {
                if (_pages == null)
                {
                    _pages = new List<PageDefinition>();
                    if (Project.Current != null)
                        Project.Current.GetPages(ref _pages);
                }
                return _pages;
            }
        }
        private List<PageDefinition> _pages = null;
        private WizardControl _wizard;
        private bool _deleteSeparator;

        public AddSeparationBasedOnPageTypeControl(WizardControl wizard, bool deleteSeparator)
        {
            _wizard = wizard;
            _deleteSeparator = deleteSeparator;
            this.DataContext = this;
            InitializeComponent();
            if (Pages.Count > 0)
                lstPages.SelectedIndex = 0;
        }

        private void listViewItem_MouseDoubleClick(object sender, System.Windows.RoutedEventArgs e)
        {
            if (_wizard != null)
                _wizard.OnNext();
        }

        public override bool IsValid()
        {
            if (Project.Current == null)
                return false;
            if (lstPages.SelectedItem == null)
                return false;
            return true;
        }

        /// <summary>
        /// Returns false only without a project; if no page is selected or the project has no
        /// Page.Type variable, nothing is written and true is returned.
        /// </summary>
        public override bool Validate()
        {
            if (Project.Current == null)
                return false;

            PageDefinition page = lstPages.SelectedItem as PageDefinition;
            if (page != null)
            {
                var variable = Project.Current.FindVariable("Page.Type");
                if (variable != null)
                {
                    _wizard.Condition = new IPSxCore.Expression.BooleanExpression();
                    // For a page whose display name is Cover this gives Page.Type == "Cover"; the
                    // display name is the compared value.
                    _wizard.Condition.Expression = "Page.Type == \"" + page.DisplayName + "\"";
                    if (_deleteSeparator)
                    {
                        // The Delete step gets the same expression and the page option set to
                        // true, and its Parent becomes the operations of the batch definition for
                        // addBatchType or of the document definition for addDocumentType.
                        var factory = PluginManager.GetFactory("Delete");
                        var del = factory.CreateSettings();
                        del.SetOption("expression", _wizard.Condition.Expression);
                        del.SetOption("page", "true");
                        if (_wizard.Flow == WizardFlow.addBatchType)
                            del.Parent = _wizard.BatchDefinition.Operations;
                        if (_wizard.Flow == WizardFlow.addDocumentType)
                            del.Parent = _wizard.DocumentDefinition.Operations;
                    }
                    _wizard.ExpressionBase.Expression = _wizard.Condition.Expression;
                }
            }
            return true;
        }
    }
}
