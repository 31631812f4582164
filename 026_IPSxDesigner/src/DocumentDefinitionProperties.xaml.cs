/*
 * Edits one document definition in the designer. Assigning DocumentDefinition fills the Condition
 * and Naming expression editors with sample expressions built from the current project and loads
 * the definition's counter. It then calls Initialize, which adds the naming samples and default
 * and publishes Document.Type, Document.Counter and Document.Counters[...] as project variables.
 * The counter is held in Counter until EndEdit, which writes it back to the core context, applies
 * the project culture to parsing and formatting, and updates the definition. The default checkbox
 * handler clears IsDefault on every other project document.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Input;
using IPSx.Api;
using IPSxControls;
using IPSxCore;
using IPSxCore.Expression;
using IPSxServiceApi;
using Expression = IPSxCore.Expression.Expression;

namespace IPSxDesigner
{
    /// <summary>
    /// Defines a document definition UI.
    /// </summary>
    public partial class DocumentDefinitionProperties
    {
        /// <summary>
        /// Identifies the DocumentDefinition dependency property.
        /// </summary>
        public static readonly DependencyProperty DocumentDefinitionProperty = DependencyProperty.Register("DocumentDefinition",
                                                                                                           typeof(DocumentDefinition),
                                                                                                           typeof(DocumentDefinitionProperties));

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
                    // Custom samples are gathered here first. The input-file condition is offered
                    // only when the project scans from files, and one entry per zone and per page
                    // type follows.
                    var samples = new System.Collections.ObjectModel.ObservableCollection<ExpressionSample>();
                    if (Project.Current.ScanFromFiles)
                        samples.Add(new ExpressionSample("InputFile", "Input.PageIndex == 1"));

                    ExpressionControlEx.AddZones(ref samples);
                    ExpressionControlEx.AddPageTypes(ref samples);

                    // création de samples avec variables d'images + fichiers !!!
                    Condition.Samples = null;
                    // Samples is reset and reassigned from AddExpressions before the custom
                    // samples are put in front of that list.
                    Condition.Samples = Condition.Samples.AddExpressions(false, true, true, false, false);
                    // Each insert goes to index 0, so the custom samples end up reversed: gathered
                    // as InputFile, ZoneA, PageX, they appear as PageX, ZoneA, InputFile ahead of
                    // the AddExpressions entries.
                    foreach (var sample in samples)
                        Condition.Samples.Insert(0, sample);

                    // The counter is looked up under the indexing type's name, which is the same
                    // key EndEdit uses to store it back.
                    Counter = Project.Current.GetCounter(ItemType.DocumentDefinition, value.IndexingType.Name);
                }
                Condition.WizardObject = value;
                txtName.Object = value;

                Naming.Expression = (ExpressionBase)value.IndexingType.Naming;
                Naming.WizardObject = value;

                // The display name becomes the Document.Type value and the key inside
                // Document.Counters[...].
                Initialize(value.DisplayName);
            }
        }

        private void Initialize(string name)
        {
            // Both samples are inserted at index 0. For a name of Invoice, the list therefore
            // starts with Document.Type + " " + Document.Counters[Invoice], followed by the plain
            // Document.Counter sample.
            var samples = new System.Collections.ObjectModel.ObservableCollection<ExpressionSample>
            {
                new ExpressionSample("", "Document.Type + \" \" + Document.Counter"),
                new ExpressionSample("", "Document.Type + \" \" + Document.Counters[" + name + "]")
            };
            Naming.Samples = null;
            Naming.Samples = Naming.Samples.AddExpressions(false, true, true, true, false);
            foreach (var sample in samples)
                Naming.Samples.Insert(0, sample);

            Naming.DefaultValue = "Document.Type + \" \" + Document.Counter";

            // Without a project only the editor samples are set. Otherwise the three Document
            // variables used by the samples above are given values from the project.
            if (Project.Current == null)
                return;
            Project.Current.SetVariable("Document.Type", name);
            Project.Current.SetVariable("Document.Counter", Project.Current.DocumentCounterValue);
            Project.Current.SetVariable("Document.Counters[" + name + "]", Project.Current.GetCounter(ItemType.DocumentDefinition, name));
        }

        /// <summary>
        /// Initializes a new instance of the DocumentDefinitionProperties class.
        /// </summary>
        public DocumentDefinitionProperties()
        {
            InitializeComponent();
            DataContext = this;
        }

        private int _counter = 0;

        public int Counter
        {
            get { return _counter; }
            set
            {
                Project.Current.SetVariable("Document.Counters[" + DocumentDefinition.DisplayName + "]", _counter);
                _counter = value;
                OnPropertyChanged("Counter");
            }
        }

        private void chxIsDefault_Click(object sender, RoutedEventArgs e)
        {
            if (Project.Current == null)
                return;

            // Every other document in the project has IsDefault cleared and this definition's flag
            // is left as it is, so after a click no other document stays marked.
            foreach (var document in Project.Current.Documents)
            {
                if (document.Equals(DocumentDefinition))
                    continue;

                document.IsDefault = false;
            }
        }

        private void OnHideVariables(object sender, MouseButtonEventArgs e)
        {
            popVariables.IsOpen = false;
        }

        private void OnShowVariables(object sender, MouseButtonEventArgs e)
        {
            // The popup binds to this control before opening, so its content sees the same
            // properties as the main view.
            popVariables.DataContext = this;
            popVariables.IsOpen      = true;
        }

        public override void EndEdit()
        {
            if (DocumentDefinition == null)
                return;

            // Counter is stored only when a core context exists, keyed by the indexing type's name
            // as in the setter.
            if (Core.Context != null)
                Core.Context.SetCounter(ItemType.DocumentDefinition, DocumentDefinition.IndexingType.Name, Counter);

            // The parsing and formatting cultures are both taken from the project before Update
            // runs.
            IPSxGlobal.Instance.ParsingCulture    = Project.Current.Culture.Info;
            IPSxGlobal.Instance.FormattingCulture = Project.Current.Culture.Info;

            DocumentDefinition.Update();

            txtName.ForceSave();
        }
    }
}
