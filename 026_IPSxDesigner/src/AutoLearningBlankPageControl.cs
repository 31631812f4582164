/*
 * Applies the user's choices for a blank page found during automatic learning. Validate makes sure
 * a blank-page extraction operation is attached and saves the learned page's image as a sample.
 * Then, for each checked option, it adds a delete operation conditioned on Page.IsBlank, or ORs
 * Page.IsBlank into the condition of the first batch or document definition. It finishes by
 * calling Refactor on the project.
 */
using IPSxControls;
using IPSxCore;
using IPSxCore.Expression;
using IPSxPlugin;
using IPSxServiceApi;
using System;
using System.Linq;

namespace IPSxDesigner
{
    public partial class AutoLearningBlankPageControl : WizardPageControl
    {
        /// <summary>
        /// _index is the page handed to GetImage. It is passed by reference, so the call may change
        /// the stored value.
        /// </summary>
        private readonly AutoLearningContext _context;
        private int _index;

        public AutoLearningBlankPageControl(AutoLearningContext context, int index)
        {
            _index = index;
            _context = context;
            DataContext = this;

            InitializeComponent();
        }

        public override bool Validate()
        {
            // With none of the three options checked the page is invalid. Comparing with != true
            // also treats an unset (null) check state as unchecked.
            if (btnDocSeparation.IsChecked != true && btnBtcSeparation.IsChecked != true && btnDelete.IsChecked != true)
            {
                return false;
            }

            // Past that check, nothing is changed and false is returned unless a project is open
            // with AutoLearning set.
            if (Project.Current != null && Project.Current.AutoLearning)
            {
                // The first existing ExtractBlankSettings is reused; otherwise one comes from the
                // ExtractBlank factory. If the factory returns another type, Validate returns
                // false before anything is added.
                ExtractBlankSettings settings = Project.Current.Operations.OfType<ExtractBlankSettings>().FirstOrDefault();
                if (settings == null)
                {
                    PluginFactory factory = PluginManager.GetFactory("ExtractBlank");
                    settings = factory.CreateSettings() as ExtractBlankSettings;

                    if (settings == null)
                    {
                        return false;
                    }
                }
                // The parent is assigned whether the settings were found or just created.
                settings.Parent = Project.Current.Operations;

                Node n = _context.GetImage(ref _index);
                if (n != null)
                {
                    // The sample always gets the fixed name blankPage plus the source extension,
                    // such as blankPage.png. Because the copy overwrites, a later run replaces an
                    // earlier sample with the same extension.
                    string extension = System.IO.Path.GetExtension(n.Item.PathOnDisk);
                    string fileName = "blankPage" + extension;
                    string fullFileName = System.IO.Path.Combine(Project.Current.Path, "samples", fileName);
                    System.IO.File.Copy(n.Item.PathOnDisk, fullFileName, true);

                    new ImageDefinition(fullFileName, Project.Current.Images);
                }

                // A new Delete operation is created each time this runs, with its condition option
                // set to Page.IsBlank and its page option set to true.
                if (btnDelete.IsChecked.Value)
                {
                    PluginFactory factory = PluginManager.GetFactory("Delete");
                    var deleteSettings = factory.CreateSettings();
                    deleteSettings.SetOption("condition", "Page.IsBlank");
                    deleteSettings.SetOption("page", "true");
                    deleteSettings.Parent = Project.Current.Operations;
                }

                // Only the first batch definition is touched, and it is created with a unique name
                // if none exists. An empty condition becomes Page.IsBlank, while "A" becomes "A ||
                // Page.IsBlank", and Parse runs on the result.
                if (btnBtcSeparation.IsChecked.Value)
                {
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

                    if (String.IsNullOrEmpty(batch.Condition.Expression))
                    {
                        batch.Condition.Expression = "Page.IsBlank";
                    }
                    else
                    {
                        batch.Condition.Expression = batch.Condition.Expression + " || Page.IsBlank";
                    }

                    batch.Condition.Parse();
                }

                // The document branch does the same on the first document definition.
                if (btnDocSeparation.IsChecked.Value)
                {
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
                        doc.Condition.Expression = "Page.IsBlank";
                    }
                    else
                    {
                        doc.Condition.Expression = doc.Condition.Expression + " || Page.IsBlank";
                    }

                    doc.Condition.Parse();
                }

                // Refactor runs once, after all the operations and definitions above are in place.
                if (Project.Current != null)
                {
                    Project.Current.Refactor();
                }

                return true;
            }

            return false;
        }
    }
}
