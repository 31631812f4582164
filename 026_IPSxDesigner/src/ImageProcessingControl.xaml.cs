/*
 * Wizard page whose Next, CanNext, IsValid and Validate all return true, so it never blocks moving
 * forward. It keeps the wizard and an optional settings collection, which defaults to null.
 */
using IPSx.Api.Base;
using IPSxControls;
using IPSxCore;

namespace IPSxDesigner
{
    public partial class ImageProcessingControl : WizardPageControl
    {
        private readonly WizardControl _wizard;
        private readonly SettingsCollection settingsCollection;

        public ImageProcessingControl(WizardControl wizard, SettingsCollection settingsCollection = null)
        {
            _wizard = wizard;
            this.settingsCollection = settingsCollection;
            DataContext = this;
            InitializeComponent();
        }

        public override bool Next()
        {
            return true;
        }

        public override bool CanNext()
        {
            return true;
        }

        public override bool IsValid()
        {
            return true;
        }

        public override bool Validate()
        {
            return true;
        }
    }
}
