/*
 * Wizard page that names a new output type through the wizard's shared OutputType, binding to the
 * wizard itself, and adds a condition page when the project has more than one document.
 */
using IPSxControls;
using IPSxCore;
using IPSxServiceApi;

namespace IPSxDesigner
{
    public partial class AddOutputTypeControl : WizardPageControl
    {
        private WizardControl wizard;

        public OutputType OutputType => wizard.OutputType;

        public AddOutputTypeControl(WizardControl wizard)
        {
            this.wizard = wizard;

            // Set the datacontext to the parent control
            DataContext = wizard;

            InitializeComponent();

            txtName.Object = OutputType;
        }

        public override bool Next()
        {
            // With a single document, or no project, the condition page is skipped.
            if (Project.Current != null && Project.Current.Documents.Count > 1)
                wizard.AddOutputTypeCondition();

            return true;
        }

        public override bool IsValid()
        {
            return !txtName.HasError;
        }
    }
}
