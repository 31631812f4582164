/*
 * Wizard page that lists every page definition of the current project, preselects the first and,
 * on validation, stores the chosen one on the wizard. When an expression is being built, the
 * choice either becomes the page definition's condition in the zone operation flow or is appended
 * as a Page.Type clause.
 */
using System.Collections.Generic;
using System.Windows;
using IPSxControls;
using IPSxCore.Expression;
using IPSxServiceApi;

namespace IPSxDesigner
{
    /// <summary>
    /// Wizard page for selecting page
    /// </summary>
    public partial class SelectPageControl : WizardPageControl
    {
        private WizardControl wizard;
        private List<PageDefinition> pages;

        public List<PageDefinition> Pages
        {
            get
            {
                // Filled once through GetPages on first access while a project is open. Without a
                // project the list stays null and is retried on later reads.
                if (Project.Current != null && pages == null)
                {
                    pages = new List<PageDefinition>();
                    Project.Current.GetPages(ref pages);
                }
                return pages;
            }
        }

        public SelectPageControl(WizardControl wizard)
        {
            this.wizard = wizard;
            DataContext = this;
            InitializeComponent();
            lstPages.ItemsSource = Pages;
            lstPages.SelectedIndex = 0;
        }

        private void listViewItem_MouseDoubleClick(object sender, RoutedEventArgs e)
        {
            // Double-clicking an entry calls the wizard's OnNext, as the batch and document pages
            // do.
            if (wizard != null)
                wizard.OnNext();
        }

        public override bool CanNext()
        {
            // Next is offered only while the current step is before the last page index.
            return wizard.Step < wizard.Pages.Count - 1;
        }

        public override bool IsValid()
        {
            if (Project.Current == null)
                return false;

            return lstPages.SelectedItem != null;
        }

        public override bool Validate()
        {
            if (Project.Current == null) return false;
            if (lstPages.SelectedItem == null) return false;

            wizard.PageDefinition = lstPages.SelectedItem as PageDefinition;
            if (wizard.ExpressionBase != null)
            {
                // In a zone operation the expression becomes the page definition's condition, and
                // no text is appended.
                if (wizard.Flow == WizardFlow.zoneOperation) // zone operation
                {
                    wizard.PageDefinition.Condition = wizard.ExpressionBase as BooleanExpression;
                    return true;
                }

                // A non-empty expression is joined with &&, so Batch.Type == "A" becomes
                // Batch.Type == "A" && Page.Type == "B".
                if (!string.IsNullOrEmpty(wizard.ExpressionBase.Expression))
                    wizard.ExpressionBase.Expression += " && ";

                wizard.ExpressionBase.Expression += "Page.Type == \"" + wizard.PageDefinition.DisplayName + "\"";
            }
            return true;
        }
    }
}
