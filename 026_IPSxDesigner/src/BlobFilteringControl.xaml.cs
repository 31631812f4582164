/*
 * Wizard page that builds a Boolean filter for the wizard zone's blobs from a text mask, a
 * confidence threshold, an index choice, a half-image position and size limits. The constructor
 * seeds the mask from the zone's value, or from the last blob of its document zone, and fills the
 * localized index and position lists. Validate joins every chosen test with && and stores the
 * result as both the zone's condition and the wizard's current expression. Next and Finish are
 * allowed only while the mask control reports no error.
 */
using IPSxCore;
using IPSxCore.Expression;
using IPSxServiceApi;
using IdrsZone;
using System;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using WPFLocalizeExtension.Engine;

namespace IPSxDesigner
{
    public partial class BlobFilteringControl : IPSxControls.WizardPageControl
    {
        /// <summary>
        /// 100 means no confidence test; any other value adds Blob.Confidence &gt; value.
        /// </summary>
        public int Confidence { get; set; }
        /// <summary>
        /// For the size limits, 0 means unused; a maximum is applied only when it is larger than
        /// the matching minimum.
        /// </summary>
        public int MinBlobWidth { get; set; }
        public int MaxBlobWidth { get; set; }
        public int MinBlobHeight { get; set; }
        public int MaxBlobHeight { get; set; }
        /// <summary>
        /// Index choices in the order None, First, Last, Other; Validate relies on these positions.
        /// </summary>
        public ObservableCollection<string> Indexes = new ObservableCollection<string>();    
        /// <summary>
        /// Position choices in the order None, Top, Left, Right, Bottom; Validate relies on these
        /// positions.
        /// </summary>
        public ObservableCollection<string> Positions = new ObservableCollection<string>();

        readonly WizardControl _wizard;
        
        public BlobFilteringControl(WizardControl wizard)
        {
            _wizard = wizard;
            Confidence = 100;
            MaxBlobHeight = 0;
            MinBlobHeight = 0;
            MaxBlobWidth = 0;
            MinBlobWidth = 0;
            DataContext = this;
            InitializeComponent();

            // value starts as the zone's value and is replaced by each blob's value in turn, so
            // the last blob's value wins when a document zone exists.
            string mask = "";
            string value = wizard.Zone.Value;
            if (wizard.Zone.DocZone!=null)
            {
                CaptureOptions options = new CaptureOptions();
                wizard.Zone.DocZone.GetChildren(options);

                foreach(Blob blob in options.Blobs)
                    value = blob.Value;
            }
            if (!String.IsNullOrEmpty(value))
            {
                // Each character becomes a mask class: a letter becomes A, a digit becomes 9 and
                // anything else becomes X. For example, AB-12 gives AAX99.
                for (int i = 0; i < value.Length; i++)
                {
                    if (Char.IsLetter(value[i]))
                        mask += "A";
                    else if (Char.IsNumber(value[i]))
                        mask += "9";
                    else
                        mask += "X";
                }
            }
            Mask.Mask = mask;
            Indexes.Add(Babl.GetString("None"));
            Indexes.Add(Babl.GetString("First"));
            Indexes.Add(Babl.GetString("Last"));
            Indexes.Add(Babl.GetString("Other"));
            cbxIndex.ItemsSource = Indexes;
            // None is selected by default, so no index test is added unless the choice changes.
            cbxIndex.SelectedIndex =0;
            Positions.Add(Babl.GetString("None"));
            Positions.Add(Babl.GetString("Top")); 
            Positions.Add(Babl.GetString("Left")); 
            Positions.Add(Babl.GetString("Right")); 
            Positions.Add(Babl.GetString("Bottom"));
            cbxPosition.ItemsSource = Positions;
            cbxPosition.SelectedIndex =0;
            UpdateControls();
        }

        private void UpdateControls()
        {
            // The explicit index box is shown only for Other, at position 3.
            ctlIndex.Visibility =  cbxIndex.SelectedIndex == 3 ? Visibility.Visible : Visibility.Collapsed;
        }

        private void cbxIndex_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            UpdateControls();
        }

        public override bool CanFinish()
        {
            return IsValid();
        }

        public override bool CanNext()
        {
            return IsValid();
        }

        public override bool IsValid()
        {
            // Validity depends only on the mask control's error state; no other field is checked
            // here.
            return !Mask.HasError;
        }

        public override bool Validate()
        {
            if (Project.Current == null)
                return false;

            // Each test is preceded by && once the expression is non-empty; if nothing is chosen,
            // the expression stays empty.
            string expression = "";

            if (!String.IsNullOrEmpty(Mask.Mask))
            {
                // Double quotes in the mask become apostrophes so they cannot end the quoted
                // literal; e.g. mask 99 yields Blob ^= "99".
                string mask = Mask.Mask.Replace("\"", "'");
                expression = "Blob ^= \"" + mask + "\"";
            }

            if (Confidence != 100)
            {
                if (!String.IsNullOrEmpty(expression))
                    expression += " && ";
                expression += "Blob.Confidence > " + Confidence;
            }
                
            // First tests index 0, Last tests Blob.Count -1 and Other uses the number in the index
            // box.
            if (cbxIndex.SelectedIndex == 1)
            {
                if (!String.IsNullOrEmpty(expression))
                    expression += " && ";
                expression += "Blob.Index == 0";
            }

            if (cbxIndex.SelectedIndex == 2)
            {
                if (!String.IsNullOrEmpty(expression))
                    expression += " && ";
                expression += "Blob.Index == Blob.Count -1";
            }

            if (cbxIndex.SelectedIndex == 3)
            {
                if (!String.IsNullOrEmpty(expression))
                    expression += " && ";
                expression += "Blob.Index == " + ctlIndex.Value;
            }

            // Positions compare the blob with the image's middle: Top and Bottom use half the
            // height, and Left and Right use half the width.
            if (cbxPosition.SelectedIndex == 1)
            {
                if (!String.IsNullOrEmpty(expression))
                    expression += " && ";
                expression += "Blob.Top < Image.Height / 2";
            }

            if (cbxPosition.SelectedIndex == 2)
            {
                if (!String.IsNullOrEmpty(expression))
                    expression += " && ";
                expression += "Blob.Left < Image.Width / 2";
            }

            if (cbxPosition.SelectedIndex == 3)
            {
                if (!String.IsNullOrEmpty(expression))
                    expression += " && ";
                expression += "Blob.Right > Image.Width / 2";
            }

            if (cbxPosition.SelectedIndex == 4)
            {
                if (!String.IsNullOrEmpty(expression))
                    expression += " && ";
                expression += "Blob.Bottom > Image.Height / 2";
            }

            if (MinBlobWidth > 0)
            {
                if (!String.IsNullOrEmpty(expression))
                    expression += " && ";
                expression += "Blob.Width >= " + MinBlobWidth;
            }

            // A minimum of 10 with a maximum of 5 gives only Blob.Width >= 10; a minimum of 0 with
            // a maximum of 50 gives only Blob.Width <= 50.
            if (MaxBlobWidth > 0 && MaxBlobWidth > MinBlobWidth)
            {
                if (!String.IsNullOrEmpty(expression))
                    expression += " && ";
                expression += "Blob.Width <= " + MaxBlobWidth;
            }


            if (MinBlobHeight > 0)
            {
                if (!String.IsNullOrEmpty(expression))
                    expression += " && ";
                expression += "Blob.Height >= " + MinBlobHeight;
            }

            if (MaxBlobHeight > 0 && MaxBlobHeight > MinBlobHeight)
            {
                if (!String.IsNullOrEmpty(expression))
                    expression += " && ";
                expression += "Blob.Height <= " + MaxBlobHeight;
            }

            // The zone's condition is replaced, not extended, and the same object becomes the
            // wizard's ExpressionBase.
            _wizard.ExpressionBase = _wizard.Zone.Condition = new BooleanExpression(expression);

            return true;
        }
    }
}
