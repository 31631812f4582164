/*
 * Turns a barcode found during automatic learning into project settings when the user picks
 * document or batch separation on this wizard page. Validate makes sure the project has an
 * image-processing stack with a Binarize step and an extraction operation. It then adds a barcode
 * zone built from the detected type, zone number and bounding box, and copies the detected page's
 * image into the project's samples folder. After Refactor it looks up the variable for the new
 * zone and wraps it in a field. Finally it adds a "value is not empty" test to the condition of
 * the first batch or document definition, or both.
 */
using IDRSNET;
using IPSxControls;
using IPSxCore;
using IPSxCore.Barcodes;
using IPSxCore.Expression;
using IPSxManager;
using IPSxPlugin;
using IPSxServiceApi;
using System;
using System.Windows;

namespace IPSxDesigner
{
    public partial class AutoLearningBarcodeControl : WizardPageControl
    {
        /// <summary>
        /// Shared learning state; Validate uses it only to fetch the image of the page where the
        /// barcode was found.
        /// </summary>
        private AutoLearningContext context;

        /// <summary>
        /// Detection results passed to the constructor and read only by Validate: the symbology,
        /// the page and zone numbers, and the barcode's bounding box.
        /// </summary>
        private eBarcodeType detectedType;
        private int detectedPage;
        private int detectedZone;
        private CIDRSRect boundingRect;

        /// <summary>
        /// Setting DataContext to the control itself lets the page's bindings resolve against this
        /// instance's members.
        /// </summary>
        public AutoLearningBarcodeControl(AutoLearningContext context, eBarcodeType detectedType, int detectedPage, int detectedZone, CIDRSRect boundingRect)
        {
            this.detectedType = detectedType;
            this.detectedPage = detectedPage;
            this.detectedZone = detectedZone;
            this.boundingRect = boundingRect;

            this.context = context;
            DataContext = this;

            InitializeComponent();
        }


        /// <summary>
        /// The page counts as valid only while a project is open.
        /// </summary>
        public override bool IsValid()
        {
            if (Project.Current == null)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Returns false and changes nothing unless document or batch separation is checked, a
        /// project is open and its AutoLearning flag is set. Otherwise it returns true, except when
        /// the zone's variable cannot be found after Refactor.
        /// </summary>
        public override bool Validate()
        {
            if ((btnDocSeparation.IsChecked.Value || btnBtcSeparation.IsChecked.Value) && Project.Current != null && Project.Current.AutoLearning)
            {
                OperationStackSettings stackss = null;
                PluginFactory factory;
                // Reuses the first OperationStackSettings already in the project's operations, and
                // creates and attaches one through the ImageProcessing factory only when none
                // exists.
                foreach (Settings settings in Project.Current.Operations)
                {
                    if (settings is OperationStackSettings)
                    {
                        stackss = settings as OperationStackSettings;
                        break;
                    }
                }

                if (stackss == null)
                {
                    factory = PluginManager.GetFactory("ImageProcessing");
                    if (factory != null)
                    {
                        stackss = factory.CreateSettings() as OperationStackSettings;
                        stackss.Parent = Project.Current.Operations;
                    }
                }

                // A Binarize step is added only if no stack element's settings are named Binarize,
                // so repeated runs do not add a second one.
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

                // The extraction operation is found or created the same way, here through the
                // ExtractData factory, because the new zone is attached to its zone list.
                ExtractSettings settingsex = null;
                foreach (Settings settings in Project.Current.Operations)
                {
                    if (settings is ExtractSettings)
                    {
                        settingsex = settings as ExtractSettings;
                        break;
                    }
                }
                if (settingsex == null)
                {
                    factory = PluginManager.GetFactory("ExtractData");
                    settingsex = factory.CreateSettings() as ExtractSettings;
                    settingsex.Parent = Project.Current.Operations;
                }

                if (settingsex != null)
                {
                    // Zone, field and variable names share one suffix rule: a zone number of 0 or
                    // below gives plain Barcode, while zone 3 gives Barcode3 and Image.Barcode3.
                    string zoneName = "Barcode";
                    if (detectedZone > 0)
                    {
                        zoneName += detectedZone.ToString();
                    }
                    // The zone covers the detected bounding box and uses the detected symbology as
                    // its primary type. It is flagged as anywhere when the full-page option is
                    // checked.
                    var zone = new Zone(zoneName, Zone.AreaType.Bcr, boundingRect, 0, null);
                    zone.BcrSettings.Primary = AdvancedBarcodeTypes.Find(detectedType);
                    zone.IsAnywhere = btnFullPage.IsChecked.Value;
                    zone.IsDefined = true;
                    zone.Parent = settingsex.Zones;

                    // detectedPage is increased by one before the lookup, so page 0 is requested
                    // as 1. GetImage takes the value by reference and may change it.
                    int page = detectedPage + 1;
                    var sourceNode = context.GetImage(ref page);

                    if (sourceNode != null)
                    {
                        // The sample copy gets a new GUID name plus the source extension, so a
                        // .tif source becomes <guid>.tif and each run adds a file rather than
                        // replacing one. The copy and its ImageDefinition happen only if the
                        // source exists and PrepareCopy returns true.
                        string sourceFile = sourceNode.Item.PathOnDisk;
                        if (System.IO.File.Exists(sourceFile))
                        {
                            string extension = System.IO.Path.GetExtension(sourceFile);
                            string fileName = Guid.NewGuid().ToString();
                            fileName += extension;
                            string file = System.IO.Path.Combine(Project.Current.Path, "samples", fileName);

                            if (FileIO.PrepareCopy(sourceFile, file, CopyFlags.Create, null, 5))
                            {
                                System.IO.File.Copy(sourceFile, file, true);

                                new ImageDefinition(file, Project.Current.Images);
                            }
                        }
                    }

                    string fieldName = "Image.Barcode";
                    if (detectedZone > 0)
                    {
                        fieldName += detectedZone.ToString();
                    }

                    // Refactor runs after the zone is attached and before the lookup. If no
                    // variable named fieldName is found, the method returns false with the
                    // operations, zone and sample image already added.
                    Project.Current.Refactor();

                    var ve = Project.Current.FindVariable(fieldName);

                    if (ve == null)
                    {
                        return false;
                    }

                    string name = "Barcode";
                    if (detectedZone > 0)
                    {
                        name += detectedZone.ToString();
                    }
                    // The field takes the zone's name, and its formula is just the variable name,
                    // for example Image.Barcode3.
                    var fieldDesc = new FieldDescriptor(name, null);
                    fieldDesc.DisplayName = name;
                    fieldDesc.Formula = new StringExpression();
                    fieldDesc.Formula.Expression = fieldName;

                    // For zone 3 this yields (!IsNullOrEmpty(Image.Barcode3)), which holds when
                    // that variable is neither null nor empty.
                    string condition = "(!IsNullOrEmpty("+ fieldName + "))";

                    /// batch separation
                    if (btnBtcSeparation.IsChecked.Value)
                    {
                        // Only the first batch definition is extended; if the project has none,
                        // one is created with a unique display name.
                        IPSxServiceApi.BatchDefinition batch = null;

                        if (Project.Current.Batches.Count > 0)
                        {
                            batch = Project.Current.Batches[0];
                        }

                        if (batch == null)
                        {
                            batch = new IPSxServiceApi.BatchDefinition(null, Project.Current.Batches);
                            batch.DisplayName = Project.Current.GetUniqueBatchDefinitionName(null);
                        }

                        if (batch.Condition == null)
                        {
                            batch.Condition = new BooleanExpression();
                        }

                        // An existing condition is kept and the new test is OR-ed onto it, so "A"
                        // becomes "A || (!IsNullOrEmpty(Image.Barcode))". Parse is then called on
                        // the resulting text.
                        if (String.IsNullOrEmpty(batch.Condition.Expression))
                        {
                            batch.Condition.Expression = condition;
                        }
                        else
                        {
                            batch.Condition.Expression = batch.Condition.Expression + " || " + condition;
                        }

                        batch.Condition.Parse();

                        // A checked delete option sets DeleteFirstPage; leaving it unchecked never
                        // clears a value that is already set.
                        if (btnDelete.IsChecked.Value)
                        {
                            batch.DeleteFirstPage = true;
                        }

                        fieldDesc.Parent = batch.Fields;
                    }

                    /// document separation
                    if (btnDocSeparation.IsChecked.Value)
                    {
                        // Document separation repeats the batch steps on the first document
                        // definition, creating one with a unique name when there is none.
                        IPSxServiceApi.DocumentDefinition doc = null;

                        if (Project.Current.Documents.Count > 0)
                        {
                            doc = Project.Current.Documents[0];
                        }

                        if (doc == null)
                        {
                            doc = new IPSxServiceApi.DocumentDefinition(Project.Current.Documents);
                            doc.DisplayName = Project.Current.GetUniqueDocumentDefinitionName(null);
                        }

                        if (doc.Condition == null)
                        {
                            doc.Condition = new BooleanExpression();
                        }

                        if (String.IsNullOrEmpty(doc.Condition.Expression))
                        {
                            doc.Condition.Expression = condition;
                        }
                        else
                        {
                            doc.Condition.Expression = doc.Condition.Expression + " || " + condition;
                        }

                        doc.Condition.Parse();

                        if (btnDelete.IsChecked.Value)
                        {
                            doc.DeleteFirstPage = true;
                        }

                        // When both separations are checked, this assignment replaces the batch
                        // parent set above, so the field ends up under the document.
                        fieldDesc.Parent = doc.Fields;
                    }

                }
                return true;
            }
            return false;
        }
    }
}
