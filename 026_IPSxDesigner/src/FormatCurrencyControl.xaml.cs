/*
 * A wizard page for setting currency formatting on the wizard's field descriptor: a culture,
 * decimal digits, a currency symbol and the negative and positive currency patterns, with a
 * preview of each pattern. The constructor takes defaults from the global formatting culture, then
 * overrides digits, symbol and pattern indexes from the descriptor's culture, creating that
 * culture from the project culture code if it is missing. Each control handler stores its value in
 * a backing field and calls updatePatterns, which rebuilds both preview lists while keeping the
 * chosen pattern indexes. Validate copies the edited values into the culture and attaches it to
 * the descriptor.
 */
using IPSxControls;
using IPSxCore;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace IPSxDesigner
{
	public partial class FormatCurrencyControl : WizardPageControl
	{
		private WizardControl wizard;
		private Culture culture;

		public Culture Culture
		{
			get { return culture; }
			set
			{
				culture = value;
				OnPropertyChanged("Culture");
			}
		}

		/// <summary>
		/// Built on first access and cached for the life of the control: specific and installed
		/// Win32 cultures, minus neutral ones, sorted by English name, each wrapped in a new
		/// Culture keyed by its name.
		/// </summary>
		private Culture[] cultures = null;
		public IEnumerable<Culture> Cultures
		{
			get
			{
				if (cultures == null)
				{
					cultures = (
					from ci in CultureInfo.GetCultures(CultureTypes.SpecificCultures | CultureTypes.InstalledWin32Cultures)
					where !ci.IsNeutralCulture
					orderby ci.EnglishName
					select new Culture(ci.Name, ci)).ToArray();
				}

				return cultures;
			}
		}

		private int decimalDigits = 0;
		public int DecimalDigits
		{
			get { return decimalDigits; }
			set
			{
				decimalDigits = value;
				OnPropertyChanged("DecimalDigits");
			}
		}

		private string decimalSeparator = ",";
		public string DecimalSeparator
		{
			get { return decimalSeparator; }
			set
			{
				decimalSeparator = value;
				OnPropertyChanged("DecimalSeparator");
				
			}
		}

		private string groupSeparator = ".";
		public string GroupSeparator
		{
			get { return groupSeparator; }
			set
			{
				groupSeparator = value;
				OnPropertyChanged("GroupSeparator");
			}
		}

		private string currencySymbol = "";
		public string CurrencySymbol
		{
			get { return currencySymbol; }
			set
			{
				currencySymbol = value;
				OnPropertyChanged("CurrencySymbol");
			}
		}

		/// <summary>
		/// Position i holds -1234 formatted with negative pattern i, so an index into this list is
		/// a pattern number.
		/// </summary>
		private ObservableCollection<string> currencyNegativePatterns = new ObservableCollection<string>();
		public ObservableCollection<string> CurrencyNegativePatterns
		{
			get { return currencyNegativePatterns; }
		}

		private int currencyNegativePattern = 0;

		public int CurrencyNegativePattern
		{
			get { return currencyNegativePattern; }
			set
			{
				currencyNegativePattern = value;
				OnPropertyChanged("CurrencyNegativePattern");
			}
		}

		private ObservableCollection<string> currencyPositivePatterns = new ObservableCollection<string>();
		public ObservableCollection<string> CurrencyPositivePatterns
		{
			get { return currencyPositivePatterns; }
		}

		private int currencyPositivePattern = 0;

		public int CurrencyPositivePattern
		{
			get { return currencyPositivePattern; }
			set
			{
				currencyPositivePattern = value;
				OnPropertyChanged("CurrencyPositivePattern");
			}
		}

		public FormatCurrencyControl(WizardControl wizard)
		{
			// The constructor assigns backing fields directly rather than through the properties,
			// so no change notifications are raised before the bindings exist.
			var global = new CultureInfo(IPSx.Api.IPSxGlobal.Instance.FormattingCulture.Name);

			groupSeparator = global.NumberFormat.NumberGroupSeparator;
			decimalDigits = global.NumberFormat.NumberDecimalDigits;
			decimalSeparator = global.NumberFormat.NumberDecimalSeparator;
			currencySymbol = global.NumberFormat.CurrencySymbol;
			currencyNegativePattern = global.NumberFormat.CurrencyNegativePattern;
			currencyPositivePattern = global.NumberFormat.CurrencyPositivePattern;

			if (wizard.FieldDescriptor != null)
			{
				// A descriptor without a culture gets one built from the project culture code, so
				// this page and Validate edit the same object.
				if (wizard.FieldDescriptor.Culture == null)
					wizard.FieldDescriptor.Culture = new Culture(IPSxServiceApi.Project.Current.Culture.Code);
				culture = wizard.FieldDescriptor.Culture;

				decimalDigits = culture.DecimalDigits;
				currencySymbol = culture.CurrencySymbol;
				currencyNegativePattern = culture.CurrencyNegativePattern;
				currencyPositivePattern = culture.CurrencyPositivePattern;
			}

			this.wizard = wizard;
			// DataContext is set before InitializeComponent so the XAML bindings resolve against
			// this control's properties as they are created.
			this.DataContext = this;
			InitializeComponent();

			// Codes are compared case-sensitively here, unlike the case-insensitive check in
			// cbxCulture_SelectionChanged; if no code matches, nothing is selected.
			foreach (var c in Cultures)
				if (culture != null && c.Code.Equals(culture.Code))
				{
					cbxCulture.SelectedItem = c;
					break;
				}
		}

		/// <summary>
		/// The up-down value is a double and the cast truncates, so 2.7 becomes 2 digits.
		/// </summary>
		private void DecimalDigitsChanged(object sender, RoutedPropertyChangedEventArgs<Double> e)
		{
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

		private void CurrencySymbolChanged(object sender, TextChangedEventArgs e)
		{
			currencySymbol = (sender as TextBox).Text;
			updatePatterns();
		}

		/// <summary>
		/// Only the symbol and the digit count come from this page; each sample takes its grouping
		/// and decimal marks from the selected culture. For de-DE with symbol "€" and 2 digits,
		/// pattern 8 turns -1234 into "-1.234,00 €". The chosen index is saved before Clear and
		/// assigned back through the property afterwards, so the selection is restored once the
		/// list is rebuilt.
		/// </summary>
		private void updatePatterns()
		{
			if (culture == null)
				return;
			int cnp = currencyNegativePattern;
			currencyNegativePatterns.Clear();
			// Each pass starts from a fresh CultureInfo so that only the pattern number changes
			// between samples.
			for (int i = 0; i < 16; i++)
			{
				CultureInfo ci = new CultureInfo(culture.Info.Name);

				ci.NumberFormat.CurrencySymbol = currencySymbol;
				ci.NumberFormat.CurrencyDecimalDigits= DecimalDigits;
				ci.NumberFormat.CurrencyNegativePattern = i;
				currencyNegativePatterns.Add(string.Format(ci, "{0:C}", -1234));
			}

			OnPropertyChanged("CurrencyNegativePatterns");
			CurrencyNegativePattern = cnp;
			
			int cpp = currencyPositivePattern;
			currencyPositivePatterns.Clear();
			for (int i = 0; i < 4; i++)
			{
				CultureInfo ci = new CultureInfo(culture.Info.Name);

				ci.NumberFormat.CurrencySymbol = currencySymbol;
				ci.NumberFormat.CurrencyDecimalDigits = DecimalDigits;
				ci.NumberFormat.CurrencyPositivePattern = i;
				currencyPositivePatterns.Add(string.Format(ci, "{0:C}", 1234));
			}

			OnPropertyChanged("CurrencyPositivePatterns");
			CurrencyPositivePattern = cpp;

			// The handlers set currencySymbol directly, so the symbol's notification is raised
			// here instead.
			OnPropertyChanged("CurrencySymbol");
		}

		/// <summary>
		/// The symbol is reset to the new culture's own symbol only when the code differs, ignoring
		/// case. Reselecting the same culture, as the constructor does, keeps a custom symbol.
		/// Afterwards culture refers to the list's Culture object, not the one the descriptor held.
		/// </summary>
		private void cbxCulture_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			Culture c = ((ComboBox)sender).SelectedItem as Culture;
			if (culture == null || !c.Code.Equals(culture.Code, StringComparison.InvariantCultureIgnoreCase))
				currencySymbol = c.CurrencySymbol;
			culture = c;

			updatePatterns();
		}

		public override bool CanNext()
		{
			return false;
		}

		/// <summary>
		/// Returns false when there is no current project or no descriptor. Otherwise it attaches
		/// culture to the descriptor and writes the page's digits, symbol and both pattern indexes
		/// into that object.
		/// </summary>
		public override bool Validate()
		{
			if (IPSxServiceApi.Project.Current == null)
				return false;

			if (wizard.FieldDescriptor == null)
				return false;

			wizard.FieldDescriptor.Culture = culture;
			culture.DecimalDigits = decimalDigits;
			culture.CurrencySymbol = currencySymbol;
			culture.CurrencyNegativePattern = currencyNegativePattern;
			culture.CurrencyPositivePattern = currencyPositivePattern;

			return true;
		}
	}
}
