using IPSxCore;
using IPSxControls;
using IPSxPlugin;
using IPSxServiceApi;

namespace IPSxDesigner
{
    /// <summary>
    /// Interaction logic for AutoLearningAutoRotateControl.xaml
    /// </summary>
    public partial class AutoLearningAutoRotateControl : WizardPageControl
    {
        private AutoLearningContext context;
        private bool rotationAdded;

        public AutoLearningAutoRotateControl(AutoLearningContext context)
        {
            this.context = context;
            this.DataContext = this;
            InitializeComponent();
        }

        /// <summary>
        /// This acts only if the user answered yes and the project is in auto-learning mode.
        /// </summary>
        public override bool Validate()
        {
            if(btnYes.IsChecked.Value && Project.Current != null && Project.Current.AutoLearning)
            {
                int lastAngle = 0;
                bool differentAngles = false;

                var summary = context.Summary;
                // Pages with angle 0 are skipped. Any two nonzero angles that differ count as
                // mixed. For example, 90, 0, 270 is mixed, while 0, 90, 90 is not.
                for (int pIndex = 0; pIndex < summary.Pages.Count; pIndex++)
                {
                    var currentSummary = summary.Pages[pIndex];
                    if (currentSummary.Angle > 0)
                    {
                        if (lastAngle > 0 && lastAngle != currentSummary.Angle)
                            differentAngles = true;
                        lastAngle = currentSummary.Angle;
                    }
                }

                // The steps are added once; validating the page again adds no second pair.
                if(differentAngles && !rotationAdded)
                {
                    rotationAdded = true;
                    // Add detect on page level and then apply rotation on variable Image.Ocr.Angle
                    int pos = 0;
                    var factory = PluginManager.GetFactory("Analyze");
                    Settings settings = null;
                    if(factory != null)
                    {
                        settings = factory.CreateSettings();
                        settings.Parent = Project.Current.Operations;
                        // pos is the index of the Analyze step just appended at the end of the
                        // operations.
                        pos = Project.Current.Operations.Count - 1;
                    }

                    factory = PluginManager.GetFactory("ApplyRotation");
                    if(factory != null)
                    {
                        settings = factory.CreateSettings();
                        settings.SetOption("Variable", "Image.Ocr.Angle");
                        settings.Parent = Project.Current.Operations;
                    }

                    // At the first extract step before the Analyze step, Analyze is moved to that
                    // index and ApplyRotation is placed right after it, so that both run ahead of
                    // extraction.
                    for (int index = 0; index < Project.Current.Operations.Count; index++)
                    {
                        if(index < pos && Project.Current.Operations[index] is ExtractSettings)
                        {
                            // Move detect
                            Project.Current.Operations.Move(pos, index);
                            pos++;
                            // Move rotation
                            Project.Current.Operations.Move(pos, index + 1);
                            break;
                        }
                    }
                }
            }

            return true;
        }
    }
}
