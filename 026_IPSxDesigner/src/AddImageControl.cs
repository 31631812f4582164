/*
 * First step of adding an image. It lets the user choose whether the image goes to a page, a batch
 * or a document, and records that choice as the wizard's Flow. When the chosen kind has exactly
 * one definition in the project, Validate assigns that definition directly. When it has several,
 * Next asks the wizard for a type-selection step, and CanNext only allows moving on in that case.
 * DisplayName reads and writes the wizard's ImageName, so the name typed here is kept on the
 * wizard.
 */
using IPSxControls;
using IPSxServiceApi;
using System;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace IPSxDesigner
{
    public partial class AddImageControl : WizardPageControl
    {
        /// <summary>
        /// Shared wizard that receives the flow, the chosen definition and the image name.
        /// </summary>
        WizardControl wizard;
        public PageDefinitionCollection Pages
        {
            get
            {
                // Null when no project is open.
                return Project.Current != null ? Project.Current.Pages : null;
            }
        }

        public string DisplayName
        {
            get
            {
                return wizard.ImageName;
            }
            set
            {
                wizard.ImageName = value;
            }
        }

        public AddImageControl(WizardControl wizard)
        {
            this.wizard = wizard;

            // The default name is the file name without extension, but a wizard Node, when set,
            // takes precedence with its Name.
            string fileName = Path.GetFileNameWithoutExtension(wizard.PathOnDisk);

            if (wizard.Node != null)
                fileName = wizard.Node.Name;

            DisplayName = fileName;
            this.DataContext = this;

            InitializeComponent();

            // A target kind can only be picked when the project defines at least one of it.
            ctlPage.IsEnabled = Project.Current.Pages.Count > 0;
            ctlBatch.IsEnabled = Project.Current.Batches.Count > 0;
            ctlDocument.IsEnabled = Project.Current.Documents.Count > 0;
        }

        public override bool CanNext()
        {
            // Moving on is only allowed when the chosen kind has more than one definition, leaving
            // a type still to choose.
            if (ctlPage.IsChecked.Value && Project.Current.Pages.Count > 1)
                return true;
            else if (ctlBatch.IsChecked.Value && Project.Current.Batches.Count > 1)
                return true;
            else if (ctlDocument.IsChecked.Value && Project.Current.Documents.Count > 1)
                return true;
            return false;
        }

        public override bool Next()
        {
            // The checks run in sequence, so if more than one box is checked the later block sets
            // Flow last. Unlike the batch and document blocks, the page flow is only set here when
            // there are several pages.
            if (ctlPage.IsChecked.Value && Project.Current.Pages.Count > 1)
            {
                wizard.Flow = WizardFlow.addImageToPage;
                wizard.SelectPageType();
            }
            if (ctlBatch.IsChecked.Value)
            {
                wizard.Flow = WizardFlow.addImageToBatch;
                if (Project.Current.Batches.Count > 1)
                    wizard.SelectBatchType();
            }
            if (ctlDocument.IsChecked.Value)
            {
                wizard.Flow = WizardFlow.addImageToDocument;
                if (Project.Current.Documents.Count > 1)
                    wizard.SelectDocumentType();
            }
            return true;
        }

        public override bool Validate()
        {
            if (ctlPage.IsChecked.Value)
            {
                wizard.Flow = WizardFlow.addImageToPage;
                // Only exactly one definition is picked automatically. With several, the choice is
                // left to the selection step started from Next.
                if (Project.Current.Pages.Count > 0 && Project.Current.Pages.Count < 2)
                    wizard.PageDefinition = Project.Current.Pages[0];
            }
            if (ctlBatch.IsChecked.Value)
            {
                wizard.Flow = WizardFlow.addImageToBatch;
                if (Project.Current.Batches.Count > 0 && Project.Current.Batches.Count < 2)
                    wizard.BatchDefinition = Project.Current.Batches[0];
            }
            if (ctlDocument.IsChecked.Value)
            {
                wizard.Flow = WizardFlow.addImageToDocument;
                if (Project.Current.Documents.Count > 0 && Project.Current.Documents.Count < 2)
                    wizard.DocumentDefinition = Project.Current.Documents[0];
            }
            return true;
        }
    }
}
