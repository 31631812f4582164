/*
 * Wizard page that builds a settings condition from image-type and side checkboxes and writes it
 * to the wizard's Settings.Condition.
 */
using IPSxServiceApi;

namespace IPSxDesigner
{
    /// <summary>
    /// Interaction logic for AddSettingsConditionControl.xaml
    /// </summary>
    public partial class AddSettingsConditionControl : IPSxControls.WizardPageControl
    {
        WizardControl _wizard;

        public AddSettingsConditionControl(WizardControl wizard)
        {
            _wizard = wizard;
            this.DataContext = this;
            InitializeComponent();
        }

        /// <summary>
        /// Next is never offered from this page.
        /// </summary>
        public override bool CanNext()
        {
            return false;
        }

        public override bool IsValid()
        {
            // At least one image type must be checked.
            return Color.IsChecked.Value || Grayscale.IsChecked.Value || BlackAndWhite.IsChecked.Value;
        }

        public override bool Validate()
        {
            // Without a project or wizard settings the condition is left as it was, yet true is
            // still returned.
            if (Project.Current != null && _wizard.Settings != null)
            {
                int ortCount = 0;
                string orConidtion = "";
                if (BlackAndWhite.IsChecked.Value)
                {
                    if (orConidtion.Length > 0)
                        orConidtion += " || ";
                    orConidtion += "Image.IsBitonal";
                    ortCount++;
                }
                if (Grayscale.IsChecked.Value)
                {
                    if (orConidtion.Length > 0)
                        orConidtion += " || ";
                    orConidtion += "Image.IsGrayscale";
                    ortCount++;
                }
                if (Color.IsChecked.Value)
                {
                    if (orConidtion.Length > 0)
                        orConidtion += " || ";
                    orConidtion += "Image.IsColor";
                    ortCount++;
                }
                // The type tests are ORed in the order bitonal, grayscale, color, and checking all
                // three drops that clause so image type does not restrict the condition. Front
                // alone or Rear alone adds a side test, while both or neither add none. Example:
                // Grayscale, Color and Front only give (Image.IsGrayscale || Image.IsColor) &&
                // Image.Front; all three types with Rear only give Image.Rear.
                if (ortCount > 2)
                    orConidtion = "";

                string andConidition = "";
                if (Front.IsChecked.Value && !Rear.IsChecked.Value)
                    andConidition = "Image.Front";
                if (!Front.IsChecked.Value && Rear.IsChecked.Value)
                    andConidition = "Image.Rear";
                if (!string.IsNullOrEmpty(andConidition))
                    orConidtion = string.IsNullOrEmpty(orConidtion) ? andConidition : "(" + orConidtion + ") && " + andConidition;

                _wizard.Settings.Condition.Expression = orConidtion;
            }
            return true;
        }
    }
}
