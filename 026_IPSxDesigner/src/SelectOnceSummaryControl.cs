/*
 * Summary page for the select-once action that shows the chosen connector's name, read from the
 * wizard summary entry. The display is refreshed when the page is built and again each time it
 * gets focus.
 */
using System.Windows;
using System.Windows.Controls;
using IPSxControls;

namespace IPSxDesigner
{
    /// <summary>
    /// Wizard page for select once action summary
    /// </summary>
    public partial class SelectOnceSummaryControl : WizardPageControl
    {
        private readonly WizardControl _wizard;

        public SelectOnceSummaryControl(WizardControl wizard)
        {
            _wizard = wizard;
            DataContext = this;
            InitializeComponent();
            UpdateControls();
        }

        private void Set(string code, ContentControl label, TextBlock value)
        {
            var visibility = Visibility.Collapsed;
            var item = _wizard.FindSummaryItem(code);
            // Index 1 holds the display name that SelectOnceControl.Next adds after the Id. With
            // fewer than two values, the label and the text both stay collapsed.
            if (item != null && item.Values.Count > 1)
            {
                label.Content = item.Name;
                value.Text = item.Values[1];
                visibility = Visibility.Visible;
            }

            label.Visibility = value.Visibility = visibility;
        }

        private void UpdateControls()
        {
            Set("selectonceconnector", lblConnector, tblConnector);
        }

        public override bool CanNext()
        {
            return false;
        }

        public override void SetFocus()
        {
            UpdateControls();
        }
    }
}
