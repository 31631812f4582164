/*
 * Adds a fixed rotation to the project when the user answers yes on this wizard page. Validate
 * scans the learning summary for page angles and, when all pages with a positive angle agree, puts
 * a Rotate step with that angle into the project's image-processing stack, creating the stack if
 * needed. The page validates whether or not a rotation was added.
 */
using IPSxCore;
using System.Windows;
using System.Windows.Controls;

namespace IPSxDesigner
{
    public partial class AutoLearningRotationControl : IPSxControls.WizardPageControl
    {
        AutoLearningContext context;
        /// <summary>
        /// Rotate step added by an earlier Validate call, kept so the same step is reused.
        /// </summary>
        IPSxPlugin.StackElement rotateElement;

        public AutoLearningRotationControl(AutoLearningContext context)
        {
            this.context = context;
            DataContext = this;
            InitializeComponent();
        }

        public override bool Validate()
        {
            if (btnYes.IsChecked.Value && IPSxServiceApi.Project.Current != null && IPSxServiceApi.Project.Current.AutoLearning)
            {
                int angle = 0;
                // sameAngle is set once a page's positive angle differs from the previous positive
                // angle; pages at 0 or below are ignored. Angles 90, 90 leave it false, while 90,
                // 180 set it.
                bool sameAngle = false;
                var summary = context.Summary;
                for (int i = 0; i < summary.Pages.Count; i++)
                {
                    var page = summary.Pages[i];
                    if (page.Angle > 0)
                    {
                        if (angle > 0)
                        {
                            if (angle != page.Angle)
                                sameAngle = true;
                        }
                        angle = page.Angle;
                    }
                }

                // Rotation is added only when no disagreement was found and at least one page had
                // a positive angle; e.g. every page at 90 gives a Rotate step with Angle 90.
                if (!sameAngle && angle>0)
                {
                    // The first OperationStackSettings is reused; otherwise one is made through
                    // the ImageProcessing factory and attached to the operations.
                    IPSxPlugin.OperationStackSettings settingsImageProcessing = null;
                    // look for ImageProcessing
                    foreach (Settings settings in IPSxServiceApi.Project.Current.Operations)
                    {
                        if (settings is IPSxPlugin.OperationStackSettings)
                        {
                            settingsImageProcessing = settings as IPSxPlugin.OperationStackSettings;
                            break;
                        }
                    }

                    // create the necessary plugin if missing
                    if (settingsImageProcessing == null)
                    {
                        PluginFactory pluginImageProcessing = PluginManager.GetFactory("ImageProcessing");
                        if (pluginImageProcessing != null)
                        {
                            settingsImageProcessing =
                                pluginImageProcessing.CreateSettings() as IPSxPlugin.OperationStackSettings;
                            settingsImageProcessing.Parent = IPSxServiceApi.Project.Current.Operations;
                        }
                    }

                    if (settingsImageProcessing != null)
                    {
                        // Rotate is appended once; later validations update the angle of that step.
                        if (rotateElement == null)
                            rotateElement = settingsImageProcessing.Stack.Add("Rotate");
                        IPSxPlugin.StackElement stackElement = rotateElement;
                        // The angle is stored as its decimal text, e.g. "90".
                        stackElement.Settings.SetOption("Angle", angle.ToString());
                    }
                }
            }
            return true;
        }
    }
}
