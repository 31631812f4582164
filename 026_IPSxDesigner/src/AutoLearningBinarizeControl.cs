/*
 * When the user answers yes and any learned page is in colour, makes sure the project's
 * image-processing stack exists and contains a Binarize step, creating either as needed. Validate
 * returns true in every case, so this page never blocks the wizard.
 */
using IPSxControls;
using IPSxCore;
using IPSxPlugin;
using IPSxServiceApi;

namespace IPSxDesigner
{
    public partial class AutoLearningBinarizeControl : WizardPageControl
    {
        private AutoLearningContext context;

        /// <summary>
        /// The context supplies the page summary that Validate scans for colour.
        /// </summary>
        public AutoLearningBinarizeControl(AutoLearningContext context)
        {
            this.context = context;
            DataContext = this;

            InitializeComponent();
        }

        /// <summary>
        /// Nothing changes unless yes is checked, a project is open and AutoLearning is set. A
        /// single colour page among all summarised pages is enough to trigger the change.
        /// </summary>
        public override bool Validate()
        {
            if (btnYes.IsChecked.Value && Project.Current != null && Project.Current.AutoLearning)
            {
                bool isColor = false;

                var summary = context.Summary;
                for (int i = 0; i < summary.Pages.Count; ++i)
                {
                    var p = summary.Pages[i];
                    if (p.IsColor) isColor = true;
                }

                if (isColor)
                {
                    OperationStackSettings stackss = null;
                    PluginFactory factory;
                    foreach (Settings settings in Project.Current.Operations)
                    {
                        if (settings is OperationStackSettings)
                        {
                            stackss = settings as OperationStackSettings;
                            break;
                        }
                    }

                    // The stack comes from the ImageProcessing factory only when the operations
                    // hold none. Binarize is added only if no element already has that name.
                    if (stackss == null)
                    {
                        factory = PluginManager.GetFactory("ImageProcessing");
                        if (factory != null)
                        {
                            stackss = factory.CreateSettings() as OperationStackSettings;
                            stackss.Parent = Project.Current.Operations;
                        }
                    }

                    StackElement element = null;
                    foreach (StackElement el in stackss.Stack.Elements)
                    {
                        if (el.Settings.Name == "Binarize")
                        {
                            element = el;
                            break;
                        }
                    }
                    if (element == null)
                    {
                        element = stackss.Stack.Add("Binarize", true);
                    }
                }
            }
            return true;
        }
    }
}
