/*
 * A wizard page for choosing a culture and a date/time format string, with a sample of the current
 * time formatted by that string. The constructor binds the pattern combo to a suggestion list and
 * takes the descriptor's culture, creating it from the project culture code if it is missing. It
 * then loads that culture's suggestions and restores the saved pattern. Typing or choosing a
 * pattern re-renders the sample; a string that throws FormatException clears isValid, which
 * IsValid reports. Validate writes the culture and the combo text back to the descriptor.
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
using WPFLocalizeExtension.Engine;

namespace IPSxDesigner
{
	public partial class FormatDateTimeControl : WizardPageControl
	{
		private WizardControl wizard;
		private Culture culture;
		private Culture[] cultures;
		/// <summary>
		/// Starts true and turns false only after formatting the sample throws FormatException; the
		/// next successful format sets it back to true.
		/// </summary>
		private bool isValid = true;

		public Culture Culture
		{
			get { return culture; }
			set
			{
				culture = value;
				OnPropertyChanged("Culture");
			}
		}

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

		private ObservableCollection<string> dateTimePatterns = new ObservableCollection<string>();
		public ObservableCollection<string> DateTimePatterns
		{
			get { return dateTimePatterns; }
		}

		private string dateTimePattern;
		public string DateTimePattern
		{
			get { return dateTimePattern; }
			set
			{
				dateTimePattern = value;
				OnPropertyChanged("DateTimePattern");
			}
		}

		private string dateTimeSample;
		public string DateTimeSample
		{
			get { return dateTimeSample; }
			set
			{
				dateTimeSample = value;
				OnPropertyChanged("DateTimeSample");
			}
		}

		public FormatDateTimeControl(WizardControl wizard)
		{
			this.wizard = wizard;

			this.DataContext = this;
			InitializeComponent();

			// The ItemsSource is set in code after InitializeComponent, because the combo exists
			// only from then on.
			cbxDateTimePattern.ItemsSource = dateTimePatterns;

			if (wizard.FieldDescriptor != null)
			{
				if (wizard.FieldDescriptor.Culture == null)
					wizard.FieldDescriptor.Culture = new Culture(IPSxServiceApi.Project.Current.Culture.Code);
				culture = wizard.FieldDescriptor.Culture;
                
				// A culture with no Info gets no suggestions, and its saved pattern is not put
				// into the combo.
				if (culture.Info != null)
				{
					updatePatterns(culture.Info);
					cbxDateTimePattern.Text = culture.DateTimePattern;
				}
            }

            foreach (var c in Cultures)
				if (culture != null && c.Code.Equals(culture.Code))
				{
					cbxCulture.SelectedItem = c;
					break;
				}
		}
		/// <summary>
		/// Short-date ('d') patterns are added first, then general short-time ('g') patterns; for
		/// en-US the first entry is "M/d/yyyy".
		/// </summary>
		private void updatePatterns(CultureInfo ci)
		{
			DateTimePatterns.Clear();
			var patterns = ci.DateTimeFormat.GetAllDateTimePatterns('d');
			foreach(var p in patterns)
				DateTimePatterns.Add(p);

			patterns = ci.DateTimeFormat.GetAllDateTimePatterns('g');
			foreach (var p in patterns)
				DateTimePatterns.Add(p);
		}

		/// <summary>
		/// DateTime.ToString(string) uses the current thread culture, so month and day names in the
		/// sample follow the thread culture, not the selected one. A null or empty pattern falls
		/// back to the general format, while an unknown single-letter specifier such as "q" throws.
		/// </summary>
		private void updatePatterns()
		{
			try
			{
				DateTimeSample = DateTime.Now.ToString(DateTimePattern);
                isValid = true;
            }
			catch (FormatException) {
				isValid = false;
				DateTimeSample = Babl.GetString("InvalidFormat");
			}
		}

		private void DateTimePattern_TextChanged(object sender, TextChangedEventArgs e)
		{
			DateTimePattern = (sender as ComboBox).Text;
			updatePatterns();
		}
        
		/// <summary>
		/// SelectedItem is null when typed text matches no entry or the list is cleared;
		/// TextChanged covers those cases.
		/// </summary>
		private void DateTimePattern_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			if ((sender as ComboBox).SelectedItem != null)
			{
				DateTimePattern = (sender as ComboBox).SelectedItem as string;
				updatePatterns();
			}
		}

		/// <summary>
		/// Suggestions are reloaded only on the first selection or for a different code, ignoring
		/// case. The first suggestion then replaces the combo text, while reselecting the same
		/// culture keeps a typed pattern.
		/// </summary>
		private void cbxCulture_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			Culture c = ((ComboBox)sender).SelectedItem as Culture;
			if (culture == null || !c.Code.Equals(culture.Code, StringComparison.InvariantCultureIgnoreCase))
			{
				updatePatterns(c.Info);
				if (DateTimePatterns.Count > 0)
					cbxDateTimePattern.Text = DateTimePatterns[0];
			}
			culture = c;

			updatePatterns();
		}

		public override bool CanNext()
		{
			return false;
		}

		public override bool IsValid()
		{
			return isValid;
        }

		/// <summary>
		/// Returns false when there is no current project or no descriptor. Otherwise it attaches
		/// culture and stores the combo's text as its pattern.
		/// </summary>
		public override bool Validate()
		{
			if (IPSxServiceApi.Project.Current == null)
				return false;

			if (wizard.FieldDescriptor == null)
				return false;

			wizard.FieldDescriptor.Culture = culture;
			culture.DateTimePattern = cbxDateTimePattern.Text;

			return true;
		}
	}
}
