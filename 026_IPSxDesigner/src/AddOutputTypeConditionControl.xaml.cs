/*
 * Builds the boolean filter expression for an output type from colour-depth and side choices, and
 * picks which type wizard pages come next. The constructor shows the page, batch and document type
 * boxes only when the project has more than one of that kind. UpdateBpp and UpdateControls keep
 * Automatic and the explicit colour boxes from being used together. Validate writes the finished
 * expression into the wizard's ExpressionBase, and Next queues the chosen follow-up pages on the
 * wizard.
 */
using IPSxControls;
using IPSxServiceApi;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;

namespace IPSxDesigner
{
    /// <summary>
    /// Interaction logic for AddOutputTypeConditionControl.xaml
    /// </summary>
    public partial class AddOutputTypeConditionControl : WizardPageControl
    {
        readonly WizardControl _wizard;

        public AddOutputTypeConditionControl(WizardControl wizard)
        {
            _wizard = wizard;

            // The page binds to itself, so XAML bindings resolve against this control's own
            // members.
            DataContext = this;

            InitializeComponent();

            // With no open project the type boxes keep their XAML visibility and the colour boxes
            // are not synced.
            var project = Project.Current;
            if (project == null)
                return;

            var pages = new List<PageDefinition>();
            project.GetPages(ref pages);

            PageType.Visibility = pages.Count > 1
                ? Visibility.Visible
                : Visibility.Collapsed;

            BatchType.Visibility = project.Batches.Count > 1
                ? Visibility.Visible
                : Visibility.Collapsed;

            DocumentType.Visibility = project.Documents.Count > 1
                ? Visibility.Visible
                : Visibility.Collapsed;

            // This reduces to: more than one page, more than one batch or more than one document,
            // which is the same test the three boxes above use.
            var applyTo = !(pages.Count <= 1 && project.Batches.Count <= 1) ||
                          project.Documents.Count > 1;

            ApplyTo.Visibility = applyTo
                ? Visibility.Visible
                : Visibility.Collapsed;

            EveryPage.Visibility = applyTo
                ? Visibility.Visible
                : Visibility.Collapsed;

            UpdateControls();
        }

        /// <summary>
        /// The explicit colour boxes stay enabled only while Automatic is unchecked; otherwise they
        /// are greyed out.
        /// </summary>
        private void UpdateControls()
        {
            var automaticEnabled = Automatic.IsChecked == true;

            Color.IsEnabled = !automaticEnabled;
            Grayscale.IsEnabled = !automaticEnabled;
            BlackAndWhite.IsEnabled = !automaticEnabled;
        }

        /// <summary>
        /// Shared handler for the colour-depth boxes: picking any explicit depth clears Automatic
        /// so the two modes stay exclusive.
        /// </summary>
        private void UpdateBpp(object sender, RoutedEventArgs e)
        {
            // Guards against events raised while InitializeComponent is still creating the named
            // elements.
            if (Automatic == null)
                return;

            if (Automatic != sender)
                Automatic.IsChecked = false;

            UpdateControls();
        }

        public override bool Next()
        {
            if (PageType.IsChecked == true)
                _wizard.SelectPageType();
            if (BatchType.IsChecked == true)
                _wizard.SelectBatchType();
            if (DocumentType.IsChecked == true)
                _wizard.SelectDocumentType();

            return true;
        }

        public override bool CanNext()
        {
            return PageType.IsChecked == true || BatchType.IsChecked == true || DocumentType.IsChecked == true;
        }

        /// <summary>
        /// At least one colour-depth option, Automatic or an explicit one, must be chosen.
        /// </summary>
        public override bool IsValid()
        {
            return Automatic.IsChecked == true || Color.IsChecked == true || Grayscale.IsChecked == true || BlackAndWhite.IsChecked == true;
        }

        public override bool Validate()
        {
            // With nothing to write to, validation passes without building an expression.
            if (Project.Current == null || _wizard.ExpressionBase == null)
                return true;

            var count = 0;
            var range = "";

            // Automatic leaves count at 0, so the reset below never clears "Image.IsBest".
            if (Automatic.IsChecked == true)
                range = "Image.IsBest";
            else
            {
                if (BlackAndWhite.IsChecked == true)
                {
                    if (range.Length > 0)
                        range += " || ";

                    range += "Image.IsBitonal";

                    count++;
                }

                if (Grayscale.IsChecked == true)
                {
                    if (range.Length > 0)
                        range += " || ";

                    range += "Image.IsGrayscale";

                    count++;
                }

                if (Color.IsChecked == true)
                {
                    if (range.Length > 0)
                        range += " || ";

                    range += "Image.IsColor";

                    count++;
                }
            }

            // All three explicit depths together match every image, so the colour part is dropped
            // and no colour filter is applied.
            if (count > 2)
                range = "";

            // Exactly one side must be chosen to filter; both or neither adds no side test.
            var orientation = "";

            if (Front.IsChecked == true && Rear.IsChecked != true)
                orientation = "Image.Front";

            if (Front.IsChecked != true && Rear.IsChecked == true)
                orientation = "Image.Rear";

            // Example: Grayscale and Color with only Front gives "(Image.IsGrayscale ||
            // Image.IsColor) && Image.Front"; all three depths with Rear gives just "Image.Rear".
            if (!string.IsNullOrEmpty(orientation))
                range = string.IsNullOrEmpty(range) ? orientation : "(" + range + ") && " + orientation;

            _wizard.ExpressionBase.Expression = range;

            return true;
        }
    }
}
