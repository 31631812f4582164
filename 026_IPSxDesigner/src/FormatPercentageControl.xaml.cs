/*
 * Wizard page that picks a culture, a number of decimal digits and a negative-number pattern for a
 * field, and writes them onto the wizard's field descriptor. The constructor first takes values
 * from the global formatting culture, then overrides them from the descriptor's culture, and
 * preselects the matching culture in the combo box. Each edit handler stores the new value and
 * rebuilds the five negative-pattern previews. Validate copies the culture, digits and pattern
 * back onto the descriptor.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Linq;
using System.Windows.Controls;
using IPSx.Api;
using IPSx.Api.Base;
using IPSxControls;
using IPSxCore;
using IPSxServiceApi;

namespace IPSxDesigner
{
    /// <summary>
    /// Wizard page for selecting the percentage format
    /// </summary>
    public partial class FormatPercentageControl : WizardPageControl
    {
        private readonly WizardControl wizard;
        private Culture culture;
        private Culture[] cultures;
        private int decimalDigits;
        private string decimalSeparator = ",";
        private string groupSeparator = ".";
        private readonly ObservableCollection<string> numberNegativePatterns = new ObservableCollection<string>();
        private int numberNegativePattern;

        public Culture Culture
        {
            get { return culture; }
            set
            {
                culture = value;
                OnPropertyChanged();
            }
        }
        public IEnumerable<Culture> Cultures
        {
            get
            {
                if (cultures == null)
                {
                    // Built on first access and then cached, so the bindings and the constructor's
                    // lookup all see the same Culture instances. Neutral cultures are dropped and
                    // the rest are sorted by English name.
                    cultures = CultureInfo.GetCultures(CultureTypes.SpecificCultures | CultureTypes.InstalledWin32Cultures)
                        .Where(ci => !ci.IsNeutralCulture) // filter culture not neutral cultures (exs : do, es)
                        .OrderBy(c=> c.EnglishName) // order byEnglish name 
                        .Select(ci => new Culture(ci.Name, ci))
                        .ToArray();
                }
                return cultures;
            }
        }

        public int DecimalDigits
        {
            get { return decimalDigits; }
            set
            {
                decimalDigits = value; 
                OnPropertyChanged();
            }
        }
        public string DecimalSeparator
        {
            get { return decimalSeparator; }
            set
            {
                decimalSeparator = value; 
                OnPropertyChanged();
            }
        }
        public string GroupSeparator
        {
            get { return groupSeparator; }
            set
            {
                groupSeparator = value; 
                OnPropertyChanged();
            }
        }
        public ObservableCollection<string> NumberNegativePatterns => numberNegativePatterns;
        public int NumberNegativePattern
        {
            get { return numberNegativePattern; }
            set
            {
                numberNegativePattern = value; 
                OnPropertyChanged();
            }
        }

        public FormatPercentageControl(WizardControl wizard)
        {
            // Starting values come from the global formatting culture. The decimal and group
            // separators keep these values even when the field already has a culture.
            var formatCulture = new CultureInfo(IPSxGlobal.Instance.FormattingCulture.Name);
            groupSeparator = formatCulture.NumberFormat.NumberGroupSeparator;
            decimalDigits = formatCulture.NumberFormat.NumberDecimalDigits;
            decimalSeparator = formatCulture.NumberFormat.NumberDecimalSeparator;
            numberNegativePattern = formatCulture.NumberFormat.NumberNegativePattern;

            if (wizard.FieldDescriptor != null)
            {
                // A descriptor without a culture gets one built from the current project's culture
                // code, so the two lines below always have a culture to read.
                if (wizard.FieldDescriptor.Culture == null)
                    wizard.FieldDescriptor.Culture = new Culture(Project.Current.Culture.Code);

                culture = wizard.FieldDescriptor.Culture;
                decimalDigits = culture.DecimalDigits;
                numberNegativePattern = culture.NumberNegativePattern;
            }

            this.wizard = wizard;
            DataContext = this;
            InitializeComponent();

            // Preselects the first entry whose code matches the field culture. Changing
            // SelectedItem in WPF raises SelectionChanged, whose handler replaces culture with
            // that list entry and rebuilds the previews.
            foreach (var item in Cultures)
            {
                if (culture != null && item.Code.Equals(culture.Code))
                {
                    cbxCulture.SelectedItem = item;
                    return;
                }
            }
        }

        private void DecimalDigitsChanged(object sender, System.Windows.RoutedPropertyChangedEventArgs<double> e)
        {
            // The spinner reports a double, and the cast truncates it, so 2.0 becomes 2.
            decimalDigits = (int)(sender as NumericUpDown).Value;
            updatePatterns();
        }
        private void DecimalSeparatorChanged(object sender, TextChangedEventArgs e)
        {
            decimalSeparator = (sender as TextBox).Text;
            updatePatterns();
        }
        private void GroupSeparatorChanged(object sender, TextChangedEventArgs e)
        {
            groupSeparator = (sender as TextBox).Text;
            updatePatterns();
        }
        private void cbxCulture_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // If nothing is selected, or the selection is not a Culture, culture becomes null and
            // updatePatterns then does nothing.
            culture = ((ComboBox)sender).SelectedItem as Culture;
            updatePatterns();
        }
        private void updatePatterns()
        {
            if (culture == null) return;
            // The chosen pattern is saved before Clear and reassigned afterwards. The reassignment
            // raises a change notification, so the selection points at an entry of the rebuilt
            // list.
            var oldSelectedValue = numberNegativePattern;
            numberNegativePatterns.Clear();
            // Builds one preview for each negative pattern 0 to 4 by formatting -1234 with the N
            // specifier. For en-US with 2 digits, pattern 0 gives (1,234.00) and pattern 1 gives
            // -1,234.00, so each list index equals its pattern number.
            for (int i = 0; i < 5; i++)
            {
                // A CultureInfo created by name has a writable NumberFormat, so these changes
                // leave the cached culture's Info untouched.
                var formatCulture = new CultureInfo(culture.Info.Name);
                formatCulture.NumberFormat.NumberDecimalDigits = DecimalDigits;
                formatCulture.NumberFormat.NumberNegativePattern = i;
                numberNegativePatterns.Add(string.Format(formatCulture, "{0:N}", -1234));
            }
            OnPropertyChanged("NumberNegativePatterns");
            NumberNegativePattern = oldSelectedValue;
        }

        public override bool CanNext()
        {
            // Next is never offered from this page.
            return false;
        }
        public override bool Validate()
        {
            if (Project.Current == null) return false;
            if (wizard.FieldDescriptor == null) return false;

            // The descriptor takes the selected culture, and the digits and pattern are then
            // written onto that same object.
            wizard.FieldDescriptor.Culture = culture;
            culture.DecimalDigits = decimalDigits;
            culture.NumberNegativePattern = numberNegativePattern;

            return true;
        }
    }
}
