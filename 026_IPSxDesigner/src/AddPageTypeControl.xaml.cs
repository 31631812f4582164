/*
 * Wizard page that names a new page type, attaches a sample image and picks its identification
 * rule. The name editor works directly on the wizard's PageDefinition, the sample image comes from
 * the wizard's current image or a browse dialog, and Validate stores the image and builds the
 * wizard's Condition. Choosing extracted data queues further pages through Next; the other choices
 * finish the wizard on this page.
 */
using IPSxControls;
using IPSxCore;
using IPSxCore.Expression;
using IPSxServiceApi;
using System;
using System.Collections.ObjectModel;
using System.IO;
using System.Windows;
using System.Windows.Input;

namespace IPSxDesigner
{
    public partial class AddPageTypeControl : WizardPageControl
    {
        private ObservableCollection<Variable> zones;
        private string imagePath;
        private WizardControl wizard = null;

        public PageDefinition PageDefinition => wizard.PageDefinition;

        /// <summary>
        /// Filled once from the project's operation variables and then reused; stays null while no
        /// project is open.
        /// </summary>
        public ObservableCollection<Variable> Zones
        {
            get
            {
                if (zones != null)
                    return zones;

                if (Project.Current == null)
                    return zones;

                zones = new ObservableCollection<Variable>();

                var variables = Project.Current.GetVariablesFromOperations();
                foreach (var element in variables)
                    zones.Add(element);

                return zones;
            }
        }

        public AddPageTypeControl(WizardControl wizard)
        {
            this.wizard = wizard;
            
            DataContext = this;

            InitializeComponent();

            // A fresh page definition gets a generated name so the name box never starts empty.
            if (string.IsNullOrEmpty(PageDefinition.DisplayName))
                PageDefinition.GenerateName();

            txtName.Object = PageDefinition;
            // Each name edit re-queries command state so buttons bound to CanNext or IsValid
            // refresh at once.
            txtName.NameChangedEvent += NameChanged;

            // determine if it is relevant to show the radio button 
            ExtractData.Visibility = Zones.Count > 0 ? Visibility.Visible : Visibility.Collapsed;

            // When the wizard already has an image on disk, it becomes the sample and browsing is
            // locked.
            imagePath = wizard.PathOnDisk;
            if (!string.IsNullOrEmpty(imagePath))
            {
                SampleBox.Text = "<current image>";
                SampleBox.IsEnabled = false;
                BrowseButton.IsEnabled = false;
            }

            updateControls();
        }

        public void NameChanged(object sender)
        {
            CommandManager.InvalidateRequerySuggested();
        }

        private void BrowseClick(object sender, RoutedEventArgs e)
        {
            var open = new Microsoft.Win32.OpenFileDialog();
            open.Title = WPFLocalizeExtension.Engine.Babl.GetString("SelectSampleImage");
            open.Filter = Image.Filter;
            open.FilterIndex = 0;
            open.InitialDirectory = SystemVariables.GetDataDir();
            open.Multiselect = false;
            if ((bool)open.ShowDialog())
            {
                // Multiselect is off, so the first file name is the only one; the full path is
                // kept while the box shows just the file name.
                imagePath = open.FileNames[0];
                SampleBox.Text = Path.GetFileName(imagePath);
            }
        }

        public override bool Next()
        {
            if (ExtractData.IsChecked == true)
                wizard.AddIdentificationBasedOnExtractData();

            return true;
        }

        public override bool CanNext()
        {
            return ExtractData.IsChecked == true;
        }

        public override bool IsValid()
        {
            if (txtName.HasError)
                return false;

            if (string.IsNullOrEmpty(PageDefinition.DisplayName))
                return false;

            // No sample image is allowed, but a chosen path must still point to an existing file.
            return string.IsNullOrEmpty(imagePath) || File.Exists(imagePath);
        }
        
        public override bool Validate()
        {
            if (Project.Current == null)
                return false;

            // The sample is registered under the page type name; only a returned relative path is
            // added to the page's images.
            var relativeImagePath = wizard.AddSampleImage(PageDefinition.DisplayName, imagePath);
            if (relativeImagePath != null)
                PageDefinition.CurrentImages.AddImage(relativeImagePath);

            // Cleared first so the wizard has no condition unless one of the options below sets
            // it.
            wizard.Condition = null;

            if (BlankPage.IsChecked == true)
            {
                var variable = Project.Current.FindVariable("Page.IsBlank");
                if (variable == null)
                    wizard.AddExtractBlank();

                wizard.Condition = new BooleanExpression();
                wizard.Condition.Expression = "Page.IsBlank";
                wizard.ExpressionBase.Expression = wizard.Condition.Expression;
            }

            if (FingerPrint.IsChecked == true)
            {
                var variable = Project.Current.FindVariable("Image.Fingerprint");
                if (variable == null)
                    wizard.AddExtractFingerPrint();

                wizard.Condition = new BooleanExpression();
                // Unlike the other branches, this one does not copy the expression into
                // ExpressionBase.
                wizard.Condition.Expression = "Image.Fingerprint == \"" + PageDefinition.DisplayName + "\"";
            }

            if (PageIndex.IsChecked == true)
            {
                wizard.Condition = new BooleanExpression();
                wizard.Condition.Expression = "Page.Index == " + Index.Value;
                wizard.ExpressionBase.Expression = wizard.Condition.Expression;
            }

            return true;
        }

        private void PageIndex_Checked(object sender, RoutedEventArgs e)
        {
            updateControls();            
        }

        private void updateControls()
        {
            Index.Visibility = PageIndex.IsChecked == true
                ? Visibility.Visible
                : Visibility.Collapsed;
        }
    }
}
