/*
 * Runs a modal, multi-step wizard that edits one designer object, such as an expression, zone or
 * output destination, or sets up a new project. Each constructor or entry method resets state with
 * Initialize, picks a WizardFlow and fills Pages; ShowDialog wraps the control in a WizardDialog,
 * and setting Step starts loading a page. Load, Save and Finish of the current page run on a
 * worker through delegate BeginInvoke and return through AsyncCallback on the dispatcher, which
 * moves Step, snapshots Pages for going back or restores them after a failed load. Finishing runs
 * onFinish, which commits the result into the current project according to Flow.
 */
using IPSxControls;
using IPSxCore;
using IPSxCore.Expression;
using IPSxPlugin;
using IPSxServiceApi;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Media;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using InputType = IPSxServiceApi.InputType;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Xml;
using WPFLocalizeExtension.Engine;

namespace IPSxDesigner
{
    /// <summary>
    /// Interaction logic for WizardControl.xaml
    /// </summary>
    public partial class WizardControl : UserControl, IWizard, IWizardController, INotifyPropertyChanged, AsyncController
    {
        /// <summary>
        /// Shared writer settings: UTF-16 output (Encoding.Unicode), indented, with each attribute
        /// written on its own line.
        /// </summary>
        static public XmlWriterSettings XmlWriterSettings = new XmlWriterSettings() { Encoding = Encoding.Unicode, Indent = true, NewLineOnAttributes = true };
        /// <summary>
        /// Singleton created lazily by Register and published as Core.Wizard; it only serves Show,
        /// which builds a fresh WizardControl for every dialog it opens.
        /// </summary>
        private static WizardControl instance;
        private string _description;
        /// <summary>
        /// Assigned only by the zone-operation constructor in this class, alongside the
        /// ZoneOperationControl page it adds.
        /// </summary>
        public ExtractSettings ExtractSettings;

        public static void Register()
        {
            // Creating the singleton only on the first call keeps repeated registration from
            // replacing Core.Wizard with a new object; the resource merge still runs on every
            // call.
            if (instance == null)
                instance = new WizardControl();

            // Register IWizard singleton
            Core.Wizard = instance;
            DesignerResources.Merge();
        }

        /// <summary>
        /// Entry point behind Core.Wizard: picks a wizard by the runtime type of source and shows
        /// it as a 640×540 modal dialog. The return value differs by case: the edited Expression
        /// (or null when not confirmed) for an ExpressionBase with a type, true or false for a
        /// FieldDescriptor or Zone, and null for anything else, including an ExpressionBase whose
        /// type is null.
        /// </summary>
        public object Show(object source, string type, object parameter)
        {
            bool? result;

            if (source is ExpressionBase && type != null)
            {
                // The expression wizard needs type to choose its pages; parameter is handed on as
                // the object that owns the expression.
                var wizardControl = new WizardControl(source as ExpressionBase, type, parameter);
                result = wizardControl.ShowDialog(640, 540);
                // ShowDialog returns bool?, so only an explicit true counts as confirmation; null
                // and false both lead to the final return null.
                if (result != null && (bool)result)
                    return (wizardControl.ExpressionBase as ExpressionBase).Expression;
            }
            else if (source is FieldDescriptor)
            {
                var wizardControl = new WizardControl(source as FieldDescriptor);
                result = wizardControl.ShowDialog(640, 540);
                return result != null && (bool)result;
            }
            else if (source is Zone)
            {
                // For a Zone, parameter must be a boxed bool holding the create flag; any other
                // value, null included, makes this cast throw.
                var wizardControl = new WizardControl(source as Zone, (bool)parameter);
                result = wizardControl.ShowDialog(640, 540);
                if (result != null && (bool)result)
                {
                    // Zone properties pages implement EditableControl with custom edit logic
                    foreach (WizardPage page in wizardControl.Pages)
                        if (page.Control is ZoneProperties)
                            ((EditableControl)(page.Control as ZoneProperties))?.EndEdit();

                    return true;
                }
                else
                {
                    return false;
                }
            }

            return null;
        }
        // IWizard and IWizardController
        public WizardDialog Dialog { get; private set; }
        public ObservableCollection<WizardPage> Pages { get; private set; }
        /// <summary>
        /// Maps a step index to the Pages list as it stood when that step was saved or entered, so
        /// OnBack can drop pages that later steps inserted.
        /// </summary>
        private Dictionary<int,ObservableCollection<WizardPage>> _history = new Dictionary<int,ObservableCollection<WizardPage>>();
        /// <summary>
        /// False both when Pages is null, as on the bare singleton, and when it is empty.
        /// </summary>
        public bool HasPages
        {
            get { return Pages != null && Pages.Count > 0; }
        }
        public bool FromDesigner { get; set; }
        /// <summary>
        /// Items are looked up by Code without regard to case; AddSummaryItem only appends values
        /// to items already in this list.
        /// </summary>
        public List<WizardControlSummaryItem> Summary = new List<WizardControlSummaryItem>();

        public string PathOnDisk { get; set;}
        public string Description
        {
            get { return _description; }
            set
            {
                _description = value;
                OnPropertyChanged("Description");
            }
        }
        private int _step { get; set; }
        /// <summary>
        /// Setting Step marks the matching page selected, starts loading that page (on a worker
        /// when a dialog exists) and then raises PropertyChanged. A value equal to Pages.Count is
        /// allowed: AsyncCallback sets it after saving the last page, and loading is then skipped.
        /// </summary>
        public int Step
        {
            get { return _step; }
            set
            {
                _step = value;
                SetSelectedPage();
                loadSelectedPage();
                OnPropertyChanged("Step");
            }
        }

        /// <summary>
        /// Renumbers page names from the localized WizardStep format using 1-based positions, since
        /// pages can be inserted at any time; after an insert at index 1 the former second page
        /// becomes step 3. Then it shows the current page control, the error box and the title.
        /// </summary>
        public void Refresh()
        {
            for (int i = 0; i < Pages.Count; i++)
                Pages[i].Name = String.Format(Babl.GetString("WizardStep"), i + 1);
            
            SetSelectedPage();
            
            // Past the last page there is no control to show, so selection is updated but content,
            // error box and title keep their earlier state.
            if (Step >= Pages.Count)
                return;
                
            PageControl.Content = Pages[Step].Control;
            // Hidden rather than Collapsed keeps the content area's layout space when the page has
            // no control.
            PageControl.Visibility = (PageControl.Content != null ? Visibility.Visible : Visibility.Hidden);
            // errorMessage is filled by the worker-side Load or Save of the current page through
            // its out parameter; the box appears only when that text is non-empty.
            ErrorBox.Visibility = String.IsNullOrEmpty(errorMessage) ? Visibility.Collapsed : Visibility.Visible;
            ErrorBox.Message = errorMessage;
            
            var title = Pages[Step].Title;
            ctlTitle.Text = title;
            // An empty title is collapsed so it takes up no space.
            ctlTitle.Visibility = String.IsNullOrEmpty(title) ? Visibility.Collapsed : Visibility.Visible;
        }

        /// <summary>
        /// Snapshot of Pages taken before pages for an input type, or for a destination during
        /// project creation, are inserted; AsyncCallback puts it back when the next page fails to
        /// load, then clears it.
        /// </summary>
        private List<WizardPage> oldPages = new List<WizardPage>();

        /// <summary>
        /// Written by Load or Save on the worker thread and read by Refresh on the UI thread after
        /// the callback has been marshalled back.
        /// </summary>
        private string errorMessage = null;
        /// <summary>
        /// Set once finishing has committed, so a later OnFinish call returns at once instead of
        /// committing a second time.
        /// </summary>
        private bool onFinishing = false;

        /// <summary>
        /// Target collection for a new page definition, taken from the addPageType flow's
        /// parameter; onFinish falls back to the project's page collection when it is null.
        /// </summary>
        private PageDefinitionCollection pageDefinitionCollection = null;
        /// <summary>
        /// Batch and document definitions found above a selected node or data item; they enable the
        /// zone-based separation choices and receive the separation condition.
        /// </summary>
        private BatchDefinition selectedBatchDefinition = null;
        private DocumentDefinition selectedDocumentDefinition = null;

        /// <summary>
        /// One ZoneProperties control shared by all WizardControl instances; AddZoneProperties
        /// reuses it through Set instead of building another.
        /// </summary>
        private static ZoneProperties _zoneProperties = null;

        /// <summary>
        /// When true, clicking a step in the progress list jumps to it through btnStep_MouseDown.
        /// </summary>
        public bool AllowGoto = false;

        /// <summary>
        /// Bare constructor used by Register for the singleton; it skips Initialize, so Pages stays
        /// null and InitializeComponent does not run.
        /// </summary>
        public WizardControl()
        {
        }

        /// <summary>
        /// Condition wizard opened from a node in the project tree or a hierarchical data item. It
        /// climbs both parent chains to find the batch and document definitions that the
        /// zone-separation choices in ShowDialog rely on.
        /// </summary>
        public WizardControl(Zone zone, Node node, IHierarchicalData data = null)
        {
            Initialize();

            Flow = WizardFlow.addCondition;
            Zone = zone;
            Node = node;

            // Walks from the node towards the root and stops at a node of type None. Each batch or
            // document node whose Kind matches a definition's DisplayName overwrites the earlier
            // match, so the match highest in the tree wins; with Batch node A above Batch node B,
            // the result is A's definition.
            while (node != null && node.Type != ItemType.None)
            {
                var itemWithFields = node.Item as ItemWithFields;
                if (itemWithFields != null)
                {
                    if (node.Type == ItemType.Batch)
                        selectedBatchDefinition = Project.Current.Batches.FirstOrDefault(b => b.DisplayName.Equals(itemWithFields.Kind));

                    if (node.Type == ItemType.Document)
                        selectedDocumentDefinition = Project.Current.Documents.FirstOrDefault(d => d.DisplayName.Equals(itemWithFields.Kind));
                }
                node = node.Parent;
            }
            
            // The data chain is read after the node chain, so a definition found here replaces one
            // found through the node.
            while (data != null)
            {
                if (data is BatchDefinition)
                    selectedBatchDefinition = data as BatchDefinition;
                if (data is DocumentDefinition)
                    selectedDocumentDefinition = data as DocumentDefinition;
                data = data.Parent;
            }

            // Without an open project the fresh definitions from Initialize keep their default
            // names.
            if (Project.Current == null)
                return;

            // Gives the placeholder definitions created by Initialize names that do not clash with
            // existing ones, for flows that go on to add a new page, batch or document type.
            PageDefinition.DisplayName = Project.Current.GetUniquePageDefinitionName();
            BatchDefinition.DisplayName = Project.Current.GetUniqueBatchDefinitionName();
            DocumentDefinition.DisplayName = Project.Current.GetUniqueDocumentDefinitionName();
        }

        /// <summary>
        /// Single-page wizard for an operation on a zone, carrying the extract settings it works
        /// with.
        /// </summary>
        public WizardControl(Zone zone, ExtractSettings extractSettings)
        {
            Initialize();

            Flow = WizardFlow.zoneOperation;
            Zone = zone;
            ExtractSettings = extractSettings;
            AddPage(new ZoneOperationControl(this), "WizardZoneOperation");
            Refresh();
        }

        /// <summary>
        /// Expression wizard: type picks the pages and wizardObject is the object owning the
        /// expression. Type names compare without case, and an unknown type falls through to a
        /// generic AddExpressionControl page for expressionBase.
        /// </summary>
        public WizardControl(ExpressionBase expressionBase, string type, object wizardObject)
        {
            Initialize();
            ExpressionBase = expressionBase;

            if (type.Equals("OutputNaming",StringComparison.InvariantCultureIgnoreCase) && wizardObject is OutputType) {
                // Initialize(flow) resets state again and adds the AddNamingControl page, so the
                // owner and Naming are assigned only after it returns and are not wiped by that
                // reset.
                Initialize(WizardFlow.addOutputTypeNaming, null);
                OutputType = wizardObject as OutputType;
                // Naming is taken from Clone() of the file name expression, so the page works on
                // that result rather than on the Filename property itself.
                Naming = OutputType.Filename.Clone() as StringExpression;
            }
            else if (type.Equals("BatchNaming", StringComparison.InvariantCultureIgnoreCase) && wizardObject is BatchDefinition)
            {
                Initialize(WizardFlow.addBatchNaming, null);
                BatchDefinition = wizardObject as BatchDefinition;
                Naming = BatchDefinition.IndexingType.Naming.Clone() as StringExpression;
            }
            else if (type.Equals("DocumentNaming", StringComparison.InvariantCultureIgnoreCase) && wizardObject is DocumentDefinition)
            {
                Initialize(WizardFlow.addDocumentNaming, null);
                DocumentDefinition = wizardObject as DocumentDefinition;
                Naming = DocumentDefinition.IndexingType.Naming.Clone() as StringExpression;
            }
            else if (type.Equals("PageTypeCondition", StringComparison.InvariantCultureIgnoreCase))
            {
                // The condition branches cast wizardObject with as, so an object of another type
                // leaves the owner property null here rather than throwing.
                PageDefinition = wizardObject as PageDefinition;
                AddPage(new AddPageTypeConditionControl(this), "WizardAddPageTypeCondition");
                Flow = WizardFlow.addPageTypeCondition;
            }
            else if (type.Equals("BatchTypeCondition", StringComparison.InvariantCultureIgnoreCase))
            {
                BatchDefinition = wizardObject as BatchDefinition;
                AddPage(new AddBatchTypeConditionControl(this), "WizardAddBatchTypeCondition");
                Flow = WizardFlow.addBatchTypeCondition;
            }
            else if (type.Equals("DocumentTypeCondition", StringComparison.InvariantCultureIgnoreCase))
            {
                DocumentDefinition = wizardObject as DocumentDefinition;
                AddPage(new AddDocumentTypeConditionControl(this), "WizardAddDocumentTypeCondition");
                Flow = WizardFlow.addDocumentTypeCondition;
            }
            else if (type.Equals("OutputTypeCondition", StringComparison.InvariantCultureIgnoreCase))
            {
                OutputType = wizardObject as OutputType;
                AddPage(new AddOutputTypeConditionControl(this), "WizardAddOutputTypeCondition");
                Flow = WizardFlow.addOutputTypeCondition;
            }
            else if (type.Equals("SettingsCondition", StringComparison.InvariantCultureIgnoreCase))
            {
                Settings = wizardObject as Settings;
                AddPage(new AddSettingsConditionControl(this), "WizardAddSettingsCondition");
                Flow = WizardFlow.addSettingsCondition;
            }
            else if (type.Equals("BlobFiltering", StringComparison.InvariantCultureIgnoreCase))
            {
                // Blob filtering works on a Zone; a text zone also gets a second page for blob
                // format.
                Zone = wizardObject as Zone;
                AddPage(new BlobFilteringControl(this), "WizardBlobFiltering");

                // Add blob format page for text zones if blob filtering is required
                if (Zone.IsText)
                    AddPage(new BlobFormatControl(this), "WizardBlobFormat");

                Flow = WizardFlow.blobFiltering;
            }
            else
                AddPage(new AddExpressionControl(this, expressionBase, type), "WizardCreateProject");


            Refresh();
        }

        /// <summary>
        /// Adds a destination to an existing output type; OutputDestination starts null and is
        /// chosen on the page.
        /// </summary>
        public WizardControl(OutputType outputType)
        {
            Initialize();
            OutputType = outputType;
            OutputDestination = null;
            AddPage(new AddOutputTypeDestinationControl(this), "WizardAddOutputTypeDestination");
            Flow = WizardFlow.addOutputTypeDestination;
            Refresh();
        }

        /// <summary>
        /// Edits or creates one destination; with create true its settings get the reset option
        /// before the destination-specific pages are inserted at index 0.
        /// </summary>
        public WizardControl(OutputDestination outputDestination, bool create)
        {
            Initialize();
            AddOutputTypeDestination(outputDestination, false, create);
            Flow = WizardFlow.addOutputTypeDestination;
            Refresh();
        }

        /// <summary>
        /// Input-type wizard: pages for inputType are inserted starting at the current step without
        /// a snapshot, and AddInputTypeSettings refreshes at its end.
        /// </summary>
        public WizardControl(InputType inputType, bool create)
        {
            Initialize();
            Flow = WizardFlow.addInputType;
            AddInputTypeSettings(inputType, false);            
        }

        /// <summary>
        /// Lets the user pick an operation to add for the given settings collection.
        /// </summary>
        public WizardControl(SettingsCollection settingsCollection)
        {
            Initialize();
            Flow = WizardFlow.addCondition;
            AddPage(new AddOperationPageControl(this, settingsCollection), "WizardAddOperation");
            Refresh();
        }

        public WizardControl(Settings settings)
        {
            Initialize();
            Flow = WizardFlow.addCondition;
            Settings = settings;
            AddPage(new AddImageOperationControl(this, false), "WizardAddImageOperation");
            Refresh();
        }

        /// <summary>
        /// Builds pages from an auto-learning summary: an optional binarize page, one rotation
        /// page, a blank-page page, then a page per patch kind and per typed barcode occurrence, in
        /// page order.
        /// </summary>
        public WizardControl(AutoLearningContext context)
        {
            if (context.Storage == null || context.Summary == null)
                return ;

            // -1 means not found; these end up holding the index of the first blank page and the
            // first color page.
            var blankIndex = -1;
            var colorIndex = -1;
            var angle = 0;
            var variableAngle = false;
            
            var summary = context.Summary;
            for (int i = 0; i < summary.Pages.Count; i++) {
                var page = summary.Pages[i];

                // Only positive angles count, and two different ones set variableAngle. Angles 90,
                // 0, 180 give angle 90 then 180 ≠ 90, so an auto-rotate page is added; angles 90,
                // 90 give one plain rotation page.
                if (page.Angle > 0) {
                    if (angle > 0 && angle != page.Angle)
                        variableAngle = true;
                    angle = page.Angle;
                }
                if (page.IsBlank && blankIndex < 0)
                    blankIndex = i;
                if (page.IsColor && colorIndex < 0)
                    colorIndex = i;
            }
            
            // Initialize runs only after the scan; it creates Pages, which AddPage needs.
            this.Initialize();
            this.Flow = WizardFlow.autoLearning;
            
            // Page order is fixed: binarize, rotation, blank page, then the code pages.
            if (colorIndex > -1)
                this.AddPage(new AutoLearningBinarizeControl(context), "WizardAutoLearningBinarize");

            if (variableAngle)
                this.AddPage(new AutoLearningAutoRotateControl(context), "WizardAutoLearningAutoRotate");
            else if (angle > 0)
                this.AddPage(new AutoLearningRotationControl(context), "WizardAutoLearningRotation");

            if (blankIndex > -1)
                this.AddPage(new AutoLearningBlankPageControl(context, blankIndex), "WizardAutoDetectionBlankPage");

            var codeIndex = 0;
            var patchFlags = 0;
            var barcodes = new List<AdvancedBarcodeType>();
            for (int i = 0; i < summary.Pages.Count; i++)
            {
                var page = summary.Pages[i];
                if (page.BarCodes.Count <= 0)
                    continue;

                foreach (var barcode in page.BarCodes)
                {
                    // A negative Patch value marks a patch code; its negation is used as a bit
                    // index, so each patch kind gets one page, on the first page where it appears.
                    // Patch -2 sets bit 1 << 2 = 4, and later -2 codes are skipped.
                    if (barcode.Patch < 0)
                    {
                        var patchIndex = -barcode.Patch;
                        if ((patchFlags & (1 << patchIndex)) == 0)
                        {
                            var patchTitle = Babl.GetString("WizardAutoDetectionPatchCodeTitle");
                            var pageTitle = String.Format(patchTitle, i + 1);
                            this.AddPage(new AutoLearningPatchCodeControl(context, patchIndex, i, codeIndex, barcode.BoundingRect), Babl.GetString("WizardAutoDetectionPatchCode"), pageTitle);
                            patchFlags |= (1 << patchIndex);
                            // codeIndex counts patch pages only and is passed to each one as its
                            // position among them.
                            codeIndex++;
                        }
                    }

                    // Every code with a non-zero Type gets its own page, even repeats of one type
                    // and codes already given a patch page above; barcodes.Count gives each its
                    // index among these pages.
                    if (barcode.Type != 0)
                    {
                        var bct = AdvancedBarcodeTypes.Find(barcode.Type);
                        var name = bct.Name;
                        // An empty name becomes an empty string, otherwise it is wrapped in
                        // parentheses; the title format is then filled with that and the 1-based
                        // page number.
                        name = String.IsNullOrEmpty(name) ? "" : "(" + name + ")";
                        var barcodeTitle = Babl.GetString("WizardAutoDetectionBarcodeTitle");
                        var pageTitle = String.Format(barcodeTitle, name, i + 1);
                        this.AddPage(new AutoLearningBarcodeControl(context, barcode.Type, i, barcodes.Count, barcode.BoundingRect), Babl.GetString("WizardAutoDetectionBarcode"), pageTitle);
                        barcodes.Add(bct);
                    }
                }
            }
                
        }


        /// <summary>
        /// Zone wizard; create is passed on to the AddZoneControl page.
        /// </summary>
        public WizardControl(Zone zone, bool create)
        {
            Initialize();
            Zone = zone;
            AddPage(new AddZoneControl(this, create), "WizardAddZone");
            Refresh();
        }

        /// <summary>
        /// Data-source wizard; its pages and the Refresh come from AddDataSource.
        /// </summary>
        public WizardControl(DataSourceType dataSourceType)
        {
            Initialize();            
            AddDataSource(dataSourceType);        
        }

        /// <summary>
        /// Appends to the end of Pages without refreshing; callers refresh once all pages are
        /// added.
        /// </summary>
        private void AddPage(WizardPageControl control, string babl)
        {
            Pages.Add(new WizardPage(control, babl));
        }

        /// <summary>
        /// Variant with a separate description key and an already formatted title, used for the
        /// auto-learning code pages.
        /// </summary>
        private void AddPage(WizardPageControl control, string description, string title)
        {
            Pages.Add(new WizardPage(control, description, title));
        }

        /// <summary>
        /// Inserts right after the current step so the next advance lands on the new page, then
        /// refreshes so step names are renumbered.
        /// </summary>
        private void InsertPage(WizardPageControl control, string babl) {
            Pages.Insert(Step + 1, new WizardPage(control, babl));
            Refresh();
        }

        /// <summary>
        /// Field-format wizard: the field's base type picks one format page; other base types get
        /// no page, so ShowDialog then offers the general choice page.
        /// </summary>
        public WizardControl(FieldDescriptor fieldDescriptor)
        {
            Initialize();
            Flow = WizardFlow.addCondition;
            FieldDescriptor = fieldDescriptor;

            // Add time control
            if (fieldDescriptor.Type.BaseType == BaseType.DateTime)
                AddPage(new FormatDateTimeControl(this), "WizardDateTimeFormat");
            else if (fieldDescriptor.Type.BaseType == BaseType.Number)
                AddPage(new FormatNumberControl(this), "WizardNumberFormat");
            else if (fieldDescriptor.Type.BaseType == BaseType.Currency)
                AddPage(new FormatCurrencyControl(this), "WizardCurrencyFormat");
            else if (fieldDescriptor.Type.BaseType == BaseType.Percentage)
                AddPage(new FormatPercentageControl(this), "WizardPercentageFormat");

            Refresh();
        }

        /// <summary>
        /// Resets every shared property to a fresh default and replaces Pages; each entry point
        /// calls it first. Dialog is set to null here, so CreateDialog must run after it.
        /// </summary>
        private void Initialize()
        {
            PageDefinition = new PageDefinition(null, null);
            BatchDefinition = new BatchDefinition(null, null);
            DocumentDefinition = new DocumentDefinition(null, null);
            ExpressionBase = new StringExpression();
            DataSourceType = new DataSourceType(null);
            OutputType = new OutputType(null);
            Pages = new ObservableCollection<WizardPage>();
            Dialog = null;
            // FromDesigner defaults to true, so finishing updates the designer tree unless a
            // caller clears it.
            FromDesigner = true;
            PathOnDisk = null;
            // The control is its own DataContext, so the markup binds straight to Step, Pages,
            // Description and the other properties.
            DataContext = this;
            Options = new Dictionary<string, string>();

            InitializeComponent();
        }

        /// <summary>
        /// Resets state and adds the first page for flows that begin with one; the naming flows
        /// take an optional definition in parameter and keep the fresh default when it is null or
        /// of another type. Flows not listed here get no page.
        /// </summary>
        public void Initialize(WizardFlow flow, object parameter = null)
        {
            Initialize();
            Flow = flow;

            if (flow == WizardFlow.addPageType)
            {
                pageDefinitionCollection = parameter as PageDefinitionCollection;
                AddPage(new AddPageTypeControl(this), "WizardAddPageType");
            }

            if (flow == WizardFlow.addBatchNaming)
                {
                    var bd = parameter as BatchDefinition;
                    if (bd != null)
                        BatchDefinition = bd;
                    AddPage(new AddNamingControl(this, flow), "WizardAddBatchNaming");
                }

            if (flow == WizardFlow.addDocumentNaming)
            {
               var dd = parameter as DocumentDefinition;
               if (dd != null)
                   DocumentDefinition = dd;
               AddPage(new AddNamingControl(this, flow), "WizardAddDocumentNaming");
            }


            if (flow == WizardFlow.addOutputTypeNaming)
                AddPage(new AddNamingControl(this, flow), "WizardAddOutputNaming");

            if (flow == WizardFlow.addDataSourceType)
                AddPage(new AddDataSourceTypeControl(this), "WizardAddDataSourceType");
                       
        }

        /// <summary>
        /// String options; CreateProject fills them from the project and GetOption reads them.
        /// </summary>
        public Dictionary<string, string> Options { get; set; }

        /// <summary>
        /// Returns null when Options is null or the key is absent.
        /// </summary>
        public string GetOption(string key)
        {
            if (Options == null || !Options.ContainsKey(key))
                return null;

            return Options[key];
        }

        /// <summary>
        /// A missing key returns value, but a present key that does not parse as a bool returns
        /// false rather than value: with value true, "yes" gives false and "True" gives true.
        /// </summary>
        public bool GetOptionAsBool(string key, bool value = false)
        {
            var option = GetOption(key);
            if (option == null)
                return value;

            bool result;
            return bool.TryParse(option, out result) && result;
        }

        public Project Project { get; set; }

        /// <summary>
        /// owner defaults to the application's main window. Under IPSxForJalnevo the icon comes from
        /// a different resource.
        /// </summary>
        private void CreateDialog(int width = 640, int height = 480, Window owner = null)
        {
            if (owner == null)
                owner = Application.Current.MainWindow;
            // Width and height go to the dialog as given; the title is the localized Wizard
            // string.
            Dialog = new WizardDialog(this, this, "", ScrollBarVisibility.Auto, ScrollBarVisibility.Auto) { Owner = owner, Title = Babl.GetString("Wizard"), Width = (double)width, Height = (double)height };
            if (SystemVariables.AssemblyName != "IPSxForJalnevo")
                Dialog.Icon = (ImageSource)(Application.Current.FindResource("WizardImage") as BitmapImage);
            else
                Dialog.Icon = TryFindResource(SystemVariables.Icon) as ImageSource;
        }

        /// <summary>
        /// Shows the wizard modally and returns the dialog result. With no pages yet it adds a
        /// choice page listing what can be created; setting Step to 0 then selects and loads the
        /// first page before the dialog blocks.
        /// </summary>
        public bool? ShowDialog(int width = 640, int height = 540, Window owner = null)
        {
            CreateDialog(width, height, owner);
            if (Pages.Count < 1)
            {
                // If the wizard has been initialized from out of IPSx (e.g. from IPSx Shell)
                if (Project == null)
                    Project = Project.Current;

                var choiceControl = new ChoiceControl(this);
                // Adding an image needs a file path and is offered only outside the designer.
                if (!String.IsNullOrEmpty(PathOnDisk) && !FromDesigner)
                    choiceControl.Choices.Add(new WizardChoice("addImage", Babl.GetString("WizardChoiceAddImage"), "SamplesImage"));
                choiceControl.Choices.Add(new WizardChoice("addOperation", Babl.GetString("WizardChoiceAddOperation"), "OperationsImage"));
                choiceControl.Choices.Add(new WizardChoice("addImageOperation", Babl.GetString("WizardChoiceAddImageOperation"), "OperationGreenImage"));
                choiceControl.Choices.Add(new WizardChoice("addPageType", Babl.GetString("WizardChoiceAddPageType"), "PageSmallImage"));
                choiceControl.Choices.Add(new WizardChoice("addDocumentType", Babl.GetString("WizardChoiceAddDocumentType"), "DocumentOpenSmallImage"));
                // Zone-based separation is offered only for a barcode or patch zone and only when
                // the node constructor found a definition of that kind above the selected node.
                if (Zone != null && Zone.IsBarcodeOrPatch && selectedDocumentDefinition != null)
                    choiceControl.Choices.Add(new WizardChoice("addDocumentSeparationBasedOnZone", Babl.GetString("WizardChoiceAddDocumentSeparationBasedOnZone"), "DocumentOpenSmallImage"));
                choiceControl.Choices.Add(new WizardChoice("addBatchType", Babl.GetString("WizardChoiceAddBatchType"), "BatchTypeImage"));
                if (Zone != null && Zone.IsBarcodeOrPatch && selectedBatchDefinition != null)
                    choiceControl.Choices.Add(new WizardChoice("addBatchSeparationBasedOnZone", Babl.GetString("WizardChoiceAddBatchSeparationBasedOnZone"), "BatchTypeImage"));
                choiceControl.Choices.Add(new WizardChoice("addOutputType", Babl.GetString("WizardChoiceAddOutputType"), "OutputsImage"));               
                choiceControl.Choices.Add(new WizardChoice("addDataSource", Babl.GetString("WizardChoiceAddDataSource"), "DataSourceImage"));
                AddPage(choiceControl, "WizardChoice");
            }
            
            Step = 0;

            return Dialog.ShowDialog();
        }

        /// <summary>
        /// Runs an input-type picker in its own dialog and returns the chosen InputType, or null
        /// when the dialog is not confirmed. CreateDialog comes after Initialize because Initialize
        /// clears Dialog.
        /// </summary>
        public InputType AddInputType(int width = 640, int height = 480, Window owner = null) {
          
            Initialize();
            CreateDialog(width, height, owner);
            Flow = WizardFlow.addInputType;
            AddPage(new AddInputTypeControl(this), "WizardChoice");
            
            Step = 0;

            var result = Dialog.ShowDialog();
            return result.HasValue && result.Value ? InputType : null;
        }

        /// <summary>
        /// Sets up project creation: copies the project's options, adds the creation pages in order
        /// and shows them. Auto-learning projects skip the image-operation, separation, naming and
        /// summary pages; the output page is left out for one assembly name.
        /// </summary>
        public bool? CreateProject(Project project, int width = 640, int height = 540, Window owner = null)
        {
            Initialize();
            Flow = WizardFlow.createProject;
            Project = project;
            // For a project not built by the wizard, outside IPSxForJalnevo, the existing
            // operations are cleared and the first output type, if any, is reused.
            if (!Project.Current.WizardBased && SystemVariables.AssemblyName != "IPSxForJalnevo")
            {
                if (Project.Operations != null)
                    Project.Operations.Clear();
                if (Project.OutputTypes.Count > 0)
                    OutputType = Project.OutputTypes[0];                
            }

            // Options are replaced, not merged, so keys left from an earlier run are dropped.
            Options.Clear();
            foreach (var key in project.Options.Keys)
                Options[key] = project.Options[key];

            AddPage(new CreateProjectControl(this), "WizardCreateProject");

            if (!project.AutoLearning)
			{
            // For one assembly name an ImageProcessingControl page comes before the
            // image-operation page.
            if (SystemVariables.AssemblyName == "IRISmart File")
                AddPage(new ImageProcessingControl(this, null), "WizardAddImageOperation");

            AddPage(new AddImageOperationControl(this, true), "WizardAddImageOperation");
            // The same separation and naming controls serve batches (true, addBatchNamingOnCreate)
            // and documents (false, addDocumentNamingOnCreate).
            AddPage(new CreateProjectSeparationControl(this, true), "WizardBatchSeparation");
            AddPage(new AddNamingControl(this, WizardFlow.addBatchNamingOnCreate), "WizardAddBatchNaming");
	        AddPage(new CreateProjectSeparationControl(this, false), "WizardDocumentSeparation");
    	    AddPage(new AddNamingControl(this, WizardFlow.addDocumentNamingOnCreate), "WizardAddDocumentNaming");
             }
            if (SystemVariables.AssemblyName != "IPSxForJalnevo")
                AddPage(new CreateProjectOutputControl(this), "WizardCreateProjectOutput");
            
            if (!project.AutoLearning)
                AddPage(new CreateProjectSummaryControl(this), "WizardCreateProjectSummary");

            Refresh();

            // ShowDialog creates the dialog; because Pages is no longer empty, no choice page is
            // added.
            return ShowDialog();
        }

        /// <summary>
        /// Two-page selection wizard; returns the first value of the summary item whose code is
        /// selectonceconnector in any case, or null when not confirmed or when no such item exists.
        /// </summary>
        public string SelectOnce(int width = 640, int height = 540, Window owner = null)
        {
            Initialize();
            CreateDialog(width, height, owner);

            Flow = WizardFlow.selectOnce;
            AddPage(new SelectOnceControl(this), "WizardSelectOnce");
            AddPage(new SelectOnceSummaryControl(this), "WizardSelectOnceSummary");
            Step = 0;

            var result = Dialog.ShowDialog();
            if (result.HasValue && (bool)result)
            {             
                return FindSummaryItem("selectonceconnector")?.Values[0];
            }
            
            return null;
        }

        // IWizardController
        public void SetFocus() { }
        
        /// <summary>
        /// Exactly the page at Step is marked selected; the others are cleared.
        /// </summary>
        private void SetSelectedPage() {
            if (Pages == null)
                return;
                
            for (var i = 0; i < Pages.Count; i++) 
                Pages[i].IsSelected = (i == Step);
                
        	// Workaround to refresh the stepProgressBar without an issue with issue of re using the 
        	// newly selected item + (RadioButtons of newly selected item are not checked)
        	this.lstPages.ItemsSource = null;
        	lstPages.ItemsSource = Pages;
        }

        /// <summary>
        /// Looks for settings named ExtractBlank; when found it enables the whole collection and
        /// returns true, otherwise it leaves the collection as it was and returns false.
        /// </summary>
        public bool CheckExtractBlank(SettingsCollection settingsCollection)
        {
            var extractBlankSettings = settingsCollection.FirstOrDefault(s => s.Name == "ExtractBlank");
            if (extractBlankSettings == null)
                return false;

            settingsCollection.IsEnabled = true;
            return true;
        }

        // IWizardController
        private void loadSelectedPage()
        {
           // Nothing to load once Step has run past the last page, which happens right after the
           // final save.
           if (Step > Pages.Count - 1)
                return;

            PageControl.Focus();

            // With a dialog, the page's Load runs on a worker and loadCallback reports back;
            // without one, before ShowDialog, the page's Next is called at once on this thread
            // instead.
            if (Dialog != null) {
                Dialog.BeginLoading("Loading");
                LoadAsyncState state = new LoadAsyncState() { dlgt = loadAsyncDelegate, controller = this };
                state.dlgt.BeginInvoke(loadCallback, state);
            } else {
                Pages[Step].Next();
            }
            
        }

        // IWizardController
        public bool IsAsynchronous()
        {
            return true;
        }

        // AsyncController
        System.Windows.Threading.Dispatcher AsyncController.Dispatcher
        {
            get { return this.Dispatcher; }
        }

        // IWizardController
        private delegate bool LoadAsyncDelegate();
        /// <summary>
        /// Carries the delegate so the callback can call EndInvoke on that same instance, and the
        /// controller that receives the result.
        /// </summary>
        private class LoadAsyncState {
            public LoadAsyncDelegate dlgt;
            public AsyncController controller;
        }

        /// <summary>
        /// Runs on the worker. A Step outside the page range returns false, which AsyncCallback
        /// treats as a failed load.
        /// </summary>
        private bool loadAsyncDelegate() { 
            if (Step < 0 || Step > Pages.Count - 1)
                return false;
            return Pages[Step].Load(this.Dispatcher, out errorMessage);
        }

        // IWizardController
        private void loadCallback(IAsyncResult ar) {
            // Runs on the worker thread; EndInvoke returns Load's result, or rethrows its
            // exception, and AsyncCallback then moves the result onto the UI thread.
            LoadAsyncState state = (LoadAsyncState)ar.AsyncState;
            bool result = state.dlgt.EndInvoke(ar);
            state.controller.AsyncCallback("load", result);
        }

        // IWizardController
        private delegate bool SaveAsyncDelegate();
        private class SaveAsyncState {
            public SaveAsyncDelegate dlgt;
            public AsyncController controller;
        }

        /// <summary>
        /// Worker-side save of the current page; false means the save failed and the wizard stays
        /// on this step.
        /// </summary>
        private bool saveAsyncDelegate() { 
            if (Step < 0 || Step > Pages.Count - 1)
                return false;
            return Pages[Step].Save(this.Dispatcher, out errorMessage);
        }

        // IWizardController
        private void saveCallback(IAsyncResult ar) {
            // Same pattern as loadCallback, reporting under the name save.
            SaveAsyncState state = (SaveAsyncState)ar.AsyncState;
            bool result = state.dlgt.EndInvoke(ar);
            state.controller.AsyncCallback("save", result);
        }

        // IWizardController
        private delegate bool FinishAsyncDelegate();
        private class FinishAsyncState {
            public FinishAsyncDelegate dlgt;
            public AsyncController controller;
        }

        /// <summary>
        /// Finishing saves the current page; OnFinish has already checked that Step is within
        /// range.
        /// </summary>
        private bool finishAsyncDelegate() { 
            return Pages[Step].Save(this.Dispatcher, out errorMessage);
        }

        // IWizardController
        private void finishCallback(IAsyncResult ar) {
            FinishAsyncState state = (FinishAsyncState)ar.AsyncState;
            bool result = state.dlgt.EndInvoke(ar);
            state.controller.AsyncCallback("finish", result);
        }

        // IWizardController
        public void AsyncCallback(string eventName, object result)
        {
            // Single place where worker results are applied. Off the UI thread it calls itself
            // again through Dispatcher.Invoke, which waits, so all changes to Pages and Step
            // happen on the UI thread.
            if (!this.Dispatcher.CheckAccess()) {
                this.Dispatcher.Invoke((Action)(() => { AsyncCallback(eventName, result); }));
            } else {
                if (eventName == "load") {
                    bool r = (bool)result;
                    // A failed load after pages were inserted for an input type or destination
                    // puts the earlier page list back, so the inserted pages vanish.
                    if (!r && oldPages.Count > 0) {
                        Pages.Clear();
                        foreach (WizardPage page in oldPages)
                            Pages.Add(page);
                        oldPages.Clear();
                    }
                    // Then it steps back from the failing page; on step 0 it stays.
                    if (!r && Step > 0)
                        OnBack();
                    if (Step < Pages.Count)
                        Pages[Step].SetFocus();
                    if (Dialog != null)
                        Dialog.EndLoading();
                }
                if (eventName == "save") {
                    // A save counts only when it returned true and the page still reports itself
                    // valid; otherwise the loading state ends and Step stays.
                    if ((bool)result && Pages[Step].IsValid()) {
                        // The snapshot for this step is taken before Next runs and only on the
                        // first save of the step, so it shows the pages before this step inserted
                        // any. With [A, B] at step 0, history[0] is [A, B]; if A.Next inserts C,
                        // Step becomes 1 and history[1] is [A, C, B], and OnBack from step 1
                        // restores [A, B].
                        if (!_history.ContainsKey(Step))
                        {
                            var pages = new ObservableCollection<WizardPage>();
                            foreach (WizardPage page in Pages)
                                pages.Add(page);
                            _history[Step] = pages;
                        }
                        // Next lets the page decide whether to advance; false keeps the wizard on
                        // this page.
                        if (Pages[Step].Next())
                        {
                            // Incrementing Step runs the Step setter, which starts loading the new
                            // page.
                            Step++;
                            if (Step < Pages.Count)
                            {
                                var pages = new ObservableCollection<WizardPage>();
                                foreach (WizardPage page in Pages)
                                    pages.Add(page);
                                _history[Step] = pages;
                            }
                            else
                            {
                                // Saving the last page finishes the wizard: the result is
                                // committed, the flag blocks a repeat, and setting DialogResult to
                                // true closes the modal dialog.
                                onFinish();
                                onFinishing = true;
                                Dialog.DialogResult = true;
                            }
                        }
                        else if (Dialog != null) { 
                            Dialog.EndLoading();
                        }
                    } else if (Dialog != null) { 
                        Dialog.EndLoading();
                    } 
                }
                if (eventName == "finish") {
                    // Commits only when the page is valid and its save succeeded; the loading
                    // state ends either way.
                    if (Pages[Step].IsValid() && (bool)result)
                    {
                        onFinish();
                        onFinishing = true;
                        Dialog.DialogResult = true;
                    }
                    if (Dialog != null)
                        Dialog.EndLoading();
                }
                
                // Refresh runs after every event so any error text from Load or Save is shown.
                Refresh();
            }
        }

        /// <summary>
        /// Puts back the page list recorded for the previous step, dropping pages inserted from
        /// there on, then decrements Step, which reloads that page. On step 0 nothing changes,
        /// since no history key -1 is ever stored.
        /// </summary>
        public void OnBack()
        {
            if (_history.ContainsKey(Step - 1))
            {
                Pages.Clear();
                foreach (WizardPage page in _history[Step-1])
                    Pages.Add(page);
            }
            if (Step > 0)
                Step--;
        }

        /// <summary>
        /// Starts an asynchronous save of the current page when it is valid; the actual move
        /// happens in AsyncCallback. Returns false only when Step is past the last page, and true
        /// otherwise, even when the page was invalid and nothing started.
        /// </summary>
        public bool OnNext()
        {
            if (Step > Pages.Count - 1)
                return false;

            if (Pages[Step].IsValid())
            {
                Dialog.BeginLoading("Loading");
                SaveAsyncState state = new SaveAsyncState() { dlgt = saveAsyncDelegate, controller = this };
                state.dlgt.BeginInvoke(saveCallback, state);
            }
            return true;
        }

        /// <summary>
        /// Every page gets Cancel, including pages not yet visited.
        /// </summary>
        public void OnCancel()
        {
            foreach (WizardPage page in Pages)
                page.Cancel();
            Close();
        }

        public void OnFinish()
        {
            // Been here before, stepping back again calls OnFinish in the AsyncController
            if (onFinishing)
                return;

            // Past the last page there is nothing to finish.
            if (Step >= Pages.Count)
                return;

            // Finishing needs both validity and the page's own CanFinish; the save then runs on a
            // worker and finishCallback reports back.
            if (Pages[Step].IsValid() &&  Pages[Step].CanFinish()) {
                Dialog.BeginLoading("Loading");
                FinishAsyncState state = new FinishAsyncState() { dlgt = finishAsyncDelegate, controller = this };
                state.dlgt.BeginInvoke(finishCallback, state);
            }
        }

        public string ImageName { get; set; }

        /// <summary>
        /// Copies the file at PathOnDisk into the project's samples folder and returns the new
        /// path, or null when no file is set.
        /// </summary>
        public string AddSampleImage()
        {
            return AddSampleImage(Guid.NewGuid().ToString(), PathOnDisk);
        }

        public string AddSampleImage(string prefix)
        {
            return AddSampleImage(prefix, PathOnDisk);
        }

        /// <summary>
        /// Copies the file at pathOnDisk into the samples folder under the current project's path,
        /// creating that folder when needed, and returns the copy's full path. Returns null when
        /// the path is empty or the file does not exist.
        /// </summary>
        public string AddSampleImage(string prefix, string pathOnDisk)
        {
            prefix = Guid.NewGuid().ToString();
            // Copy sample file to the 'Samples' folder
            if (String.IsNullOrEmpty(pathOnDisk))
                return null;
            if (!File.Exists(pathOnDisk))
                return null;

            var extension = Path.GetExtension(pathOnDisk);
            var name = prefix + extension;
            var samplesFolder = Path.Combine(Project.Current.Path, "samples");
            if(!Directory.Exists(samplesFolder))
                Directory.CreateDirectory(samplesFolder);
            var destinationFile = Path.Combine(samplesFolder, name);
            var i = 1;

            // Sample image with that name already exists, make a new filename
            while (File.Exists(destinationFile))
            {
                // On a name clash a counter goes before the extension: for base name N and
                // extension .tif, the tries are N.tif, N1.tif, N2.tif and so on until a free name
                // is found.
                name = string.Format("{0}{1}{2}", prefix, i++, extension);
                destinationFile = Path.Combine(Project.Current.Path, "samples", name);
            }

            File.Copy(pathOnDisk, destinationFile);
            return destinationFile;
        }

        /// <summary>
        /// Ensures the named operation is present and enabled in the project's operation list,
        /// which is itself enabled first. An existing entry is only re-enabled; otherwise the
        /// plugin factory creates its settings, which join the list by setting Parent, followed by
        /// Refactor. An unknown plugin name or no project changes nothing further.
        /// </summary>
        private void AddOperation(string name)
        {
            var project = Project ?? Project.Current;
            if (project == null)
                return;

            // Enable operation stack
            project.Operations.IsEnabled = true;

            // Check if the operation is already added
            var operationSettings = project.Operations.FirstOrDefault(s => s.Name == name);
            if (operationSettings != null)
            {
                operationSettings.IsEnabled = true;
                return; //no need to add current elements again
            }
            else
            {
                var factory = PluginManager.GetFactory(name);
                if (factory == null)
                    return;
                operationSettings = factory.CreateSettings();
                operationSettings.Parent = project.Operations;
                project.Refactor();
            }
        }
        public void AddExtractBlank()
        {
            AddOperation("ExtractBlank");
        }
        public void AddExtractFingerPrint()
        {
            AddOperation("ExtractFingerprint");
        }

        /// <summary>
        /// Makes a definition separate on a zone: ensures an image-processing stack containing
        /// Binarize and an extract-data operation exist, attaches the zone to the extract settings,
        /// then sets parent's condition to a non-empty test on the zone value and, with addField,
        /// adds a field carrying that value.
        /// </summary>
        private void AddSeparationBasedOnZone(Zone zone, IndexingDefinition parent, bool addField = true)
        {
            var project = Project ?? Project.Current;
            if (project == null)
                return;

            #region Add Binarize op
            //Add binarize to the operation stack if missing.
            var elements = project.Operations.OfType<OperationStackSettings>().ToList();
            var operationStackSettings = elements.FirstOrDefault();
            if (operationStackSettings == null) {
                operationStackSettings = PluginManager.CreateSettings("ImageProcessing") as OperationStackSettings;
                if (operationStackSettings != null)
                    operationStackSettings.Parent = project.Operations;
            }
            
            // Without an image-processing stack nothing else is changed.
            if (operationStackSettings == null)
                return;

            var binarizeStackElement = operationStackSettings.Stack.Elements.FirstOrDefault(element => element.Settings.Name == "Binarize");
            if (binarizeStackElement == null)
                operationStackSettings.Stack.Add("Binarize", true);
            #endregion

            var extractDataSettings = project.Operations.OfType<ExtractSettings>().FirstOrDefault();
            if (extractDataSettings == null) {
                extractDataSettings = PluginManager.CreateSettings("ExtractData") as ExtractSettings;
                if (extractDataSettings != null)
                    extractDataSettings.Parent = project.Operations;
            }
            // The zone moves under the extract settings when it has no parent or is still
            // temporary; if extract settings could not be created it stays where it is.
            if (extractDataSettings != null && (zone.Parent == null || zone.IsTemporary))
                zone.Parent = extractDataSettings.Zones;

            // A temporary zone gets a generated name and stops being the selection's temporary
            // zone, so the name used in the expressions below is final.
            if (zone.IsTemporary)
            {
                zone.GenerateName("Zone", zone.Parent);
                zone.IsTemporary = false;
                Selection.Instance.CurrentTemporaryZone = null;
            }

            // A zone named Zone1 gives the condition !IsNullOrEmpty(Image.Zone1) and a field Zone1
            // whose formula is Image.Zone1.
            var conditionExpression = new BooleanExpression("!IsNullOrEmpty(Image." + zone.DisplayName + ")");
            FieldDescriptor fieldDescriptor = null;
            if (addField)
            {
                fieldDescriptor = new FieldDescriptor(zone.DisplayName, null);
                fieldDescriptor.DisplayName = zone.DisplayName;
                fieldDescriptor.Formula = new StringExpression("Image." + zone.DisplayName);                
            }

            if (parent != null)
            {
                // The parent's existing condition is replaced, not combined.
                parent.Condition = conditionExpression;
                if (fieldDescriptor != null)
                    fieldDescriptor.Parent = parent.Fields;
            }            
            // Refactor runs once after all additions, whether or not a parent was given.
            project.Refactor();
        }

        /// <summary>
        /// Commits the wizard's result into the current project according to Flow, after calling
        /// Validate on the pages. Flows not handled here commit nothing beyond what their pages
        /// already did, and the project is refactored at the end.
        /// </summary>
        private void onFinish()
        {
            // Auto-learning validates only pages up to and including the current one and skips
            // everything below, including the refactor; with 5 pages at Step 2, pages 0 to 2 are
            // validated.
            if (Flow == WizardFlow.autoLearning)
            {
                for (int i = 0; i < Pages.Count && i < Step + 1; i++)
                    Pages[i].Validate();
                return;
            }

            foreach (WizardPage page in Pages)
                page.Validate();

            // The image flows copy the sample into the samples folder and register it with the
            // project or with a page, batch or document definition, then reveal it in the designer
            // tree when opened from the designer.
            if (Flow == WizardFlow.addImage)
            {
                // Copy sample file to the 'Samples' folder
                var destinationFile = AddSampleImage();
                if (destinationFile != null)
                    Project.Current.Images.AddImage(destinationFile);

                if (FromDesigner)
                    DesignerHelper.ProjectTree.Tree.ExpandItem(Project.Current.Images);
            }


            if (Flow == WizardFlow.addImageToPage)
            {
                // Copy sample file to the 'Samples' folder
                var destinationFile = AddSampleImage();
                if (destinationFile != null)
                    PageDefinition.CurrentImages.AddImage(destinationFile);

                if (FromDesigner)
                {
                    DesignerHelper.ProjectTree.Tree.ExpandItem(Project.Current.Pages);
                    DesignerHelper.ProjectTree.Tree.ExpandItem(PageDefinition);
                    DesignerHelper.ProjectTree.Tree.SelectItem(PageDefinition.CurrentImages);
                }
            }

            if (Flow == WizardFlow.addImageToBatch)
            {
                // Copy sample file to the 'Samples' folder
                var destinationFile = AddSampleImage();
                if (destinationFile != null)
                    BatchDefinition.CurrentImages.AddImage(destinationFile);

                if (FromDesigner)
                {
                    DesignerHelper.ProjectTree.Tree.ExpandItem(Project.Current.Batches);
                    DesignerHelper.ProjectTree.Tree.ExpandItem(BatchDefinition);
                    DesignerHelper.ProjectTree.Tree.SelectItem(BatchDefinition.CurrentImages);
                }
            }

            if (Flow == WizardFlow.addImageToDocument)
            {
                // Copy sample file to the 'Samples' folder
                var destinationFile = AddSampleImage();
                if (destinationFile != null)
                    DocumentDefinition.CurrentImages.AddImage(destinationFile);

                if (FromDesigner)
                {
                    DesignerHelper.ProjectTree.Tree.ExpandItem(Project.Current.Documents);
                    DesignerHelper.ProjectTree.Tree.ExpandItem(DocumentDefinition);
                    DesignerHelper.ProjectTree.Tree.SelectItem(DocumentDefinition.CurrentImages);
                }
            }

            // A new page type takes the wizard's condition only when one was set, and joins its
            // target collection by setting Parent.
            if (Flow == WizardFlow.addPageType)
            {
                if (Condition != null)
                    PageDefinition.Condition = Condition;

                var parent = pageDefinitionCollection ?? Project.Current.Pages;
                PageDefinition.Parent = parent;
                if (FromDesigner)
                {
                    DesignerHelper.ProjectTree.Tree.ExpandItem(parent);
                    DesignerHelper.ProjectTree.Tree.SelectItem(PageDefinition);
                }

                // Adding a page type with fingerprinting turned on resets the project's
                // fingerprint.
                if (Project.Current != null && PageDefinition.EnableFingerPrint)
                    Project.Current.ResetFingerPrint();

                UserSettings.Current.Achieve("AchievementFirstPageType");
            }

            if (Flow == WizardFlow.addBatchType)
            {
                // Copy sample file to the 'Samples' folder
                var destinationFile = AddSampleImage(BatchDefinition.DisplayName);
                if (destinationFile != null)
                    BatchDefinition.CurrentImages.AddImage(destinationFile);


                // Naming and Condition are copied as they are, null included, before the
                // definition joins the project's batches.
                BatchDefinition.IndexingType.Naming = Naming;
                BatchDefinition.Condition = Condition;
                BatchDefinition.Parent = Project.Current.Batches;
                if (FromDesigner)
                {
                    DesignerHelper.ProjectTree.Tree.ExpandItem(Project.Current.Batches);
                    DesignerHelper.ProjectTree.Tree.SelectItem(BatchDefinition);
                }
                UserSettings.Current.Achieve("AchievementFirstBatchType");
            }

            // Zone-based separation uses the definition found by the node constructor, not
            // BatchDefinition.
            if (Flow == WizardFlow.addBatchSeparationBasedOnZone && selectedBatchDefinition != null && Zone != null)
                AddSeparationBasedOnZone(Zone, selectedBatchDefinition);


            if (Flow == WizardFlow.addDocumentType)
            {
                // Copy sample file to the 'Samples' folder
                var destinationFile = AddSampleImage(DocumentDefinition.DisplayName);
                if (destinationFile != null)
                    DocumentDefinition.CurrentImages.AddImage(destinationFile);

                DocumentDefinition.IndexingType.Naming = Naming;
                DocumentDefinition.Condition = Condition;
                DocumentDefinition.Parent = Project.Current.Documents;
                if (FromDesigner)
                {
                    DesignerHelper.ProjectTree.Tree.ExpandItem(Project.Current.Documents);
                    DesignerHelper.ProjectTree.Tree.SelectItem(DocumentDefinition);
                }
                UserSettings.Current.Achieve("AchievementFirstDocumentType");
            }

            if (Flow == WizardFlow.addDocumentSeparationBasedOnZone && selectedDocumentDefinition != null && Zone != null)
                AddSeparationBasedOnZone(Zone, selectedDocumentDefinition);

            // The output type joins the project's list; a destination chosen in the wizard is
            // attached to it.
            if (Flow == WizardFlow.addOutputType)
            {
                OutputType.Parent = Project.Current.OutputTypes;
                if (OutputType != null && OutputDestination != null)
                    OutputType.AddDestination(OutputDestination);

                if (FromDesigner)
                {
                    DesignerHelper.ProjectTree.Tree.ExpandItem(Project.Current.OutputTypes);
                    DesignerHelper.ProjectTree.Tree.SelectItem(OutputType);
                }
                UserSettings.Current.Achieve("AchievementFirstOutputType");
            }

            // Adding an DrareNo destination also refreshes the project's data sources.
            if (Flow == WizardFlow.addOutputTypeDestination)
            {
                // The destination is added only when both it and the output type are set.
                if (OutputType != null && OutputDestination != null)
                {
                    OutputType.AddDestination(OutputDestination);
                    if (OutputDestination.Name == "ConnectorDrareNo")
                        if (Project.Current != null)
                            Project.Current.UpdateDataSources(true);
                }
            }
            // An edited DrareNo data source is not re-parented; every other listed flow
            // attaches the data source to DataSourceTypes. The data context is rebuilt in both
            // cases.
            if (Flow == WizardFlow.addDataSourceList || Flow == WizardFlow.addDataSourceOdbc || Flow == WizardFlow.addDataSourceExcel
               || Flow == WizardFlow.addDataSourceFolders || Flow == WizardFlow.addDataSourceDrareNo
               || Flow == WizardFlow.editDataSourceDrareNo || Flow == WizardFlow.addDataSourceType)
            {
                if (Flow != WizardFlow.editDataSourceDrareNo)
                    DataSourceType.Parent = Project.Current.DataSourceTypes;
                Project.Current.UpdateDataContext();

                if (FromDesigner)
                {
                    DesignerHelper.ProjectTree.Tree.ExpandItem(Project.Current.DataSourceTypes);
                    DesignerHelper.ProjectTree.Tree.SelectItem(DataSourceType);
                }
                UserSettings.Current.Achieve("AchievementFirstDataSource");
            }
            if (Project.Current != null)
                Project.Current.Refactor();
        }

        private static void Close()
        {
        }

        #region DialogButtons

        /// <summary>
        /// Back is possible from every step except the first.
        /// </summary>
        public bool CanBack()
        {
            return Step > 0;
        }

        /// <summary>
        /// Auto-learning and the two naming flows allow Next on every page but the last, whatever
        /// the page's validity. Other flows need the current page valid, and on the last page the
        /// page's own CanNext decides.
        /// </summary>
        public bool CanNext()
        {
            if (Step > Pages.Count - 1)
                return false;
            if (Flow == WizardFlow.autoLearning || Flow == WizardFlow.addBatchNaming || Flow == WizardFlow.addDocumentNaming)
                return Step < Pages.Count - 1;
                
            return (Step < Pages.Count - 1) ? Pages[Step].IsValid() : Pages[Step].CanNext();
        }

        /// <summary>
        /// Finishing needs the current page's CanFinish and every page, visited or not, to be
        /// valid.
        /// </summary>
        public bool CanFinish()
        {
            if (Step > Pages.Count - 1)
                return false;
                
            if (Pages[Step].CanFinish() == false)
                return false;

            foreach (WizardPage page in Pages)
                if (page.IsValid() == false)
                    return false;
            return true;
        }

        public bool CanCancel()
        {
            return true;
        }

        #endregion

        public event PropertyChangedEventHandler PropertyChanged;
        void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }

        public Settings Settings { get; set; }
        public Zone Zone { get; set; }
        public Node Node { get; set; }
        public IHierarchicalData Data { get; set; }
        public StringExpression Naming { get; set; }
        public BooleanExpression Condition { get; set; }
        public PageDefinition PageDefinition { get; set; }
        public BatchDefinition BatchDefinition { get; set; }

        /// <summary>
        /// Falls back from the wizard's BatchDefinition to the project's first batch, then to a new
        /// uniquely named one, and makes sure the result is parented to the project's batches.
        /// Project must be set.
        /// </summary>
        public BatchDefinition GetBatchDefinition()
        {
            var definition = this.BatchDefinition;
            if (definition == null && Project.Batches.Count > 0)
                definition = Project.Batches[0];
            if (definition == null)
            {
                definition = new BatchDefinition(null, Project.Batches);
                definition.DisplayName = Project.GetUniqueBatchDefinitionName();
            }
            if (definition.Parent == null)
                definition.Parent = Project.Batches;
            return definition;
        }

        public DocumentDefinition DocumentDefinition { get; set; }

        /// <summary>
        /// Same fallback as GetBatchDefinition for documents; here the parent is set only when
        /// Project is set.
        /// </summary>
        public DocumentDefinition GetDocumentDefinition()
        {
            var definition = this.DocumentDefinition;
            if (definition == null && Project.Documents.Count > 0)
                definition = Project.Documents[0];
            if (definition == null)
            {
                definition = new DocumentDefinition(Project.Documents);
                definition.DisplayName = Project.GetUniqueDocumentDefinitionName();
            }
            if (definition.Parent == null && Project != null)
                definition.Parent = Project.Documents;
            return definition;
        }

        public InputType InputType { get; set; }
        public OutputType OutputType { get; set; }
        public DataSourceType DataSourceType { get; set; }
        public ExpressionBase ExpressionBase { get; set; }
        public FieldDescriptor FieldDescriptor { get; set; }
        public Culture Culture { get; set; }
        public WizardFlow Flow { get; set; }

        /// <summary>
        /// Matches Code without regard to case and returns the first match or null.
        /// </summary>
        public WizardControlSummaryItem FindSummaryItem(string code)
        {
            return Summary.FirstOrDefault(summaryItem => summaryItem.Code.Equals(code, StringComparison.InvariantCultureIgnoreCase));
        }

        /// <summary>
        /// Unknown codes are ignored; values are appended, so repeated calls with one value add
        /// duplicates.
        /// </summary>
        public void AddSummaryItem(string code, string value)
        {
            if (FindSummaryItem(code) != null)
                FindSummaryItem(code).Values.Add(value);
        }

        public void AddOperationTarget()
        {
            InsertPage(new AddOperationTargetPageControl(this), "WizardAddOperationTarget");
        }

        /// <summary>
        /// Condition and ExpressionBase end up holding the same new BooleanExpression built from
        /// the text.
        /// </summary>
        public void SetCondition(string condition)
        {
            ExpressionBase = Condition = new BooleanExpression(condition);
        }

        /// <summary>
        /// Each Select method inserts its selection page as the next step.
        /// </summary>
        public void SelectPageType()
        {
            InsertPage(new SelectPageControl(this), "WizardSelectPage");
        }

        public void SelectBatchType()
        {
            InsertPage(new SelectBatchControl(this), "WizardSelectBatch");
        }

        public void SelectDocumentType()
        {
            InsertPage(new SelectDocumentControl(this), "WizardSelectDocument");
        }

        /// <summary>
        /// The shared control is pointed at the current Zone and create flag before it is inserted
        /// as the next page.
        /// </summary>
        public void AddZoneProperties(bool create)
        {
            if (_zoneProperties == null)
                _zoneProperties = new ZoneProperties(Zone, create);
            else
                _zoneProperties.Set(Zone, create);
            // Show finds this page later by its control type to call EndEdit after a confirmed
            // zone dialog.
            InsertPage(_zoneProperties, "WizardAddZoneProperties");
        }

        public void AddSeparationBasedOnPageType(bool deleteSeparator)
        {
            InsertPage(new AddSeparationBasedOnPageTypeControl(this, deleteSeparator), "WizardAddSeparationBasedOnPageType");
        }

        public void AddSeparationBasedOnExtractData(bool deleteSeparator)
        {
            InsertPage(new AddSeparationBasedOnExtractDataControl(this, deleteSeparator), "WizardAddSeparationBasedOnExtractData");
        }

        public void AddIdentificationBasedOnExtractData()
        {
            InsertPage(new AddIdentificationBasedOnExtractDataControl(this), "WizardAddPageTypeCondition");
        }

        public void AddOutputTypeCondition()
        {
            InsertPage(new AddOutputTypeConditionControl(this), "WizardAddOutputTypeCondition");
        }

        /// <summary>
        /// Inserts the configuration pages for an input type. With increment, the default, they go
        /// right after the current step, the current list is kept in oldPages for restore on a
        /// failed load, and the settings get the reset option; without it they start at the current
        /// Step. Pages are chosen by plugin and display name compared without case, and several
        /// checks can each add pages in one call.
        /// </summary>
        public void AddInputTypeSettings(InputType inputType, bool increment = true)
        {
            var step = Step;
            if (increment)
            {
                oldPages.Clear();
                foreach (WizardPage page in Pages)
                    oldPages.Add(page);
                step++;

                inputType.Settings.SetOption("reset", "true");
            }

            this.InputType = inputType;
            // Inserting with step++ keeps pages in the order they are listed.
            if (inputType.Plugin.Equals("InputFile", StringComparison.InvariantCultureIgnoreCase))
                Pages.Insert(step++, new WizardPage(inputType.Settings.CreateUserInterface("InputFileWizardControl") as WizardPageControl, "WizardInputFile"));
            
            if (inputType.Plugin.StartsWith("InputScan", StringComparison.InvariantCultureIgnoreCase))
                Pages.Insert(step++, new WizardPage(inputType.Settings.CreateUserInterface("ScannerOptionsMiniControl") as WizardPageControl, "WizardInputScan"));

            if (inputType.DisplayName.Equals("Box", StringComparison.InvariantCultureIgnoreCase) || inputType.DisplayName.Equals("Box.Net", StringComparison.InvariantCultureIgnoreCase))
                Pages.Insert(step++, new WizardPage(inputType.Settings.CreateUserInterface("FolderSelection") as WizardPageControl, "WizardSelectFolder"));

            if (inputType.DisplayName.Equals("DropBox", StringComparison.InvariantCultureIgnoreCase))
                Pages.Insert(step++, new WizardPage(inputType.Settings.CreateUserInterface("FolderSelection") as WizardPageControl, "WizardSelectFolder"));

            if (inputType.DisplayName.Equals("IRISxTract", StringComparison.InvariantCultureIgnoreCase))
                Pages.Insert(step++, new WizardPage(inputType.Settings.CreateUserInterface("ConnectToIRISxTract") as WizardPageControl, "WizardSelectFolder"));

            if (inputType.DisplayName.Equals("BRAROZODocumentServer", StringComparison.InvariantCultureIgnoreCase))
                Pages.Insert(step++, new WizardPage(inputType.Settings.CreateUserInterface("ConnectToBRAROZODocumentServer") as WizardPageControl, "WizardConnectTo"));

            if (inputType.DisplayName.Equals("GoogleDocs", StringComparison.InvariantCultureIgnoreCase) || inputType.DisplayName.Equals("GoogleDrive", StringComparison.InvariantCultureIgnoreCase) || inputType.DisplayName.Equals("Google Drive", StringComparison.InvariantCultureIgnoreCase))
                Pages.Insert(step++, new WizardPage(inputType.Settings.CreateUserInterface("FolderSelection") as WizardPageControl, "WizardSelectFolder"));

            if (inputType.DisplayName.Equals("OneDrive", StringComparison.InvariantCultureIgnoreCase) || inputType.DisplayName.Equals("SkyDrive", StringComparison.InvariantCultureIgnoreCase))
                Pages.Insert(step++, new WizardPage(inputType.Settings.CreateUserInterface("FolderSelection") as WizardPageControl, "WizardSelectFolder"));

            // This display name gets four pages in order: connection, library, folder and content
            // type.
            if (inputType.DisplayName.Equals("SharePoint", StringComparison.InvariantCultureIgnoreCase))
            {
                Pages.Insert(step++, new WizardPage(inputType.Settings.CreateUserInterface("ConnectToSharePoint") as WizardPageControl, "WizardConnectToSharePoint"));
                Pages.Insert(step++, new WizardPage(inputType.Settings.CreateUserInterface("DatabaseSelection") as WizardPageControl, "WizardSelectLibrary"));
                Pages.Insert(step++, new WizardPage(inputType.Settings.CreateUserInterface("FolderSelection") as WizardPageControl, "WizardSelectFolder"));
                Pages.Insert(step++, new WizardPage(inputType.Settings.CreateUserInterface("InputObjectTypeSelection") as WizardPageControl, "WizardSelectContentType"));
            }

            Refresh();
        }

        public OutputDestination OutputDestination { get; set; }
        /// <summary>
        /// Inserts the configuration pages for a destination after the current step, or at 0 when
        /// Pages is empty. create puts the reset option on its settings; createProject snapshots
        /// the current list into oldPages and leaves out the field-mapping page. The branches
        /// compare the display name without case and at most one of them runs.
        /// </summary>
        public void AddOutputTypeDestination(OutputDestination destination, bool createProject, bool create)
        {
            if (create)
                destination.Settings.SetOption("reset", "true");

            this.OutputDestination = destination;

            // Starting at Step + 1 means a destination added mid-wizard is configured next; an
            // empty list starts at 0, as in the constructor.
            var step = (Pages.Count > 0 ? Step + 1 : 0);
            if (createProject)
            {
                oldPages.Clear();
                foreach (WizardPage page in Pages)
                    oldPages.Add(page);
            }

            var name = destination.DisplayName;
            if (name.Equals("Box", StringComparison.InvariantCultureIgnoreCase) || name.Equals("Box.Net", StringComparison.InvariantCultureIgnoreCase))
            {
                // For these destinations a connect page comes before folder selection only when
                // SystemVariables.ShowDestinationsInNavigation is set.
                if (SystemVariables.ShowDestinationsInNavigation)
                    Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("ConnectToCloud") as WizardPageControl, "WizardConnectToCloud"));
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("FolderSelection") as WizardPageControl, "WizardSelectFolder"));
            }
            else if (name.Equals("DropBox", StringComparison.InvariantCultureIgnoreCase))
            {
                if (SystemVariables.ShowDestinationsInNavigation)
                    Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("ConnectToCloud") as WizardPageControl, "WizardConnectToCloud"));
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("FolderSelection") as WizardPageControl, "WizardSelectFolder"));
            }
            else if (name.Equals("Evernote", StringComparison.InvariantCultureIgnoreCase))
            {
                if (SystemVariables.ShowDestinationsInNavigation)
                    Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("ConnectToCloud") as WizardPageControl, "WizardConnectToCloud"));
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("FolderSelection") as WizardPageControl, "WizardSelectFolder"));
            }
            else if (name.Equals("IRISxTract", StringComparison.InvariantCultureIgnoreCase))
            {
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("ConnectToIRISxTract") as WizardPageControl, "WizardSelectFolder"));
            }
            else if (name.Equals("BRAROZODocumentServer", StringComparison.InvariantCultureIgnoreCase))
            {
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("ConnectToBRAROZODocumentServer") as WizardPageControl, "WizardConnectTo"));
            }
            else if (name.Equals("GoogleDocs", StringComparison.InvariantCultureIgnoreCase) || name.Equals("GoogleDrive", StringComparison.InvariantCultureIgnoreCase) || name.Equals("Google Drive", StringComparison.InvariantCultureIgnoreCase))
            {
                if (SystemVariables.ShowDestinationsInNavigation)
                    Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("ConnectToCloud") as WizardPageControl, "WizardConnectToCloud"));
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("FolderSelection") as WizardPageControl, "WizardSelectFolder"));
            }
            else if (name.Equals("OneDrive", StringComparison.InvariantCultureIgnoreCase) || name.Equals("SkyDrive", StringComparison.InvariantCultureIgnoreCase))
            {
                if (SystemVariables.ShowDestinationsInNavigation)
                    Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("ConnectToCloud") as WizardPageControl, "WizardConnectToCloud"));
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("FolderSelection") as WizardPageControl, "WizardSelectFolder"));
            }
            else if (name.Equals("Therefore", StringComparison.InvariantCultureIgnoreCase))
            {
                // Connection and category selection come first; field mapping follows unless a
                // project is being created.
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("ConnectToTherefore") as WizardPageControl, "WizardConnectTo"));
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("ObjectTypeSelection") as WizardPageControl, "WizardSelectCategory"));
                // During project creation the field-mapping page is left out for every destination
                // that has one.
                if (!createProject)
                    Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("FieldsSelection") as WizardPageControl, "WizardFieldsMapping"));
            }
            else if (name.Equals("SharePoint", StringComparison.InvariantCultureIgnoreCase))
            {
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("ConnectToSharePoint") as WizardPageControl, "WizardConnectToSharePoint"));
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("DatabaseSelection") as WizardPageControl, "WizardSelectLibrary"));
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("FolderSelection") as WizardPageControl, "WizardSelectFolder"));
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("ObjectTypeSelection") as WizardPageControl, "WizardSelectContentType"));
                if (!createProject)
                    Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("FieldsSelection") as WizardPageControl, "WizardFieldsMapping"));
            }
            else if (name.Equals("FileNet", StringComparison.InvariantCultureIgnoreCase))
            {
                // Five pages here: connection, library, folder, object type and object class, plus
                // field mapping outside project creation; the branch two further down repeats this
                // layout with its own connect page.
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("ConnectToFileNet") as WizardPageControl, "WizardConnectToSharePoint"));
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("DatabaseSelection") as WizardPageControl, "WizardSelectLibrary"));
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("FolderSelection") as WizardPageControl, "WizardSelectFolder"));
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("ObjectTypeSelection") as WizardPageControl, "WizardSelectObjectType"));
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("ObjectClassSelection") as WizardPageControl, "WizardSelectObjectClass"));
                if (!createProject)
                    Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("FieldsSelection") as WizardPageControl, "WizardFieldsMapping"));
            }
            else if (name.Equals("TorroVan", StringComparison.InvariantCultureIgnoreCase))
            {
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("ConnectToTorroVan") as WizardPageControl, "WizardConnectToSharePoint"));
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("FolderSelection") as WizardPageControl, "WizardSelectFolder"));
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("ObjectTypeSelection") as WizardPageControl, "WizardSelectObjectType"));
                if (!createProject)
                    Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("FieldsSelection") as WizardPageControl, "WizardFieldsMapping"));
            }
            else if (name.Equals("CMIS", StringComparison.InvariantCultureIgnoreCase))
            {
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("ConnectToCMIS") as WizardPageControl, "WizardConnectToSharePoint"));
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("DatabaseSelection") as WizardPageControl, "WizardSelectLibrary"));
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("FolderSelection") as WizardPageControl, "WizardSelectFolder"));
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("ObjectTypeSelection") as WizardPageControl, "WizardSelectObjectType"));
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("ObjectClassSelection") as WizardPageControl, "WizardSelectObjectClass"));
                if (!createProject)
                    Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("FieldsSelection") as WizardPageControl, "WizardFieldsMapping"));
            }
            else if (name.Equals("M-Files", StringComparison.InvariantCultureIgnoreCase))
            {
                // No folder page in this branch: connection, vault, object type and object class.
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("ConnectToMFiles") as WizardPageControl, "WizardConnectToSharePoint"));
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("DatabaseSelection") as WizardPageControl, "WizardSelectVault"));
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("ObjectTypeSelection") as WizardPageControl, "WizardSelectObjectType"));
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("ObjectClassSelection") as WizardPageControl, "WizardSelectObjectClass"));
                if (!createProject)
                    Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("FieldsSelection") as WizardPageControl, "WizardFieldsMapping"));
            }
            else if (name.Equals("FTP", StringComparison.InvariantCultureIgnoreCase))
            {
                // The three file-transfer branches each get a connect page of their own followed
                // by folder selection.
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("ConnectToFTP") as WizardPageControl, "WizardConnectToSharePoint"));
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("FolderSelection") as WizardPageControl, "WizardSelectFolder"));
            }
            else if (name.Equals("FTPS", StringComparison.InvariantCultureIgnoreCase))
            {
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("ConnectToFTPS") as WizardPageControl, "WizardConnectToSharePoint"));
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("FolderSelection") as WizardPageControl, "WizardSelectFolder"));
            }
            else if (name.Equals("SFTP", StringComparison.InvariantCultureIgnoreCase))
            {
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("ConnectToSFTP") as WizardPageControl, "WizardConnectToSharePoint"));
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("FolderSelection") as WizardPageControl, "WizardSelectFolder"));
            }
            else if (!name.Equals("DrareNo"))
            {
                // Reached for every other destination except DrareNo, which gets no page; that
                // comparison, unlike the others, is case-sensitive. The generic Template page is
                // titled after folder, printer or e-mail when the name matches.
                var title = "WizardConnectTo";
                if (name.Equals("folder", StringComparison.InvariantCultureIgnoreCase))
                    title = "WizardSelectFolder";
                else if (name.Equals("printer", StringComparison.InvariantCultureIgnoreCase))
                    title = "WizardSelectPrinter";
                else if (name.Equals("eMail", StringComparison.InvariantCultureIgnoreCase))
                    title = "WizardSelectRecipient";
                Pages.Insert(step++, new WizardPage(destination.Settings.CreateUserInterface("Template") as WizardPageControl, title));              
            }

            Refresh();
        }

        /// <summary>
        /// Inserts three fixed pages from the data source type's settings after the current step,
        /// or at 0 when empty: connection, database selection and data source selection.
        /// </summary>
        public void AddDataSource(DataSourceType dataSourceType)
        {
            var step = (Pages.Count > 0 ? Step + 1 : 0);

            Pages.Insert(step++, new WizardPage(dataSourceType.Settings.CreateUserInterface("ConnectToMFiles") as WizardPageControl, "WizardConnectToSharePoint"));
            Pages.Insert(step++, new WizardPage(dataSourceType.Settings.CreateUserInterface("DatabaseSelection") as WizardPageControl, "WizardSelectVault"));
            Pages.Insert(step++, new WizardPage(dataSourceType.Settings.CreateUserInterface("DataSourceSelection") as WizardPageControl, "WizardAddDataSourceTypeMFiles"));

            Refresh();
        }

        /// <summary>
        /// Inserts a page for each non-null term, term1 first, right after the current step.
        /// </summary>
        public void AddExpression(ExpressionBase term1, ExpressionBase term2, string type)
        {
            int step = Step + 1;

            if (term1 != null)
                Pages.Insert(step++, new WizardPage(new AddExpressionControl(this, term1, type), "WizardCreateProject"));
            if (term2 != null)
                Pages.Insert(step++, new WizardPage(new AddExpressionControl(this, term2, type), "WizardCreateProject"));

            Refresh();
        }

        /// <summary>
        /// Prepares one fresh expression per function parameter and a page to edit it. Parameter
        /// types compare without case, and an unrecognised type name yields a null expression.
        /// </summary>
        public void AddExpression(Variable variable)
        {
            int step = Step + 1;

            for (int i = 0; i < variable.Function.Parameters.Count; i++)
            {
                ExpressionBase expr = null;
                string type = variable.Function.Parameters[i].Type;
                if (type.Equals("Boolean", StringComparison.InvariantCultureIgnoreCase))
                    expr = new BooleanExpression();
                else if (type.Equals("Integer", StringComparison.InvariantCultureIgnoreCase))
                    expr = new IntegerExpression();
                else if (type.Equals("Double", StringComparison.InvariantCultureIgnoreCase))
                    expr = new DoubleExpression();
                else if (type.Equals("String", StringComparison.InvariantCultureIgnoreCase))
                    expr = new StringExpression();

                // Expressions go to the matching index, replacing or appending: with parameters
                // (String, Integer) and one existing expression, index 0 is replaced, index 1
                // appended, and the pages land at Step + 1 and Step + 2.
                if (i < variable.Expressions.Count)
                    variable.Expressions[i] = expr;
                else
                    variable.Expressions.Add(expr);

                Pages.Insert(step++, new WizardPage(new AddExpressionControl(this, expr, type), "WizardCreateProject"));
            }

            Refresh();
        }

        /// <summary>
        /// Handles a click on a step in the page list when AllowGoto is on. A forward jump needs
        /// every page from the current one up to, not including, the target to be valid; a backward
        /// or same-step jump has nothing to check and always goes ahead.
        /// </summary>
        private void btnStep_MouseDown(object sender, MouseButtonEventArgs e)
        {
            if (!AllowGoto)
                return;
            
            // The click lands on an element inside the list item, so the item is found by
            // searching its ancestors, and its DataContext gives the WizardPage.
            var listViewItem = Helper.FindAncestor<ListViewItem>(sender);
            if (listViewItem == null)
                return;
                
            var page = Pages.IndexOf(listViewItem.DataContext as WizardPage);
            if (page > -1) {
                // At step 3, clicking step 1 runs no checks and sets Step to 1; at step 1,
                // clicking step 4 checks pages 1 to 3 first.
                for(var i = Step; i < page; i++)
                    if (!Pages[i].IsValid()) 
                        return;
                Step = page;
            }
        }
    }
}
