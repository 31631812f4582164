/*
 * Edits the fields and expressions of one document definition. Assigning DocumentDefinition fills
 * the Condition editor with samples derived from the project, loads the indexing type's naming
 * expression into the Naming editor, hands the definition's field collection to the Fields editor,
 * and calls Initialize. Initialize adds the naming samples and default and publishes
 * Document.Type, Document.Counter and Document.Counters[...] as project variables. BeginEdit is
 * forwarded to the Fields editor. EndEdit updates the definition and applies the project culture
 * to parsing and formatting.
 */
using System;
using System.Windows;
using IPSx.Api;
using IPSxControls;
using IPSxCore;
using IPSxCore.Expression;
using IPSxServiceApi;
using Expression = IPSxCore.Expression.Expression;

namespace IPSxDesigner
{
    /// <summary>
    /// Contains the DocumentDefinition editor.
    /// </summary>
    public partial class DocumentFields
    {
        /// <summary>
        /// Identifies the DocumentDefinition dependency property.
        /// </summary>
        public static readonly DependencyProperty DocumentDefinitionProperty = DependencyProperty.Register("DocumentDefinition",
                                                                                                           typeof(DocumentDefinition),
                                                                                                           typeof(DocumentFields));

        /// <summary>
        /// Gets or sets the docuemnt definition.
        /// </summary>
        public DocumentDefinition DocumentDefinition
        {
            get { return GetValue(DocumentDefinitionProperty) as DocumentDefinition; }
            set
            {
                SetValue(DocumentDefinitionProperty, value);
                if (value == null)
                    return;

                if (Project.Current != null)
                {
                    // The input-file sample is added only when the project scans from files. Zone
                    // and page-type samples follow it.
                    var samples = new System.Collections.ObjectModel.ObservableCollection<ExpressionSample>();
                    if (Project.Current.ScanFromFiles)
                        samples.Add(new ExpressionSample("InputFile", "Input.PageIndex == 1"));

                    ExpressionControlEx.AddZones(ref samples);
                    ExpressionControlEx.AddPageTypes(ref samples);

                    // création de samples avec variables d'images + fichiers !!!
                    Condition.Samples = null;
                    Condition.Samples = Condition.Samples.AddExpressions(false, true, true, false, false);
                    // Inserting each sample at index 0 reverses the gathered order and places the
                    // custom samples ahead of the AddExpressions list.
                    foreach (var sample in samples)
                        Condition.Samples.Insert(0, sample);
                }
                Condition.WizardObject = value;

                Naming.Expression = (ExpressionBase)value.IndexingType.Naming;
                Naming.WizardObject = value;

                Fields.Fields = value.Fields;

                Initialize(value.DisplayName);
            }
        }

        private void Initialize(string name)
        {
            // For a name such as Invoice, the second sample reads Document.Type + " " +
            // Document.Counters[Invoice]. The name is inserted as it is, without quotes.
            var samples = new System.Collections.ObjectModel.ObservableCollection<ExpressionSample>
            {
                new ExpressionSample("", "Document.Type + \" \" + Document.Counter"),
                new ExpressionSample("", "Document.Type + \" \" + Document.Counters[" + name + "]")
            };
            Naming.Samples = null;
            Naming.Samples = Naming.Samples.AddExpressions(false, true, true, true, false);
            foreach (var sample in samples)
                Naming.Samples.Insert(0, sample);

            // The default naming expression combines the type with the project-wide document
            // counter, not the per-type one.
            Naming.DefaultValue = "Document.Type + \" \" + Document.Counter";

            // These variables give the sample expressions values to evaluate against: the type
            // name, the project document counter, and this type's counter looked up by display
            // name.
            Project.Current.SetVariable("Document.Type", name);
            Project.Current.SetVariable("Document.Counter", Project.Current.DocumentCounterValue);
            Project.Current.SetVariable("Document.Counters[" + name + "]", Project.Current.GetCounter(ItemType.DocumentDefinition, name));
        }

        /// <summary>
        /// Initializes a new instance of the DocumentFields class.
        /// </summary>
        public DocumentFields()
        {
            InitializeComponent();
            DataContext = this;
        }

        public override void BeginEdit()
        {
            // Editing is passed on to the field editor when this view begins editing.
            Fields.BeginEdit();
        }

        public override void EndEdit()
        {
            // Update runs only when a definition is assigned, while the culture settings below are
            // applied in every case.
            if (DocumentDefinition != null)
                DocumentDefinition.Update();

            IPSxGlobal.Instance.ParsingCulture    = Project.Current.Culture.Info;
            IPSxGlobal.Instance.FormattingCulture = Project.Current.Culture.Info;
        }
    }
}
