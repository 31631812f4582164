/*
 * Runs the wizard's first page for creating a project: it names the project, picks culture, input
 * source and, in the Jalnevo build, an application whose configuration seeds the batch, document
 * and page fields. The constructor preselects combo entries, records the wizard's summary slots
 * and finds the project's managed id. Name edits flow through UpdateControls into CheckName, and
 * the cached result is what IsValid reports. Next fills the summary and may add input settings to
 * the wizard; Validate then writes culture, fields and input type back into the project.
 * InvoiceCountries builds the country list from the template's file name.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Xml;
using IPSxCore;
using IPSxServiceApi;
using IPSxPlugin;
using Microsoft.CSharp.RuntimeBinder;
using IPSxControls;
using WPFLocalizeExtension.Engine;
using System.Collections.ObjectModel;
using System.Globalization;

namespace IPSxDesigner
{
    public partial class CreateProjectControl : WizardPageControl
    {
        /// <summary>
        /// Owns the project being built; Project and most writes go through it.
        /// </summary>
        private readonly WizardControl _wizard;
        /// <summary>
        /// Result of the last name check; stays false if the constructor returns before its final
        /// UpdateControls call.
        /// </summary>
        private bool _isValid;

        /// <summary>
        /// Id of the existing managed project with the same name, or empty; CheckName skips this id
        /// so the project does not clash with itself.
        /// </summary>
        private readonly string _guid;

        // Caching Cultures, as invoking CultureInfo.GetCultures is very expensive, and was called frequently from the Culture property
        private Culture[] _cultures;       
        private ObservableCollection<InvoiceCountry> _countries;
        /// <summary>
        /// True when an invoice project's input settings were copied into the list, so later steps
        /// must not overwrite its FilePath option.
        /// </summary>
        private readonly bool _asInput;
        /// <summary>
        /// Name seen by the last UpdateControls call, used to skip revalidating an unchanged name.
        /// </summary>
        private string _displayName;
        /// <summary>
        /// First name seen; Validate compares against it to decide whether to send a rename event.
        /// </summary>
        private string _initialName;
        /// <summary>
        /// Lazily fetched project list for duplicate checks; fetched again while the service keeps
        /// returning null.
        /// </summary>
        private List<ManagedProjectTO> _projects;

        public Project Project
        {
            get { return _wizard.Project; }
        }

        public string DisplayName
        {
            get { return Project.DisplayName; }

            // Each assignment revalidates the name immediately.
            set
            {
                Project.DisplayName = value;

                UpdateControls();
            }
        }

        public Culture Culture { get; set; }

        public IEnumerable<Culture> Cultures
        {
            get
            {
                // Keeps specific, non-neutral installed cultures, sorted by English name.
                return _cultures ??
                                (_cultures =
                                    CultureInfo.GetCultures(CultureTypes.SpecificCultures | CultureTypes.InstalledWin32Cultures)
                                               .Where(ci =>!ci.IsNeutralCulture)
                                               .OrderBy(c => c.EnglishName)
                                               .Select(ci => new Culture(ci.Name, ci))
                                               .ToArray() );
            }
        }

        public string ErrorMessage { get; set; }

        /// <summary>
        /// True for any non-empty message, so an empty string counts as no error.
        /// </summary>
        public bool OnError
        {
            get { return !string.IsNullOrEmpty(ErrorMessage); }
        }

        public ObservableCollection<InputType> InputTypes
        {
            get { return InputType.AllInputTypes; }
        }

        public ObservableCollection<KeyValuePair<int, string>> JalnevoApplications
        {
            get
            {
                return DCoreAPI.AllApplications;
            }
        }        

        /// <summary>
        /// Built once, from the file name of the project path; later reads return the same
        /// collection.
        /// </summary>
        public ObservableCollection<InvoiceCountry> Countries
        {
            get
            {
                if (_countries != null)
                    return _countries;

                string templateName = Path.GetFileName(Project.Path);

                _countries = new InvoiceCountries().GenerateCountryList(templateName);

                return _countries;
            }
        }        

        public CreateProjectControl(WizardControl wizard)
        {
            ErrorMessage = null;
            Culture = null;
            _wizard = wizard;
            // The page itself becomes the binding source before the markup components are created.
            DataContext = this;

            InitializeComponent();           

            // Jalnevo controls are only set up when running as Jalnevo
            if (SystemVariables.AssemblyName == "IPSxForJalnevo")
            {
                // Plugin settings come from the first destination of the first output type, or
                // null when either list is missing or empty.
                var settings = Project?.OutputTypes != null && Project.OutputTypes.Count > 0 && Project.OutputTypes[0].Destinations != null && Project.OutputTypes[0].Destinations.Count > 0
                    ? Project.OutputTypes[0].Destinations[0].Settings
                    : null;
                System.Windows.Controls.Control ctl = null;
                // The browse control exists only when a factory with this name is registered and
                // it returns a control.
                PluginFactory factory = PluginManager.GetFactory("ConnectorDrareNo");
                if(factory != null)
                    ctl = factory.CreateUserInterface(settings, "BrowseControl");

                if(ctl != null)
                    ctlJalneVo.Children.Add(ctl);

                // The four Jalnevo controls are shown only when the connector plugin actually
                // returned a control, so a missing factory leaves the rows collapsed.
                lblJalnevo.Visibility = lblJalneVoApplications.Visibility = ctlJalneVoApplications.Visibility = ctlJalneVo.Visibility = Helper.GetVisibility(ctl != null, Visibility.Collapsed);
            }
            // The user's default culture name drives the preselection of country and culture
            // below.
            var culture = Culture.GetUserDefaultCulture();

            var cultureName = culture.Name;

            _asInput = false;

            // For an invoice project, finds the list entry whose settings factory name matches the
            // project's input type and gives it a clone of those settings.
            if (wizard.Project != null && wizard.Project.Invoice)
            {
                if (cbxInputs.ItemsSource != null && wizard.Project.InputType != null)
                {
                    IPSxCore.Settings factory = wizard.Project.InputType.Settings;

                    foreach (InputType inputType in cbxInputs.ItemsSource)
                    {
                        if (inputType.Settings != null && inputType.Settings.Factory.Name == factory.Factory.Name)
                        {
                            inputType.Settings = (IPSxCore.Settings)factory.Clone();
                            _asInput = true;

                            break;
                        }
                    }
                }
            }

            // Otherwise every file-based input entry points its FilePath option at the system
            // input directory; entries without InputFileSettings are skipped.
            if (!_asInput)
            {
                if (cbxInputs.ItemsSource != null)
                    foreach (InputType inputType in cbxInputs.ItemsSource)
                    {
                        if (!(inputType.Settings is InputFileSettings settings))
                            continue;

                        settings.SetOption("FilePath", "System.InputDirectory");
                    }
            }

            // First entries are the fallback; the loops below replace them only when a match is
            // found.
            cbxInputs.SelectedIndex = 0;
            cbxCountries.SelectedIndex = 0;

            foreach (InvoiceCountry country in (IEnumerable)cbxCountries.Items)
            {
                if (country.Culture == cultureName)
                {
                    cbxCountries.SelectedItem = country;

                    break;
                }
            }

            foreach (Culture dynamicCulture in (IEnumerable)cbxCulture.Items)
            {
                if (dynamicCulture.Code == cultureName)
                {
                    cbxCulture.SelectedItem = dynamicCulture;

                    break;
                }
            }

            // Saved by Validate, so the source chosen last time is reselected; matching ignores
            // case.
            string preferredInputSource = UserSettings.Current.PreferredInputSource;

            if (!string.IsNullOrEmpty(preferredInputSource))
            {
                foreach (InputType inputType in InputTypes)
                {
                    if (inputType.Name.Equals(preferredInputSource, StringComparison.InvariantCultureIgnoreCase))
                    {
                        cbxInputs.SelectedItem = inputType;

                        break;
                    }
                }
            }

            // Without a project none of the summary, id or parameter setup runs, _guid stays null
            // and the name is never checked.
            if (wizard.Project == null)
                return;

            // The wizard's working definitions default to the project's first batch and first
            // document.
            if (wizard.Project.Batches.Count > 0)
                wizard.BatchDefinition = wizard.Project.Batches[0];

            if (wizard.Project.Documents.Count > 0)
                wizard.DocumentDefinition = wizard.Project.Documents[0];

            // Summary slots are keyed by these strings; Next fills the name, description and input
            // slots by the same keys.
            wizard.Summary.Add(new WizardControlSummaryItem("name", "Name"));
            wizard.Summary.Add(new WizardControlSummaryItem("description", Babl.GetString("DescriptionSimple")));
            wizard.Summary.Add(new WizardControlSummaryItem("input", Babl.GetString("WizardCreateProject")));
            wizard.Summary.Add(new WizardControlSummaryItem("masterdata", ""));
            wizard.Summary.Add(new WizardControlSummaryItem("operations", Babl.GetString("Operations")));
            wizard.Summary.Add(new WizardControlSummaryItem("batchSeparation",
                Babl.GetString("WizardBatchSeparation")));
            wizard.Summary.Add(new WizardControlSummaryItem("documentSeparation",
                Babl.GetString("WizardDocumentSeparation")));
            wizard.Summary.Add(new WizardControlSummaryItem("outputFormat", Babl.GetString("OutputFormat")));
            wizard.Summary.Add(new WizardControlSummaryItem("outputDestination", Babl.GetString("OutputDestination")));

            // Country picker is hidden and the culture picker shown.
            lblCountries.Visibility = Visibility.Collapsed;
            cbxCountries.Visibility = Visibility.Collapsed;
            lblCulture.Visibility = Visibility.Visible;
            cbxCulture.Visibility = Visibility.Visible;          

            _guid = string.Empty;

            string name = Project.Current.DisplayName;

            if (!Project.Current.WizardBased)
            {
                List<ManagedProjectTO> projects = ManagedProjectServiceFacade.GetAllProjects();

                // Case-sensitive, first match wins; a null service result leaves _guid empty.
                ManagedProjectTO project = projects?.FirstOrDefault(p => p.Name.Equals(name));

                if (project != null)
                    _guid = project.Id.ToString();
            }

            _wizard.Project.SetParameter("StrictIndexEvaluation", "Yes");

            UpdateControls();
        }

        private void txtName_LostFocus(object sender, System.Windows.RoutedEventArgs e)
        {
            UpdateControls();
        }

        /// <summary>
        /// Returns null when the name is acceptable, otherwise a localized message. Checks run in
        /// order: empty, leading or trailing whitespace, only dots, then duplicates. For example "
        /// Inv" fails on whitespace, ".." fails as an invalid value, and "inv" fails when another
        /// project named "INV" exists.
        /// </summary>
        private string CheckName(string name)
        {
            if (string.IsNullOrEmpty(name))
                return Babl.GetString("ProjectNameError");
            if (char.IsWhiteSpace(name.First()) || char.IsWhiteSpace(name.Last()))
                return Babl.GetString("ProjectNameInvalidCharacter");
            if (string.IsNullOrEmpty(name.Replace(".", "")))
                return Babl.GetString("InvalidValueError");

            if (_projects == null)
                _projects = ManagedProjectServiceFacade.GetAllProjects();

            // A null list skips the duplicate check and accepts the name.
            if (_projects == null)
                return null;

            // Names are compared ignoring case; the project whose id equals _guid is excluded.
            return _projects.Any(project => project.Id.ToString() != _guid && project.Name.Equals(name, System.StringComparison.InvariantCultureIgnoreCase)) ? Babl.GetString("ProjectNameExists") : null;
        }

        /// <summary>
        /// Revalidates only on the first call or when the name changed since the last call; a null
        /// name is checked every time. Example: name "A" validated, then focus is lost with "A"
        /// unchanged, so CheckName is not called again.
        /// </summary>
        private void UpdateControls()
        {
            if (_displayName == null || _displayName != Project.DisplayName)
            {
                string errorMessage = CheckName(Project.DisplayName);

                _isValid = errorMessage == null;

                ErrorMessage = errorMessage;
                imgNameInvalid.ToolTip = errorMessage;
                imgNameInvalid.Visibility = OnError ? Visibility.Visible : Visibility.Collapsed;
            }

            _displayName = Project.DisplayName;

            // Set from the first call only, unless that name was null.
            if (_initialName == null)
                _initialName = _displayName;
        }

        /// <summary>
        /// Returns false when no input entry is selected, leaving the page in place; otherwise
        /// records summary values and input settings and returns true.
        /// </summary>
        public override bool Next()
        {
            InputType inputType = null;

            if (cbxInputs.SelectedItem != null)
                inputType = cbxInputs.SelectedItem as InputType;

            if (inputType == null)
                return false;

            // Copied invoice settings keep their own FilePath.
            if (inputType.Settings != null && !_asInput)
                inputType.Settings.SetOption("FilePath", "System.InputDirectory");

            if (_wizard.FindSummaryItem("name") != null)
            {
                _wizard.FindSummaryItem("name").Values.Clear();
                _wizard.FindSummaryItem("name").Values.Add(Project.DisplayName);
            }

            if (_wizard.FindSummaryItem("description") != null)
            {
                _wizard.FindSummaryItem("description").Values.Clear();
                _wizard.FindSummaryItem("description").Values.Add(Project.Properties.Description);
            }

            if (_wizard.FindSummaryItem("input") != null)
            {
                _wizard.FindSummaryItem("input").Values.Clear();
                _wizard.FindSummaryItem("input").Values.Add(inputType.DisplayName);
            }

            // File and scan plugins, matched case-insensitively by plugin name, get their settings
            // added to the wizard.
            if (inputType.Plugin.Equals("InputFile", System.StringComparison.InvariantCultureIgnoreCase) || inputType.Plugin.StartsWith("InputScan", System.StringComparison.InvariantCultureIgnoreCase))
            {
                _wizard.AddInputTypeSettings(inputType, true);
            }            

            // The same is done for a fixed list of display names, compared ignoring case.
            if (inputType.DisplayName.Equals("Box", System.StringComparison.InvariantCultureIgnoreCase)
             || inputType.DisplayName.Equals("Box.Net", System.StringComparison.InvariantCultureIgnoreCase)
             || inputType.DisplayName.Equals("DropBox", System.StringComparison.InvariantCultureIgnoreCase)
             || inputType.DisplayName.Equals("GoogleDocs", System.StringComparison.InvariantCultureIgnoreCase)
             || inputType.DisplayName.Equals("GoogleDrive", System.StringComparison.InvariantCultureIgnoreCase)
             || inputType.DisplayName.Equals("Google Drive", System.StringComparison.InvariantCultureIgnoreCase)
             || inputType.DisplayName.Equals("OneDrive", System.StringComparison.InvariantCultureIgnoreCase)
             || inputType.DisplayName.Equals("SkyDrive", System.StringComparison.InvariantCultureIgnoreCase)
             || inputType.DisplayName.Equals("SharePoint", System.StringComparison.InvariantCultureIgnoreCase))
                _wizard.AddInputTypeSettings(inputType, true);

            return true;
        }

        /// <summary>
        /// Reports the cached result of the last UpdateControls check rather than checking again.
        /// </summary>
        public override bool IsValid()
        {
            return _isValid;
        }

        /// <summary>
        /// Builds a field in the wizard's culture whose formula is the given text as a string
        /// expression.
        /// </summary>
        private FieldDescriptor AddField(string name, string value, bool overwrite = false)
        {
            return new FieldDescriptor(name, _wizard.Culture, null)
                       {
                           Formula = new IPSxCore.Expression.StringExpression(value),
                           Overwrite = overwrite
                       };
        }

        /// <summary>
        /// Replaces the collection with one field per configuration key for the application and
        /// level. A null result leaves it empty; repeated keys, ignoring case, are skipped. Fields
        /// are inserted in configuration order.
        /// </summary>
        private void AddFields(FieldDescriptorCollection fields, string fieldValue, int applicationId, int level)
        {
            fields.Clear();

            IEnumerable<KeyValuePair<string, BaseType>> configurations = DCoreAPI.ExploreApplicationConfigs(applicationId, level);

            if (configurations == null)
                return;

            int count = 0;

            foreach (KeyValuePair<string, BaseType> configuration in configurations)
            {
                if (fields.Find(configuration.Key, StringComparison.CurrentCultureIgnoreCase) != null)
                    continue;

                var val = string.Empty;

                // Date keys get a formula for the current date in this page's short date pattern;
                // for a pattern dd.MM.yyyy the formula is String(Now, "dd.MM.yyyy").
                if (configuration.Key.Contains("Date"))
                    val = "String(Now, \"" + Culture.Info.DateTimeFormat.ShortDatePattern + "\")";
                else if (configuration.Key.Equals("Priority"))
                    val = "3";

                FieldDescriptor field = AddField(configuration.Key, val);

                field.Type = new IPSxCore.Type(configuration.Value);

                // The Subset field gets a named data source and read-only values.
                if (field.Name.Equals("Subset"))
                {
                    field.ValuesProviderParameter = "DataSource_Subset";
                    field.DataSource = DataSourceContext.Instance.GetDataSource(field.ValuesProviderParameter);
                    field.IsReadOnlyValues = true;
                }

                fields.Insert(count, field);

                ++count;
            }
        }

        /// <summary>
        /// Names the definition from a localized key, reloads its fields, ensures at least one
        /// placeholder field, and attaches it to the given parent only when it has none.
        /// </summary>
        private void Update(IndexingDefinition definition, string babl, string field, IHierarchicalData parent,
            int applicationId, int level)
        {
            definition.DisplayName = Babl.GetString(babl);

            AddFields(definition.Fields, field, applicationId, level);

            if (definition.Fields.Count < 1)
                definition.Fields.Add(new FieldDescriptor("Field1", _wizard.Culture, null));

            if (definition.Parent == null)
                definition.Parent = parent;
        }

        /// <summary>
        /// Always returns true; it commits the page's choices to the project.
        /// </summary>
        public override bool Validate()
        {
            // Culture comes from the page's Culture property and is then copied as a new Culture,
            // by code, into each batch field, document field and document sub-field.
            _wizard.Project.Culture = Culture;

            // A rename event carries the managed id only when the name differs from the first one
            // seen.
            if (!Project.Current.WizardBased && _displayName != _initialName)
                GlobalContext.SendEvent("RenameProject", _guid);

            if (_wizard.BatchDefinition != null)
                foreach (FieldDescriptor field in _wizard.BatchDefinition.Fields)
                    field.Culture = new Culture(_wizard.Project.Culture.Code);

            if (_wizard.DocumentDefinition != null)
                foreach (FieldDescriptor field in _wizard.DocumentDefinition.Fields)
                {
                    field.Culture = new Culture(_wizard.Project.Culture.Code);

                    if (field.Children.Count < 1)
                        continue;

                    foreach (FieldDescriptor subField in field.Children)
                        subField.Culture = new Culture(_wizard.Project.Culture.Code);
                }

            if (SystemVariables.AssemblyName == "IPSxForJalnevo")
            {
                // With no application selected, -1 is passed on to the configuration lookup.
                var appId = -1;

                if (ctlJalneVoApplications.SelectedItem != null)
                    appId = ((dynamic)ctlJalneVoApplications.SelectedItem).Key;

                // A fresh definition is built when the wizard has none; batch, document and page
                // use levels 3, 1 and 0.
                var batch = _wizard.BatchDefinition ?? new BatchDefinition((XmlReader)null, null);

                batch.IsDefault = true;

                Update(batch, "Batch", "Batch.Counter", Project.Batches, appId, 3);

                var document = _wizard.DocumentDefinition ?? new DocumentDefinition();

                document.IsDefault = true;

                Update(document, "Document", "Document.Counter", Project.Documents, appId, 1);

                var page = _wizard.PageDefinition ?? new PageDefinition();

                Update(page, "Page", string.Empty, Project.Pages, appId, 0);
            }

            if (_wizard.OutputType != null)
                _wizard.OutputType.DisplayName = Babl.GetString("Output");

            // Without an input type, the preferred source and input list are left unchanged.
            if (_wizard.Project.InputType == null)
                return true;

            UserSettings.Current.PreferredInputSource = _wizard.Project.InputType.Name;

            // The chosen input replaces the first entry, or is added when the list is empty.
            if (_wizard.Project.InputTypes.Count > 0)
            {
                _wizard.Project.InputTypes[0] = _wizard.Project.InputType;

                return true;
            }

            _wizard.Project.InputTypes.Add(_wizard.Project.InputType);

            return true;
        }
    }


    /// <summary>
    /// Immutable country entry; Culture is a culture name matched against the user's default
    /// culture.
    /// </summary>
    public class InvoiceCountry
    {
        public string Code { get; }
        public string Name { get; }
        public string DefinitionName { get; }
        public string Culture { get; }

        public InvoiceCountry(string code, string name, string definitionName, string culture)
        {
            Code = code;
            Name = name;
            DefinitionName = definitionName;
            Culture = culture;
        }
    }

    /// <summary>
    /// Builds the country list, filtered by the name of the selected template.
    /// </summary>
    internal class InvoiceCountries
    {
        /// <summary>
        /// Set true by the constructor, which hides countries flagged as having their own template
        /// when the template is a default one.
        /// </summary>
        public bool FilterSpecificCountries { get; set; }

        private readonly ObservableCollection<InvoiceCountry> _countries = new ObservableCollection<InvoiceCountry>();

        public InvoiceCountries()
        {
            FilterSpecificCountries = true;
        }

        /// <summary>
        /// Adds to this instance's collection, so a second call on the same instance would add each
        /// entry again. Of the 19 entries, 10 are flagged as having a specific template; with a
        /// default template and filtering on, the other 9 are listed.
        /// </summary>
        public ObservableCollection<InvoiceCountry> GenerateCountryList(string templateName)
        {
            AddCountry(templateName, false, new InvoiceCountry("AUT", "Austria", "Austria", "de-AT"));
            AddCountry(templateName, true, new InvoiceCountry("AUS", "Australia", "Australia", "en-AU"));
            AddCountry(templateName, false, new InvoiceCountry("BEL", "Belgium (French)", "Belgium", "fr-BE"));
            AddCountry(templateName, false, new InvoiceCountry("BEL", "Belgium (Dutch)", "Belgium", "nl-BE"));
            AddCountry(templateName, true, new InvoiceCountry("FRA", "France", "France", "fr-FR"));
            AddCountry(templateName, true, new InvoiceCountry("DEU", "Germany", "Germany", "de-DE"));
            AddCountry(templateName, false, new InvoiceCountry("ITA", "Italy", "Italy", "it-IT"));
            AddCountry(templateName, false, new InvoiceCountry("NLD", "Netherlands", "Netherlands", "nl-NL"));
            AddCountry(templateName, false, new InvoiceCountry("GBR", "United Kingdom", "UK", "en-GB"));
            AddCountry(templateName, true, new InvoiceCountry("USA", "United States", "US", "en-US"));
            AddCountry(templateName, false, new InvoiceCountry("ESP", "Spain", "Spain", "es-ES"));
            AddCountry(templateName, true, new InvoiceCountry("CHE", "Switzerland (French)", "Switzerland", "fr-CH"));
            AddCountry(templateName, true, new InvoiceCountry("CHE", "Switzerland (German)", "Switzerland", "de-CH"));
            AddCountry(templateName, true, new InvoiceCountry("CHE", "Switzerland (Italian)", "Switzerland", "it-CH"));
            AddCountry(templateName, true, new InvoiceCountry("NOR", "Norway (Bokmål)", "Norway", "nb-NO"));
            AddCountry(templateName, true, new InvoiceCountry("NOR", "Norway (Nynorsk)", "Norway", "nn-NO"));
            AddCountry(templateName, false, new InvoiceCountry("LUX", "Luxembourg (French)", "Luxembourg", "fr-LU"));
            AddCountry(templateName, false, new InvoiceCountry("LUX", "Luxembourg (German)", "Luxembourg", "de-LU"));
            AddCountry(templateName, true, new InvoiceCountry("DNK", "Denmark", "Denmark", "da-DK"));

            return _countries;
        }

        /// <summary>
        /// Default templates list every unflagged country, and flagged ones only when filtering is
        /// off. Other templates list countries whose DefinitionName appears in the template name,
        /// case-sensitively; "Invoice_Switzerland.xml" yields all three Swiss entries.
        /// </summary>
        private void AddCountry(string selectedTemplate, bool hasSpecificTemplate, InvoiceCountry country)
        {
            if (IsDefaultInvoiceTemplate(selectedTemplate))
            {
                if (!hasSpecificTemplate || !FilterSpecificCountries)
                    _countries.Add(country);
            }
            else
            {
                if (selectedTemplate.IndexOf(country.DefinitionName, StringComparison.Ordinal) >= 0)
                {
                    _countries.Add(country);
                }
            }
        }

        /// <summary>
        /// Null, empty or "invoice" count as default, ignoring case, as does any name containing
        /// one of the four words; "Standard Invoice.xml" is default.
        /// </summary>
        private static bool IsDefaultInvoiceTemplate(string name)
        {
            name = name?.ToLower();

            if (string.IsNullOrEmpty(name) || name == "invoice")
                return true;

            return new[] { "default", "standard", "common", "generic" }.Any(name.Contains);
        }
    }
}
