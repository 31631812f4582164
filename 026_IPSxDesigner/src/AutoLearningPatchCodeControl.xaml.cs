/*
 * Turns a patch code found during auto-learning into project settings when the wizard page is
 * validated. Validate makes sure the current project has an image-processing stack with a Binarize
 * step and an extraction operation. It then adds a barcode zone over the detected rectangle, set
 * to the detected patch code kind, and copies the page image where the code was found into the
 * project's samples folder. After refactoring the project, it looks up the image variable for the
 * new zone and adds that variable's non-empty test as a separation rule on the first batch
 * definition, the first document definition, or both, as the page's choices ask.
 */
using IPSxCore;
using System;
using System.Windows;
using System.Windows.Controls;
using System.IO;
using IPSxCore.Barcodes;
using IdrsPatch;
using IDRSNET;

namespace IPSxDesigner
{
    public partial class AutoLearningPatchCodeControl : IPSxControls.WizardPageControl
    {
        AutoLearningContext context;
        /// <summary>
        /// Patch code kind: 1 to 6 select a specific patch setting in Validate, and any other value
        /// selects PatchCode_Any.
        /// </summary>
        int detectedType;
        /// <summary>
        /// Page where the code was found; Validate asks the context for page detectedPage + 1.
        /// </summary>
        int detectedPage;
        /// <summary>
        /// Used as a suffix on the zone and variable names when above zero; 0 or less leaves them
        /// unnumbered.
        /// </summary>
        int detectedZone;
        /// <summary>
        /// Area the new barcode zone covers.
        /// </summary>
        CIDRSRect boundingRect = null;

        public AutoLearningPatchCodeControl(AutoLearningContext context, int detectedType, int detectedPage, int detectedZone, CIDRSRect boundingRect)
        {
            this.detectedType = detectedType;
            this.detectedPage = detectedPage;
            this.boundingRect = boundingRect;
            this.detectedZone = detectedZone;

            this.context = context;
            // Set before InitializeComponent, so the bindings it creates already use this control
            // as their source.
            DataContext = this;
            InitializeComponent();
        }

        public override bool Validate()
        {
            // Nothing is changed unless at least one separation kind is checked and a current
            // project has auto-learning on; otherwise the page does not validate.
            if ((!btnDocSeparation.IsChecked.Value && !btnBtcSeparation.IsChecked.Value)
                || IPSxServiceApi.Project.Current == null
                || !IPSxServiceApi.Project.Current.AutoLearning)
                return false;

            PluginFactory pluginImageProcessing;

            // The first OperationStackSettings among the project's operations is reused; a new one
            // is made only when none exists, and setting Parent attaches it to the operations.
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
                pluginImageProcessing = PluginManager.GetFactory("ImageProcessing");
                if (pluginImageProcessing != null)
                {
                    settingsImageProcessing = 
                        pluginImageProcessing.CreateSettings() as IPSxPlugin.OperationStackSettings;
                    settingsImageProcessing.Parent = IPSxServiceApi.Project.Current.Operations;
                }
            }

            // check for Binarize
            IPSxPlugin.StackElement stackElement = null;
            // Binarize is added only if no stack element already has that settings name, so
            // validating again does not add a second one.
            foreach (IPSxPlugin.StackElement element in settingsImageProcessing.Stack.Elements)
            {
                if (element.Settings.Name == "Binarize")
                {
                    stackElement = element;
                    break;
                }
            }
            if (stackElement == null)
                stackElement = settingsImageProcessing.Stack.Add("Binarize");

            // The extraction operation follows the same reuse-or-create rule, using the
            // ExtractData factory.
            IPSxPlugin.ExtractSettings settingsExtract = null;
            // look for Extraction
            foreach (Settings settings in IPSxServiceApi.Project.Current.Operations)
            {
                if (settings is IPSxPlugin.ExtractSettings)
                {
                    settingsExtract = settings as IPSxPlugin.ExtractSettings;
                    break;
                }
            }

            // create the necessary plugin if missing
            if (settingsExtract == null)
            {
                pluginImageProcessing = PluginManager.GetFactory("ExtractData");
                settingsExtract =
                    pluginImageProcessing.CreateSettings() as IPSxPlugin.ExtractSettings;
                settingsExtract.Parent = IPSxServiceApi.Project.Current.Operations;
            }

            if (settingsExtract != null)
            {
                // detectedZone 2 gives PatchCode2 and 0 gives PatchCode; the variable name below
                // uses the same suffix, so the two stay in step.
                string zoneName = "PatchCode";
                if (detectedZone > 0)
                    zoneName += detectedZone;

                // add default barcodes in extraction
                Zone newZone = new Zone(zoneName, (byte)ZoneType.Barcode, boundingRect);
                // Every zone uses the 2D patch code barcode type; the Patch setting below narrows
                // which patch kind is read.
                newZone.BcrSettings.Primary = AdvancedBarcodeTypes.Find(eBarcodeType.IDRS_BC_PATCHCODE_2D);

                // detectedType 1 selects 1_2mm, 2 selects 2_4mm, 3 selects 3_6mm, 4 selects
                // 5_10mm, 5 selects 3x3 and 6 selects 4x4; a value such as 0 or 7 falls through to
                // PatchCode_Any.
                if (detectedType == 1)
                {
                    newZone.BcrSettings.Patch = Patch.PatchCode_1_2mm;
                }
                else if (detectedType == 2)
                {
                    newZone.BcrSettings.Patch = Patch.PatchCode_2_4mm;
                }
                else if (detectedType == 3)
                {
                    newZone.BcrSettings.Patch = Patch.PatchCode_3_6mm;
                }
                else if (detectedType == 4)
                {
                    newZone.BcrSettings.Patch = Patch.PatchCode_5_10mm;
                }
                else if (detectedType == 5)
                {
                    newZone.BcrSettings.Patch = Patch.PatchCode_3x3;
                }
                else if (detectedType == 6)
                {
                    newZone.BcrSettings.Patch = Patch.PatchCode_4x4;
                }
                else
                {
                    newZone.BcrSettings.Patch = Patch.PatchCode_Any;
                }

                // The zone is tied to the given rectangle instead of being searched for anywhere,
                // and it is marked defined; setting Parent adds it to the extraction zones.
                newZone.IsAnywhere = false;
                newZone.IsDefined = true;
                newZone.Parent = settingsExtract.Zones;

                int pageNo = detectedPage + 1;

                // pageNo is passed by reference, so GetImage may change it; a null node skips the
                // sample copy.
                Node node = context.GetImage(ref pageNo);
                if (node != null)
                {
                    // copy the sample into the project
                    string file = Path.GetExtension(node.Item.PathOnDisk);
                    // A new GUID name with the source extension keeps copies apart, e.g. page.tif
                    // becomes <guid>.tif in the project's samples folder; an existing target is
                    // overwritten.
                    string destination = Guid.NewGuid().ToString();
                    destination += file;
                    destination = Path.Combine(IPSxServiceApi.Project.Current.Path, "samples", destination);
                    File.Copy(node.Item.PathOnDisk, destination, true);
                    // new ImageDefinition automatically added to samples
                    new ImageDefinition(destination, IPSxServiceApi.Project.Current.Images);
                }

                string name = "Image.PatchCode";
                if (detectedZone > 0)
                    name += detectedZone;

                // Refactor runs after the zone is parented and before the variable lookup; if the
                // variable is still not found, Validate returns false with the zone and sample
                // already added and no separation rule set.
                IPSxServiceApi.Project.Current.Refactor();

                // look for Image.PatchCode
                var variable = IPSxServiceApi.Project.Current.FindVariable(name);
                if (variable == null)
                    return false;
                // With detectedZone 0 this yields (!IsNullOrEmpty(Image.PatchCode)), which is true
                // when the patch code zone read a value.
                string condition = "(!IsNullOrEmpty(" + name + "))";

                if (btnBtcSeparation.IsChecked.Value)
                {
                    // Only the first batch definition is edited; when the list is empty, a new one
                    // with a generated unique name is created.
                    IPSxServiceApi.BatchDefinition definition = null;
                    if (IPSxServiceApi.Project.Current.Batches.Count > 0)
                        definition = IPSxServiceApi.Project.Current.Batches[0];
                    if (definition == null)
                    {
                        definition = new IPSxServiceApi.BatchDefinition(null, IPSxServiceApi.Project.Current.Batches);
                        definition.DisplayName = IPSxServiceApi.Project.Current.GetUniqueBatchDefinitionName();
                    }

                    if (definition.Condition == null)
                        definition.Condition = new IPSxCore.Expression.BooleanExpression();

                    // An existing rule is kept and ORed with the new test, e.g. X becomes X ||
                    // (!IsNullOrEmpty(Image.PatchCode)); Parse runs after the text changes.
                    if (String.IsNullOrEmpty(definition.Condition.Expression))
                        definition.Condition.Expression = condition;
                    else
                        definition.Condition.Expression += " || " + condition;
                    definition.Condition.Parse();

                    // The delete option only turns DeleteFirstPage on; an unchecked box leaves the
                    // current value.
                    if (btnDelete.IsChecked.Value)
                        definition.DeleteFirstPage = true;
                }

                if (btnDocSeparation.IsChecked.Value)
                {
                    // Document separation follows the same steps on the first document definition;
                    // both rules are added when both boxes are checked.
                    IPSxServiceApi.DocumentDefinition definition = null;
                    if (IPSxServiceApi.Project.Current.Documents.Count > 0)
                        definition = IPSxServiceApi.Project.Current.Documents[0];
                    if (definition == null)
                    {
                        definition = new IPSxServiceApi.DocumentDefinition(IPSxServiceApi.Project.Current.Documents);
                        definition.DisplayName = IPSxServiceApi.Project.Current.GetUniqueDocumentDefinitionName();
                    }

                    if (definition.Condition == null)
                        definition.Condition = new IPSxCore.Expression.BooleanExpression();

                    if (String.IsNullOrEmpty(definition.Condition.Expression))
                        definition.Condition.Expression = condition;
                    else
                        definition.Condition.Expression += " || " + condition;
                    definition.Condition.Parse();

                    if (btnDelete.IsChecked.Value)
                        definition.DeleteFirstPage = true;
                }
            }
            
            // Also reached when no extraction settings could be obtained, in which case only the
            // image-processing steps were set.
            return true;
        }
    }
}
