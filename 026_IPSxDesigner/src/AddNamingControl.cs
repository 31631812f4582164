/*
 * Builds a naming expression from a base name, an optional variable, the file or folder name, date
 * and time formats and a counter, joined by a chosen delimiter. The wizard flow, fixed at
 * construction, decides which pick lists are filled, which controls show and which counter term is
 * used. Load restores earlier choices once from the wizard's Options, under a "BatchNaming" or
 * "DocumentNaming" prefix. Changes raise Expression notifications so the preview follows edits.
 * Next and Validate write the choices back, and Validate also stores the built expression on the
 * wizard.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using IPSxControls;
using IPSxCore;
using IPSxCore.Expression;
using IPSxServiceApi;

namespace IPSxDesigner
{
    public partial class AddNamingControl
    {
        #region Fields

        /// <summary>
        /// Backing field of BaseName, whose setter raises the Expression notification.
        /// </summary>
        private string _baseName;
        private readonly WizardControl _wizard = null;
        /// <summary>
        /// Fixed at construction; it decides the offered variables, visible controls, options key
        /// prefix and the counter term in Expression.
        /// </summary>
        private readonly WizardFlow _flow;
        /// <summary>
        /// Makes OnLoad run only once; Validate checks it to force a load before building the
        /// expression.
        /// </summary>
        private bool _loaded = false;

        #endregion

        #region Public Properties

        /// <summary>
        /// Parts are added in a fixed order: base name, variable, folder, file name, date, time,
        /// counter. For example, take base name Invoice, delimiter "_" and AddCounter true in an
        /// addBatchNaming flow whose batch definition has another name. The result is the text
        /// "Invoice" + "_" + Batch.Counter, quotes included.
        /// </summary>
        public string Expression
        {
            get
            {
                string value = "";
                string delimiter = "";

                // The none entry has an empty code, so it leaves delimiter empty and the parts are
                // joined without a literal between them.
                if (Delimiter != null && !string.IsNullOrEmpty(Delimiter.Code))
                    delimiter = Delimiter.Code;

                if (!string.IsNullOrEmpty(BaseName))
                {
                    // The base name becomes a quoted string literal; value is still empty here, so
                    // this starts the expression.
                    value = "\"" + BaseName + "\"" + value;

                    // Unless the assembly name equals the string tested here, a base name equal to
                    // the current batch or document definition's display name is replaced by
                    // Batch.Type or Document.Type. The name then follows the type instead of a
                    // fixed literal.
                    if (SystemVariables.AssemblyName != "IPSxForJalnevo")
                    {
                        if (BatchNaming)
                        {
                            BatchDefinition batchDefinition = _wizard.GetBatchDefinition();
                            if (batchDefinition != null && batchDefinition.DisplayName.Equals(BaseName))
                                value = "Batch.Type";
                        }

                        if (DocumentNaming)
                        {
                            DocumentDefinition documentDefinition = _wizard.GetDocumentDefinition();
                            if (documentDefinition != null && documentDefinition.DisplayName.Equals(BaseName))
                                value = "Document.Type";
                        }
                    }
                }

                // The check tests Code but appends Name; for variable items both return the
                // ShortName, and the none entry's empty code skips this block.
                if (Variable != null && !string.IsNullOrEmpty(Variable.Code))
                {
                    Concat(ref value, delimiter);
                    value += Variable.Name;
                }

                if (AddFolderName)
                {
                    Concat(ref value, delimiter);
                    value += "Input.Folder";
                }

                if (AddFileName)
                {
                    Concat(ref value, delimiter);
                    value += "Input.FileName";
                }

                // The date and time codes become the quoted format argument of String(Now, ...),
                // e.g. yyyyMMdd gives String(Now, "yyyyMMdd").
                if (DateFormat != null && !string.IsNullOrEmpty(DateFormat.Code))
                {
                    Concat(ref value, delimiter);
                    value += "String(Now, \"" + DateFormat.Code + "\")";
                }

                if (TimeFormat != null && !string.IsNullOrEmpty(TimeFormat.Code))
                {
                    Concat(ref value, delimiter);
                    value += "String(Now, \"" + TimeFormat.Code + "\")";
                }

                // Output type naming uses the document index, batch and document flows use their
                // own counters, and any other flow falls back to String(Count).
                if (AddCounter)
                {
                    Concat(ref value, delimiter);

                    if (_flow == WizardFlow.addOutputTypeNaming)
                        value += "String(Document.Index)";
                    else if (_flow == WizardFlow.addBatchType || _flow == WizardFlow.addBatchNaming || _flow == WizardFlow.addBatchNamingOnCreate)
                        value += "Batch.Counter";
                    else if (_flow == WizardFlow.addDocumentType || _flow == WizardFlow.addDocumentNaming || _flow == WizardFlow.addDocumentNamingOnCreate)
                        value += "Document.Counter";
                    else
                        value += "String(Count)";
                }

                return value;
            }
        }

        /// <summary>
        /// Appends " + " and, when a delimiter is set, a quoted delimiter literal followed by
        /// another " + ". Nothing is added while value is empty, so the expression never starts
        /// with an operator. With value "A" (quotes included) and delimiter "_", the result is "A"
        /// + "_" + .
        /// </summary>
        private void Concat(ref string value, string delimiter)
        {
            if (string.IsNullOrEmpty(value))
                return;

            value = value + " + ";

            if (!string.IsNullOrEmpty(delimiter))
                value = value + "\"" + delimiter + "\" + ";
        }

        /// <summary>
        /// The setter raises Expression so the preview updates whenever code assigns the name;
        /// OnLoad raises BaseName itself.
        /// </summary>
        public string BaseName
        {
            get
            {
                return _baseName;
            }
            set
            {
                _baseName = value;
                OnPropertyChanged("Expression");
            }
        }

        public bool AddFileName
        {
            get;
            set;
        }

        public bool AddFolderName
        {
            get;
            set;
        }

        /// <summary>
        /// The counter is on by default, and LoadOptions also falls back to true when no value is
        /// stored.
        /// </summary>
        private bool _addCounter = true;
        public bool AddCounter
        {
            get
            {
                return _addCounter;
            }
            set
            {
                _addCounter = value;
                OnPropertyChanged("Expression");
            }
        }

        /// <summary>
        /// Expression treats a null delimiter and the empty-code none entry alike, as no delimiter.
        /// </summary>
        public WizardControlNamingItem Delimiter
        {
            get;
            set;
        }

        public ObservableCollection<WizardControlNamingItem> Delimiters
        {
            get;
            private set;
        }

        public WizardControlNamingItem Variable
        {
            get;
            set;
        }

        public ObservableCollection<WizardControlNamingItem> Variables
        {
            get;
            private set;
        }

        public WizardControlNamingItem DateFormat
        {
            get;
            set;
        }

        public ObservableCollection<WizardControlNamingItem> DateFormats
        {
            get;
            private set;
        }

        public WizardControlNamingItem TimeFormat
        {
            get;
            set;
        }

        public ObservableCollection<WizardControlNamingItem> TimeFormats
        {
            get;
            private set;
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Every pick list built here starts with a none entry whose empty code Expression ignores.
        /// </summary>
        public AddNamingControl(WizardControl wizard, WizardFlow flow)
        {
            _wizard = wizard;
            _flow = flow;

            Variable = null;
            TimeFormat = null;
            DateFormat = null;
            Delimiter = null;

            Variables = new ObservableCollection<WizardControlNamingItem>();
            // Called here so Expression has a base name before loading; OnLoad calls it again, and
            // stored options may then override it.
            SetBaseName();

            List<Variable> variables = new List<Variable>();
            if (Project.Current != null)
            {
                // Batch and document type or naming flows list the variables from the project's
                // operations, and other flows use the full variable list. Without a current
                // project the list stays empty.
                if (_flow == WizardFlow.addBatchType || _flow == WizardFlow.addBatchNaming || _flow == WizardFlow.addDocumentType || _flow == WizardFlow.addDocumentNaming)
                    variables = Project.Current.GetVariablesFromOperations();
                else
                    variables = Project.Current.GetVariables();
            }

            Variables.Add(new WizardControlNamingItem("", "<" + WPFLocalizeExtension.Engine.Babl.GetString("NoneMasc") + ">"));

            // On-create flows offer only these two variables, each added only if the project
            // defines it.
            if (_flow == WizardFlow.addBatchNamingOnCreate || _flow == WizardFlow.addDocumentNamingOnCreate)
            {
                AddVariable("Image.Zone");
                AddVariable("Input.Folder");
            }
            else
            {
                foreach (Variable variable in variables)
                {
                    // Output type naming keeps only variables in the Fields category, leaving out
                    // Field, Fields.Values and Fields.Headers.
                    if (_flow == WizardFlow.addOutputTypeNaming)
                    {
                        if (variable.Category == null || !variable.Category.Equals("Fields"))
                            continue;

                        if (variable.FullName.Equals("Field") || variable.FullName.Equals("Fields.Values") || variable.FullName.Equals("Fields.Headers"))
                            continue;
                    }
                    Variables.Add(new WizardControlNamingItem(variable));
                }
            }

            Delimiters = new ObservableCollection<WizardControlNamingItem>() 
            { 
                new WizardControlNamingItem("", "<" + WPFLocalizeExtension.Engine.Babl.GetString("NoneMasc") + ">"),
                new WizardControlNamingItem(" ", "<" + WPFLocalizeExtension.Engine.Babl.GetString("Space") + ">"),
                new WizardControlNamingItem("_", "_"),
                new WizardControlNamingItem("#", "#"),
                new WizardControlNamingItem(".", "."),
            };

            DateFormats = new ObservableCollection<WizardControlNamingItem>()
            {
                new WizardControlNamingItem("", "<" + WPFLocalizeExtension.Engine.Babl.GetString("NoneMasc") + ">"),
                new WizardControlNamingItem("yyyyMMdd", WPFLocalizeExtension.Engine.Babl.GetString("TimeFormatYYYYMMDDSimple")),
                new WizardControlNamingItem("ddMMyyyy", WPFLocalizeExtension.Engine.Babl.GetString("TimeFormatDDMMYYYYSimple")),
                new WizardControlNamingItem("MMddyyyy", WPFLocalizeExtension.Engine.Babl.GetString("TimeFormatMMDDYYYYSimple")),
                new WizardControlNamingItem("yyyy MM dd", WPFLocalizeExtension.Engine.Babl.GetString("TimeFormatYYYYMMDDSpace")),
                new WizardControlNamingItem("dd MM yyyy", WPFLocalizeExtension.Engine.Babl.GetString("TimeFormatDDMMYYYYSpace")),
                new WizardControlNamingItem("MM dd yyyy", WPFLocalizeExtension.Engine.Babl.GetString("TimeFormatMMDDYYYYSpace")),
                new WizardControlNamingItem("yyyy-MM-dd", WPFLocalizeExtension.Engine.Babl.GetString("TimeFormatYYYYMMDD")),
                new WizardControlNamingItem("dd-MM-yyyy", WPFLocalizeExtension.Engine.Babl.GetString("TimeFormatDDMMYYYY")),
                new WizardControlNamingItem("MM-dd-yyyy", WPFLocalizeExtension.Engine.Babl.GetString("TimeFormatMMDDYYYY")),
                new WizardControlNamingItem("dd MMMM yy", WPFLocalizeExtension.Engine.Babl.GetString("TimeFormatDDMonthYYSpace")),
                new WizardControlNamingItem("MMMM dd yy", WPFLocalizeExtension.Engine.Babl.GetString("TimeFormatMonthDDYYSpace")),
            };

            TimeFormats = new ObservableCollection<WizardControlNamingItem>()
            {
                new WizardControlNamingItem("", "<" + WPFLocalizeExtension.Engine.Babl.GetString("NoneMasc") + ">"),
                new WizardControlNamingItem("HHmm", WPFLocalizeExtension.Engine.Babl.GetString("TimeFormatHHMM")),
                new WizardControlNamingItem("HHmmss", WPFLocalizeExtension.Engine.Babl.GetString("TimeFormatHHMMSS")),
                new WizardControlNamingItem("HHmmssfff", WPFLocalizeExtension.Engine.Babl.GetString("TimeFormatHHMMSSmmm")),
                new WizardControlNamingItem("HH mm", WPFLocalizeExtension.Engine.Babl.GetString("TimeFormatHHMMSpace")),
                new WizardControlNamingItem("HH mm ss", WPFLocalizeExtension.Engine.Babl.GetString("TimeFormatHHMMSSSpace")),
                new WizardControlNamingItem("HH mm ss fff", WPFLocalizeExtension.Engine.Babl.GetString("TimeFormatHHMMSSmmmSpace")),
                new WizardControlNamingItem("HH-mm", WPFLocalizeExtension.Engine.Babl.GetString("TimeFormatHHMMDash")),
                new WizardControlNamingItem("HH-mm-ss", WPFLocalizeExtension.Engine.Babl.GetString("TimeFormatHHMMSSDash")),
                new WizardControlNamingItem("HH-mm-ss-fff", WPFLocalizeExtension.Engine.Babl.GetString("TimeFormatHHMMSSmmmDash")),
            };

            // The collections are built before InitializeComponent so the bindings find them. The
            // selections below need the controls, which exist only after InitializeComponent.
            this.DataContext = this;
            InitializeComponent();

            ctlVariables.SelectedIndex = 0;
            ctlDateFormats.SelectedIndex = 0;
            ctlTimeFormats.SelectedIndex = 0;
            // Index 1 is the space entry, so by default the parts are separated by a literal
            // space.
            ctlDelimiters.SelectedIndex = 1;

            // Visibility of the optional checkboxes is recomputed each time the page's visibility
            // changes, so it follows the wizard's options at that moment.
            this.IsVisibleChanged += AddNamingControl_IsVisibleChanged;
        }

        private void AddNamingControl_IsVisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            UpdateControls();
        }

        #endregion

        #region Private properties

        /// <summary>
        /// Prefix for this page's keys in the wizard options, such as BatchNamingPrefix. It is
        /// empty for output type naming, and then LoadOptions and SaveOptions return without doing
        /// anything.
        /// </summary>
        private string Key
        {
            get
            {
                if (BatchNaming)
                    return "BatchNaming";
                else if (DocumentNaming)
                    return "DocumentNaming";

                return "";
            }
        }

        private bool BatchNaming
        {
            get
            {
                return (_flow == WizardFlow.addBatchType || _flow == WizardFlow.addBatchNaming || _flow == WizardFlow.addBatchNamingOnCreate);
            }
        }

        private bool DocumentNaming
        {
            get
            {
                return (_flow == WizardFlow.addDocumentType || _flow == WizardFlow.addDocumentNaming || _flow == WizardFlow.addDocumentNamingOnCreate);
            }
        }

        #endregion

        #region Private methods

        /// <summary>
        /// Names the project does not define are skipped without an entry.
        /// </summary>
        private void AddVariable(string name)
        {
            Variable variable = Project.Current.FindVariable(name);
            if (variable != null)
                this.Variables.Add(new WizardControlNamingItem(variable));
        }

        #endregion

        #region UI events

        /// <summary>
        /// Rejects typed text that contains a dot or any character invalid in file names; setting
        /// Handled keeps that text out of the box.
        /// </summary>
        private void OnPreviewTextInput(object sender, TextCompositionEventArgs e)
        {
            if (e.Text.Contains('.'))
            {
                e.Handled = true;
                return;
            }

            foreach (char invalid in System.IO.Path.GetInvalidFileNameChars())
            {
                if (e.Text.Contains(invalid))
                {
                    e.Handled = true;
                    break;
                }
            }
        }

        /// <summary>
        /// Each selection handler only re-raises Expression, so the preview is rebuilt from the
        /// current property values.
        /// </summary>
        private void ctlVariables_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            OnPropertyChanged("Expression");
        }

        private void ctlDateFormats_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            OnPropertyChanged("Expression");
        }

        private void ctlTimeFormats_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            OnPropertyChanged("Expression");
        }

        private void ctlDelimiters_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            OnPropertyChanged("Expression");
        }

        #endregion

        #region Private methods

        /// <summary>
        /// For the assembly name tested here, during project creation, the given label is used.
        /// Otherwise the element's display name is used, or an empty string when the element is
        /// null.
        /// </summary>
        private void SetBaseName(IHierarchicalData element, string value)
        {
            if (SystemVariables.AssemblyName == "IPSxForJalnevo" && _wizard.Flow == WizardFlow.createProject)
                BaseName = value;
            else
                BaseName = element != null ? element.DisplayName : "";
        }

        /// <summary>
        /// The batch, document and output type flows do not overlap, so at most one branch assigns
        /// the name.
        /// </summary>
        private void SetBaseName()
        {
            if (BatchNaming)
                SetBaseName(_wizard.BatchDefinition, WPFLocalizeExtension.Engine.Babl.GetString("Batch"));

            if (DocumentNaming)
                SetBaseName(_wizard.DocumentDefinition, WPFLocalizeExtension.Engine.Babl.GetString("Document"));

            if (_flow == WizardFlow.addOutputTypeNaming)
                BaseName = _wizard.OutputType != null ? _wizard.OutputType.DisplayName : "";
        }

        /// <summary>
        /// Resets the base name, restores the stored options and sets visibility. It then raises
        /// both notifications, because LoadOptions changes checkboxes and properties directly.
        /// </summary>
        private void OnLoad()
        {
            if (_loaded)
                return;

            SetBaseName();

            LoadOptions();
            UpdateControls();

            OnPropertyChanged("BaseName");
            OnPropertyChanged("Expression");

            _loaded = true;
        }

        /// <summary>
        /// The separation option is read only in on-create flows. For the others the key stays
        /// empty, showAfterCreate is false and the zone checkbox stays collapsed.
        /// </summary>
        private void UpdateControls()
        {
            string key = "";
            if (_flow == WizardFlow.addBatchNamingOnCreate)
                key = "BatchSeparation";
            else if (_flow == WizardFlow.addDocumentNamingOnCreate)
                key = "DocumentSeparation";

            string separationMethod = _wizard != null && _wizard.Options != null && _wizard.Options.ContainsKey(key) ? _wizard.Options[key] : "";

            bool showAfterCreate = !string.IsNullOrEmpty(key) && (BatchNaming || DocumentNaming);
            // The file and folder name checkboxes appear only when the project scans from files
            // and the flow is batch or document naming.
            bool canAddFileFolderName = Project.Current.ScanFromFiles;

            ctlAddFileName.Visibility = Helper.GetVisibility(canAddFileFolderName && (BatchNaming || DocumentNaming), Visibility.Collapsed);
            ctlAddFolderName.Visibility = Helper.GetVisibility(canAddFileFolderName && (BatchNaming || DocumentNaming), Visibility.Collapsed);
            // The zone checkbox appears only when the on-create flow's separation option equals
            // Barcode.
            ctlAddZone.Visibility = Helper.GetVisibility(showAfterCreate && separationMethod == "Barcode", Visibility.Collapsed);

            // The variable list is shown only in the standalone batch and document naming flows.
            Helper.SetVisibility(_flow == WizardFlow.addBatchNaming || _flow == WizardFlow.addDocumentNaming, lblVariables, ctlVariables);
        }

        /// <summary>
        /// Stored values override the defaults. A stored code that matches no entry leaves that
        /// list's current selection unchanged.
        /// </summary>
        private void LoadOptions()
        {
            if (_wizard == null)
                return;

            string key = Key;
            if (string.IsNullOrEmpty(key))
                return;

            // Only a non-null stored prefix replaces the base name set by SetBaseName.
            string value = _wizard.GetOption(key + "Prefix");
            if (value != null)
                BaseName = value;

            ctlAddFileName.IsChecked = _wizard.GetOptionAsBool(key + "AddFileName", false);
            ctlAddFolderName.IsChecked = _wizard.GetOptionAsBool(key + "AddFolderName", false);
            ctlAddZone.IsChecked = _wizard.GetOptionAsBool(key + "AddZone", false);

            value = _wizard.GetOption(key + "Variable");
            foreach (WizardControlNamingItem item in Variables)
            {
                if (item.Code.Equals(value))
                {
                    // Both the ComboBox and the property are set, because Expression reads the
                    // property.
                    ctlVariables.SelectedItem = Variable = item;
                    break;
                }
            }

            value = _wizard.GetOption(key + "Date");
            foreach (WizardControlNamingItem item in DateFormats)
            {
                if (item.Code.Equals(value))
                {
                    ctlDateFormats.SelectedItem = DateFormat = item;
                    break;
                }
            }

            value = _wizard.GetOption(key + "Time");
            foreach (WizardControlNamingItem item in TimeFormats)
            {
                if (item.Code.Equals(value))
                {
                    ctlTimeFormats.SelectedItem = TimeFormat = item;
                    break;
                }
            }

            AddCounter = _wizard.GetOptionAsBool(key + "AddCounter", true);
        }

        /// <summary>
        /// Writes the current choices under the same prefix, with Booleans stored as "True" or
        /// "False" text. Empty variable, date or time codes are not written, so an earlier stored
        /// value stays in place.
        /// </summary>
        private void SaveOptions()
        {
            if (_wizard == null || _wizard.Options == null)
                return;

            string key = Key;
            if (string.IsNullOrEmpty(key))
                return;

            _wizard.Options[key + "Prefix"] = BaseName;
            // IsChecked is a nullable bool; comparing it with true turns the indeterminate state
            // into false.
            _wizard.Options[key + "AddFileName"] = (ctlAddFileName.IsChecked == true).ToString();
            _wizard.Options[key + "AddFolderName"] = (ctlAddFolderName.IsChecked == true).ToString();
            _wizard.Options[key + "AddZone"] = (ctlAddZone.IsChecked == true).ToString();

            if (Variable != null && !string.IsNullOrEmpty(Variable.Code))
                _wizard.Options[key + "Variables"] = Variable.Code;

            if (DateFormat != null && !string.IsNullOrEmpty(DateFormat.Code))
                _wizard.Options[key + "Date"] = DateFormat.Code;

            if (TimeFormat != null && !string.IsNullOrEmpty(TimeFormat.Code))
                _wizard.Options[key + "Time"] = TimeFormat.Code;

            _wizard.Options[key + "AddCounter"] = AddCounter.ToString();
        }

        #endregion

        #region Implements WizardControl base

        /// <summary>
        /// OnLoad touches UI controls, so a call from another thread is run synchronously through
        /// the control's dispatcher.
        /// </summary>
        public override bool Load()
        {
            if (!this.Dispatcher.CheckAccess())
            {
                Dispatcher.Invoke(new Action(OnLoad));
                return true;
            }

            OnLoad();
            return true;
        }

        /// <summary>
        /// Returns false for the three standalone naming flows and true for every other flow.
        /// </summary>
        public override bool CanNext()
        {
            return _flow != WizardFlow.addBatchNaming && _flow != WizardFlow.addDocumentNaming && _flow != WizardFlow.addOutputTypeNaming;
        }

        public override bool Next()
        {
            SaveOptions();
            return true;
        }

        public override bool Validate()
        {
            // The wizard's own project is preferred over Project.Current; with neither, validation
            // fails.
            Project project = _wizard.Project ?? Project.Current;
            if (project == null)
                return false;

            if (_wizard == null)
                return false;

            // Loading first restores the stored options, so Expression is not built from
            // constructor defaults when the page was never loaded.
            if (!_loaded)
                Load();

            SaveOptions();

            _wizard.Naming = new StringExpression(Expression);
            // Naming and ExpressionBase get two separate StringExpression objects built from the
            // same text.
            _wizard.ExpressionBase = new StringExpression(Expression);

            // In on-create flows the same Naming object is also set on the definition's indexing
            // type, when both exist.
            if (_flow == WizardFlow.addBatchNamingOnCreate)
            {
                BatchDefinition batchDefinition = _wizard.GetBatchDefinition();
                if (batchDefinition != null && batchDefinition.IndexingType != null)
                    batchDefinition.IndexingType.Naming = _wizard.Naming;
            }

            if (_flow == WizardFlow.addDocumentNamingOnCreate)
            {
                DocumentDefinition documentDefinition = _wizard.GetDocumentDefinition();
                if (documentDefinition != null && documentDefinition.IndexingType != null)
                    documentDefinition.IndexingType.Naming = _wizard.Naming;
            }

            return true;
        }

        #endregion
    }

    #region Public classes

    /// <summary>
    /// List entry for the naming pick lists: either a fixed code with a display label, or a project
    /// variable whose ShortName serves as both code and label.
    /// </summary>
    public class WizardControlNamingItem
    {
        private readonly Variable _variable;

        private readonly string _code;
        private readonly string _name;

        public string Code
        {
            get
            {
                return _variable != null ? _variable.ShortName : _code;
            }
        }

        public string Name
        {
            get
            {
                return _variable != null ? _variable.ShortName : _name;
            }
        }

        public System.Windows.Media.ImageSource Icon
        {
            get
            {
                // The icon is found as an application resource keyed by the variable's Icon value;
                // fixed entries and unknown keys give null.
                return _variable != null ? Application.Current.TryFindResource(_variable.Icon) as System.Windows.Media.ImageSource : null;
            }
        }

        public WizardControlNamingItem(string code, string name)
        {
            _code = code;
            _name = name;
        }

        public WizardControlNamingItem(Variable variable)
        {
            _variable = variable;
        }
    }

    #endregion
}
