/*
 * Lets the user choose how batches or documents are split, depending on the onBatch flag given at
 * construction, and turns that choice into project settings. The constructor puts the radio
 * buttons into one group named by Key, LoadOptions restores the stored choice from the wizard's
 * options, and UpdateControls shows only the panels that fit it. Next and Validate each call
 * SaveOptions first. Next then writes a localized label into the wizard's summary item, while
 * Validate sets Condition and DeleteFirstPage on the batch or document definition, and for barcode
 * or patchcode adds an extraction zone through AddSeparationBasedOnZone.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using IDRSNET;
using IPSxCore;
using IPSxCore.Barcodes;
using IPSxCore.Expression;
using IPSxControls;
using IPSxPlugin;
using IPSxServiceApi;
using WPFLocalizeExtension.Engine;


namespace IPSxDesigner
{
    /// <summary>
    ///     Interaction logic for CreateProjectSeparationControl.xaml
    /// </summary>
    public partial class CreateProjectSeparationControl : WizardPageControl
    {
        private readonly WizardControl _wizard;
        /// <summary>
        /// Chooses between batch-level and document-level separation for every key, label,
        /// expression and definition this page touches.
        /// </summary>
        private readonly bool _onBatch;

        /// <summary>
        /// Defaults to the first entry of AdvancedBarcodeTypes.Types and is the type passed to
        /// AddSeparationBasedOnZone when barcode separation is validated.
        /// </summary>
        public AdvancedBarcodeType BarCodeType { get; set; }

        public Project Project { get; set; }

        /// <summary>
        /// Serves both as the radio group name and as the key into the wizard's options and summary
        /// items, so the batch and document variants get distinct groups and distinct stored
        /// choices.
        /// </summary>
        private string Key
        {
            get { return _onBatch ? "BatchSeparation" : "DocumentSeparation"; }
        }

        public CreateProjectSeparationControl(WizardControl wizard, bool onBatch)
        {
            BarCodeType = AdvancedBarcodeTypes.Types[0];
            Project = wizard.Project;

            _wizard = wizard;
            _onBatch = onBatch;

            // Set before InitializeComponent so that bindings declared in XAML resolve against
            // this page's properties.
            DataContext = this;

            InitializeComponent();

            Title.Content = onBatch ? Babl.GetString("WizardBatchSeparation") : Babl.GetString("WizardDocumentSeparation");

            // Named controls exist only after InitializeComponent, so group names are assigned
            // here.
            var group = Key;
            None.GroupName = group;
            EveryPage.GroupName = group;
            EveryFile.GroupName = group;
            EveryFolder.GroupName = group;
            BasedOnCounter.GroupName = group;
            BasedOnBarcode.GroupName = group;
            BasedOnBlankPage.GroupName = group;
            BasedOnPatchcode.GroupName = group;

            BasedOnCounter.Content = onBatch
                ? Babl.GetString("BasedOnDocumentCountMasc")
                : Babl.GetString("BasedOnPageCountMasc");

            BarCodeTypes.ItemsSource = AdvancedBarcodeTypes.Types;

            // LoadOptions must run before UpdateControls so that the counter and barcode panels
            // match the restored choice.
            LoadOptions();
            UpdateControls();
        }

        private void LoadOptions()
        {
            if (_wizard == null)
                return;

            var key = Key;

            // A missing option becomes an empty string, which matches no name below and so leaves
            // None checked.
            var option = _wizard.GetOption(key) ?? "";

            // None is checked first as the default. Checking another button in the same group then
            // clears it: with option "Barcode", None is set true, and BasedOnBarcode being set
            // true unchecks None.
            None.IsChecked = true;
            EveryPage.IsChecked = option == "EveryPage";
            EveryFile.IsChecked = option == "EveryFile";
            EveryFolder.IsChecked = option == "EveryFolder";
            BasedOnCounter.IsChecked = option == "Counter";
            BasedOnBarcode.IsChecked = option == "Barcode";
            BasedOnPatchcode.IsChecked = option == "Patchcode";
            BasedOnBlankPage.IsChecked = option == "BlankPage";
        }

        /// <summary>
        /// Each later check overwrites the value from an earlier one, so the last checked button in
        /// this order wins. None stores an empty string, and LoadOptions reads the stored value
        /// back through GetOption.
        /// </summary>
        private void SaveOptions()
        {
            var option = "";

            if (EveryPage.IsChecked == true)
                option = "EveryPage";
            
            if (EveryFile.IsChecked == true)
                option = "EveryFile";

            if (EveryFolder.IsChecked == true)
                option = "EveryFolder";

            if (BasedOnCounter.IsChecked == true)
                option = "Counter";

            if (BasedOnBarcode.IsChecked == true)
                option = "Barcode";

            if (BasedOnPatchcode.IsChecked == true)
                option = "Patchcode";

            if (BasedOnBlankPage.IsChecked == true)
                option = "BlankPage";

            _wizard.Options[Key] = option;
        }

        private void UpdateControls()
        {
            // Falls back to Project.Current when the wizard has no project; if neither exists,
            // nothing changes.
            var project = _wizard.Project ?? Project.Current;
            if (project == null)
                return;

            var scanFromFiles = project.ScanFromFiles;

            // Per-file and per-folder choices follow the project's ScanFromFiles flag, with
            // Collapsed given as the hidden state.
            EveryFile.Visibility = EveryFolder.Visibility = scanFromFiles.GetVisibility(Visibility.Collapsed);

            // The counter and barcode settings panels follow their radio buttons; OnUpdate re-runs
            // this method when its routed event fires.
            grdCounter.Visibility = (BasedOnCounter.IsChecked == true).GetVisibility(Visibility.Collapsed);
            grdBarCode.Visibility = (BasedOnBarcode.IsChecked == true).GetVisibility(Visibility.Collapsed);
         }

        private void OnUpdate(object sender, RoutedEventArgs e)
        {
            UpdateControls();
        }

        /// <summary>
        /// Ensures the image-processing stack has a Binarize step and the extraction settings have
        /// a uniquely named anywhere zone for the given barcode type. It then sets the definition's
        /// condition to fire when that zone's value is non-empty and, when addField is true, adds a
        /// field that reads the zone.
        /// </summary>
        private void AddSeparationBasedOnZone(string name, AdvancedBarcodeType barcodeType, bool addField)
        {
            // The patchcode path passes null, which falls back to the 2D barcode type.
            if (barcodeType == null)
                barcodeType = AdvancedBarcodeTypes.Find(eBarcodeType.eBarcodeType2D);

            var project = _wizard.Project ?? Project.Current;
            if (project == null)
                return;

            // Add binarization
            OperationStackSettings operations = null;
            // The first OperationStackSettings in the project is reused; otherwise one is created
            // from the ImageProcessing plugin factory and given project.Operations as its Parent.
            foreach (var setting in project.Operations)
            {
                if (setting is OperationStackSettings)
                {
                    operations = setting as OperationStackSettings;
                    break;
                }
            }

            if (operations == null)
            {
                var factory = PluginManager.GetFactory("ImageProcessing");
                if (factory != null)
                {
                    operations = factory.CreateSettings() as OperationStackSettings;
                    if (operations != null)
                        operations.Parent = project.Operations;
                }
            }

            StackElement binarize = null;
            foreach (var element in operations.Stack.Elements)
            {
                if (element.Settings.Name == "Binarize")
                {
                    binarize = element;
                    break;
                }
            }

            if (binarize == null)
            {
                // Binarize is added with IsEnabled set to false.
                binarize = operations.Stack.Add("Binarize", true);
                binarize.Settings.IsEnabled = false;
            }

            // Add extraction zone
            ExtractSettings extract = null;
            foreach (var setting in project.Operations)
            {
                if (setting is ExtractSettings)
                {
                    extract = setting as ExtractSettings;
                    break;
                }
            }

            if (extract == null)
            {
                var factory = PluginManager.GetFactory("ExtractData");

                extract = factory.CreateSettings() as ExtractSettings;
                if (extract != null)
                    extract.Parent = project.Operations;
            }

            if (extract != null)
            {
                // Fixed rectangle; IsAnywhere is set on the zone below.
                var rect = new CIDRSRect(100, 100, 200, 300);

                string shortName = name;
                // The name is localized and its spaces removed, because it is later concatenated
                // into "Image." + name expressions; if the lookup throws, the key passed in is
                // kept.
                try
                {
                    name = Babl.GetString(name).Replace(" ", "");
                }
                catch
                {
                    name = shortName;
                }

                // A numeric suffix is always appended, starting at 1. A localized "Barcode"
                // becomes "Barcode1", or "Barcode2" if a zone already shows "Barcode1", and so on.
                int index = 1;
                string original = name;
                name = original + index;
                ++index;

                while (extract.Zones.Any(z => z.DisplayName == name))
                {
                    name = original + index;
                    ++index;
                }

                // The suffixed name is reused below for both the condition and the field formula.
                var zone = new Zone(name, 3, rect, 0, null) { BcrSettings = { Primary = barcodeType }, IsAnywhere = true };
                zone.Parent = extract.Zones;
            }

            // Add indexing property
            var condition = new BooleanExpression("(!IsNullOrEmpty(Image." + name + "))");

            // Add field
            FieldDescriptor field = null;
            if (addField)
            {
                // The field's name and display name equal the zone name, and its formula reads
                // Image.<name>.
                field = new FieldDescriptor(name, null) {DisplayName = name};
                field.Label = !name.Equals("Barcode", StringComparison.InvariantCultureIgnoreCase) && !name.Equals("Patchcode", StringComparison.InvariantCultureIgnoreCase)
                    ? name
                    : "ToBablWizardAutoDetection" + name;

                field.Formula = new StringExpression("Image." + name);
            }

            // The condition and the optional field go to the batch or the document definition
            // according to _onBatch.
            if (_onBatch)
            {
                var batch = _wizard.GetBatchDefinition();
                batch.Condition = condition;

                if (field != null)
                    field.Parent = batch.Fields;
            }
            else
            {
                var document = _wizard.GetDocumentDefinition();
                document.Condition = condition;

                if (field != null)
                    field.Parent = document.Fields;
            }
        }

        /// <summary>
        /// When called off the UI thread, UpdateControls is marshalled through Dispatcher.Invoke.
        /// Either way the result is true.
        /// </summary>
        public override bool Load()
        {
            if (!Dispatcher.CheckAccess())
            {
                Dispatcher.Invoke(UpdateControls);
                return true;
            }

            UpdateControls();
            return true;
        }

        /// <summary>
        /// Returns false only when there is no project. If the summary item for Key is missing, the
        /// choice is still saved and true is returned without touching the summary.
        /// </summary>
        public override bool Next()
        {
            var project = _wizard.Project ?? Project.Current;
            if (project == null)
                return false;

            SaveOptions();

            var key = Key;

            var batchSeparation = _wizard.FindSummaryItem(key);
            if (batchSeparation == null)
                return true;

            var name = "NoneMasc";
            if (EveryPage.IsChecked == true)
                name = "OnEveryPage";
            if (EveryFile.IsChecked == true)
                name = "OnEveryFile";
            if (EveryFolder.IsChecked == true)
                name = "OnEveryFolder";
            // The counter label depends on the level: document count for batches, page count for
            // documents.
            if (BasedOnCounter.IsChecked == true)
                name = _onBatch ? "BasedOnDocumentCount" : "BasedOnPageCount";
            if (BasedOnBarcode.IsChecked == true)
                name = "BasedOnBarcode";
            if (BasedOnPatchcode.IsChecked == true)
                name = "BasedOnPatchcode";
            if (BasedOnBlankPage.IsChecked == true)
                name = "BasedOnBlankPages";

            // The summary holds one localized value, replacing any earlier one.
            batchSeparation.Values.Clear();
            batchSeparation.Values.Add(Babl.GetString(name));

            return true;
        }

        /// <summary>
        /// Writes the chosen separation into the definitions. For None, Barcode and Patchcode,
        /// condition stays null here, so no condition is assigned in this block. Barcode and
        /// patchcode set theirs in AddSeparationBasedOnZone, and None leaves the existing condition
        /// unchanged.
        /// </summary>
        public override bool Validate()
        {
            var project = _wizard.Project ?? Project.Current;
            if (project == null)
                return false;

            SaveOptions();

            BooleanExpression condition = null;
            if (EveryPage.IsChecked == true)
                condition = new BooleanExpression("Page.Index > 0");
            if (EveryFile.IsChecked == true)
                condition = new BooleanExpression("Input.PageIndex == 1");
            if (EveryFolder.IsChecked == true)
                condition = new BooleanExpression("Input.Folder != Input.Folder.LastValue");
            // A counter value of 5 gives "Document.Count > 5" on a batch page or "Page.Count > 5"
            // on a document page.
            if (BasedOnCounter.IsChecked == true)
                condition = _onBatch ? new BooleanExpression("Document.Count > " + (int)Counter.Value) : new BooleanExpression("Page.Count > " + (int)Counter.Value);
            if (BasedOnBlankPage.IsChecked == true)
            {
                // Blank-page separation adds ExtractBlank settings under the project's operations
                // alongside the Page.IsBlank condition.
                var factory = PluginManager.CreateSettings("ExtractBlank");
                factory.Parent = project.Operations;

                condition = new BooleanExpression("Page.IsBlank");
            }
            
            if (condition != null)
            {
                if (_onBatch)
                {
                    var batch = _wizard.GetBatchDefinition();
                    batch.Condition = condition;
                }
                else
                {
                    var document = _wizard.GetDocumentDefinition();
                    document.Condition = condition;
                }
            }

            if (BasedOnBarcode.IsChecked == true)
                AddSeparationBasedOnZone("Barcode", BarCodeType, true);

            if (BasedOnPatchcode.IsChecked == true)
                AddSeparationBasedOnZone("Patchcode", null, false);

            // DeleteFirstPage is written for every separation mode, None included.
            var deleteSeparator = DeleteSeparator.IsChecked == true;

            if (_onBatch)
            {
                var batch = _wizard.GetBatchDefinition();
                batch.DeleteFirstPage = deleteSeparator;
            }
            else
            {
                var document = _wizard.GetDocumentDefinition();
                document.DeleteFirstPage = deleteSeparator;
            }

            return true;
        }
    }
}
