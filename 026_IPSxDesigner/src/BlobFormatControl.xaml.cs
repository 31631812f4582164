/*
 * Wizard page that extends the zone's blob condition with font style tests and an optional label
 * test. The constructor fills the label list with the blob values of the zone's document zone,
 * when there is one, and fills the localized position list, with Bottom as the default. Validate
 * appends each chosen test with && to the zone's current condition text and stores the result as
 * both the zone's condition and the wizard's expression.
 */
using IPSxCore;
using IPSxCore.Expression;
using IPSxServiceApi;
using IdrsZone;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using WPFLocalizeExtension.Engine;

namespace IPSxDesigner
{
    public partial class BlobFormatControl : IPSxControls.WizardPageControl
    {
        public bool Bold { get; set; }
        public bool Italic { get; set; }
        public bool Subscript { get; set; }
        /// <summary>
        /// Maps to the Blob.Superscript test in Validate.
        /// </summary>
        public bool Supscript { get; set; }
        public bool Underlined { get; set; }
        public string Label { get; set; }
    
        /// <summary>
        /// Position choices in the order Top, Left, Right, Bottom; Validate relies on these
        /// positions.
        /// </summary>
        public ObservableCollection<string> Positions = new ObservableCollection<string>();

        readonly WizardControl _wizard;
        public BlobFormatControl(WizardControl wizard)
        {
            _wizard = wizard;
            Bold = false;
            Italic = false;
            Subscript = false;
            Supscript = false;
            Underlined = false;
            Label = "";
            DataContext = this;
            InitializeComponent();
            if (wizard.Zone.DocZone!=null)
            {
                CaptureOptions options = new CaptureOptions();
                wizard.Zone.DocZone.GetChildren(options);
                List<string> values = new List<string>();
                foreach (Blob blob in options.Blobs)
                    values.Add(blob.Value);
                cbxLabel.ItemsSource = values;
            }
            Positions.Add(Babl.GetString("Top")); 
            Positions.Add(Babl.GetString("Left")); 
            Positions.Add(Babl.GetString("Right")); 
            Positions.Add(Babl.GetString("Bottom"));
            cbxPosition.ItemsSource = Positions;
            // Index 3 is Bottom.
            cbxPosition.SelectedIndex =3;
        }

        public override bool Validate()
        {
            if (Project.Current == null)
                return false;

            // Starts from the zone's existing condition text, so earlier tests are kept and only
            // extended.
            string expression = _wizard.Zone.Condition.Expression;

            if (Bold)
            {
                if (!String.IsNullOrEmpty(expression))
                    expression += " && ";
                expression += "Blob.Bold";
            }
            if (Italic)
            {
                if (!String.IsNullOrEmpty(expression))
                    expression += " && ";
                expression += "Blob.Italic";
            }
            if (Subscript)
            {
                if (!String.IsNullOrEmpty(expression))
                    expression += " && ";
                expression += "Blob.Subscript";
            }
            if (Supscript)
            {
                if (!String.IsNullOrEmpty(expression))
                    expression += " && ";
                expression += "Blob.Superscript";
            }
            if (Underlined)
            {
                if (!String.IsNullOrEmpty(expression))
                    expression += " && ";
                expression += "Blob.Underlined";
            }

            // Quotes in the label become apostrophes so the quoted literal at the end stays well
            // formed.
            string text = Label.Replace("\"", "'");
            if (!String.IsNullOrEmpty(text))
            {
                if (!String.IsNullOrEmpty(expression))
                    expression += " && ";
                // For a zone named Date with Bottom selected, this adds Blob.Top >
                // Blob(LabelDate.Bottom) && Blob(LabelDate) == "text", which places the blob below
                // the label.
                string labelName = String.Format("Label{0}", _wizard.Zone.DisplayName);
                // Top places the blob above the label, Left places it to the label's left and
                // Right places it to the label's right.
                if (cbxPosition.SelectedIndex == 0)
                    expression += "Blob.Bottom < Blob(" + labelName + ".Top)";

                if (cbxPosition.SelectedIndex == 1)
                    expression += "Blob.Right < Blob(" + labelName + ".Left)";

                if (cbxPosition.SelectedIndex == 2)
                    expression += "Blob.Left > Blob(" + labelName + ".Right)";

                if (cbxPosition.SelectedIndex == 3)
                    expression += "Blob.Top > Blob(" + labelName + ".Bottom)";

                expression += " && Blob(" + labelName + ") == \"" + text + "\"";
            }

            // The result replaces Zone.Condition with a new expression object, which is also set
            // as ExpressionBase.
            _wizard.ExpressionBase = _wizard.Zone.Condition = new BooleanExpression(expression);

            return true;
        }
    }
}
