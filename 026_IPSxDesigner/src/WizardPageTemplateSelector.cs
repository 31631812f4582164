using System.Windows;
using System.Windows.Controls;

namespace IPSxDesigner
{
    /// <summary>
    /// WizardPageTemplateSelector class definition.
    /// </summary>
    public class WizardPageTemplateSelector : DataTemplateSelector
    {
        /// <summary>
        /// Page template.
        /// </summary>
        public DataTemplate Template { get; set; }
        /// <summary>
        /// Dummy template.
        /// </summary>
        public DataTemplate DummyTemplate { get; set; }

        /// <summary>
        /// This method is called when the data template is being selected.
        /// </summary>
        /// <remarks>The method checks if the item is currently selected. If yes, the page 
        /// content is shown. If no, the dummy template is used.</remarks>
        public override DataTemplate SelectTemplate(object item, DependencyObject container)
        {
            // Items that are not wizard pages always get Template. WPF does not rerun the selector
            // when IsSelected changes, so the item must be re-templated to switch.
            return !(item is WizardPage wizardPage) ? Template : wizardPage.IsSelected ? Template : DummyTemplate;
        }
    }
}
