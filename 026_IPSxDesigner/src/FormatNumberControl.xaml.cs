/*
 * A wizard page for choosing a culture, a decimal digit count and a negative number pattern, with
 * a preview of each pattern applied to -1234. The constructor seeds fields from the global
 * formatting culture and starts with a Culture wrapping it. If the wizard has a field descriptor,
 * that descriptor's culture replaces it, created from the project culture code if it is missing.
 * The digit handler and culture selection call updatePatterns, which rebuilds the preview list and
 * keeps the chosen index. Validate writes the digits and pattern into the culture and attaches it
 * to the descriptor.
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
	public partial class FormatNumberControl : WizardPageControl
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

		private int decimalDigits;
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

		/// <summary>
		/// Position i holds -1234 formatted with number negative pattern i, so an index into this
		/// list is a pattern number.
		/// </summary>
		private ObservableCollection<string> numberNegativePatterns = new ObservableCollection<string>();
		public ObservableCollection<string> NumberNegativePatterns
		{
			get { return numberNegativePatterns; }
		}

		private int numberNegativePattern;

		public int NumberNegativePattern
		{
			get { return numberNegativePattern; }
			set
			{
				numberNegativePattern = value;
				OnPropertyChanged("NumberNegativePattern");
			}
		}

		public FormatNumberControl(WizardControl wizard)
		{
			var global = new CultureInfo(IPSx.Api.IPSxGlobal.Instance.FormattingCulture.Name);

			groupSeparator = global.NumberFormat.NumberGroupSeparator;
			decimalDigits = global.NumberFormat.NumberDecimalDigits;
			decimalSeparator = global.NumberFormat.NumberDecimalSeparator;
			numberNegativePattern = global.NumberFormat.NumberNegativePattern;
			// With this default, culture is set even when there is no descriptor, so the loop
			// below and updatePatterns need no null check.
			culture = new Culture(global.Name, global);

			if (wizard.FieldDescriptor != null)
			{
				if (wizard.FieldDescriptor.Culture == null)
					wizard.FieldDescriptor.Culture = new Culture(IPSxServiceApi.Project.Current.Culture.Code);
				culture = wizard.FieldDescriptor.Culture;
				
				decimalDigits = culture.DecimalDigits;
				numberNegativePattern = culture.NumberNegativePattern;
			}

			this.wizard = wizard;
			this.DataContext = this;
			InitializeComponent();

			// Codes are compared case-sensitively; if none matches, nothing is selected.
			foreach (var c in Cultures)
				if (c.Code.Equals(culture.Code))
				{
					cbxCulture.SelectedItem = c;
					break;
				}
		}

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

		/// <summary>
		/// Only the digit count comes from this page; separators come from the selected culture.
		/// For en-US with 2 digits, pattern 0 gives "(1,234.00)" and pattern 1 gives "-1,234.00".
		/// The chosen index is saved before Clear and reassigned through the property, so the
		/// selection survives the rebuild.
		/// </summary>
		private void updatePatterns()
		{
			int nnp = numberNegativePattern;
			numberNegativePatterns.Clear();
			
			for (int i = 0; i < 5; i++)
			{
				CultureInfo ci = new CultureInfo(culture.Info.Name);
				ci.NumberFormat.NumberDecimalDigits = DecimalDigits;
				ci.NumberFormat.NumberNegativePattern = i;
				numberNegativePatterns.Add(string.Format(ci, "{0:N}", -1234));
			}

			OnPropertyChanged("NumberNegativePatterns");
			NumberNegativePattern = nnp;
		}

		/// <summary>
		/// Unlike the currency page, nothing here depends on whether the code changed, so the
		/// selected Culture object simply replaces the current one.
		/// </summary>
		private void cbxCulture_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			culture = ((ComboBox)sender).SelectedItem as Culture;

			updatePatterns();
		}

		public override bool CanNext()
		{
			return false;
		}

		/// <summary>
		/// Returns false when there is no current project or no descriptor. Otherwise it attaches
		/// culture to the descriptor and writes the page's digits and negative pattern into it.
		/// </summary>
		public override bool Validate()
		{
			if (IPSxServiceApi.Project.Current == null)
				return false;

			if (wizard.FieldDescriptor == null)
				return false;

			wizard.FieldDescriptor.Culture = culture;
			culture.DecimalDigits = decimalDigits;
			culture.NumberNegativePattern = numberNegativePattern;

			return true;
		}
	}
}
