/*
 * Lets the user choose the condition that splits pages into documents in the wizard. The
 * constructor offers the page-type choice only when the project has pages and the extracted-data
 * choice only when its operations expose variables. It checks every page by default.
 * UpdateControls shows the per-file, per-folder and count inputs to match the project and the
 * Counter box. Validate clears the wizard's condition and passes SetCondition the text for each
 * checked option. Next calls the wizard's page-type or extracted-data separation setup with false.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using IPSxControls;
using IPSxServiceApi;

namespace IPSxDesigner
{
	/// <summary>
	/// Interaction logic for AddDocumentTypeConditionControl.xaml
	/// </summary>
	public partial class AddDocumentTypeConditionControl : WizardPageControl
	{
		private readonly WizardControl _wizard;

		public AddDocumentTypeConditionControl(WizardControl wizard)
		{
			_wizard = wizard;
			DataContext = this;
			InitializeComponent();

			List<PageDefinition> pages = new List<PageDefinition>();
			if (Project.Current != null)
				Project.Current.GetPages(ref pages);
				
			PageType.Visibility = Helper.GetVisibility(pages.Count > 0);
			ExtractData.Visibility = Helper.GetVisibility(Project.Current != null && Project.Current.GetVariablesFromOperations().Count>0);

			EveryPage.IsChecked = true;
			UpdateControls();
		}

		private void UpdateControls()
		{
			var scanFromFile = Project.Current != null && Project.Current.ScanFromFiles;
			EveryFile.Visibility = EveryFolder.Visibility = Helper.GetVisibility(scanFromFile);

			Count.Visibility = Helper.GetVisibility(Counter.IsChecked == true);
		}

		public override bool Next()
		{
			if (PageType.IsChecked == true)
                _wizard.AddSeparationBasedOnPageType(false);
			if (ExtractData.IsChecked == true)
				_wizard.AddSeparationBasedOnExtractData(false);
			return true;
		}

		public override bool CanNext()
		{
			// Moving on is allowed only when one of the two choices that Next acts on is checked.
			return PageType.IsChecked == true || ExtractData.IsChecked == true;
		}

		public override bool IsValid()
		{
			if (Project.Current == null)
				return false;

			// Any single checked option is enough, but with no current project nothing is valid.
			return Counter.IsChecked == true 
				|| PageType.IsChecked == true 
				|| BlankPage.IsChecked == true 
				|| EveryFile.IsChecked == true 
				|| EveryPage.IsChecked == true 
				|| EveryFolder.IsChecked == true
				|| ExtractData.IsChecked == true;
		}

		public override bool Validate()
		{
			if (Project.Current == null)
				return false;

			_wizard.Condition = null;

			// Each checked option calls SetCondition in this order. Counter builds its text from
			// Count.Value, so a count of 3 gives "Page.Count > 3".
			if (EveryPage.IsChecked == true)
				_wizard.SetCondition("Page.Index > 0");
			if (EveryFile.IsChecked == true)
				_wizard.SetCondition("Input.PageIndex == 1");
			if (EveryFolder.IsChecked == true)
				_wizard.SetCondition("Input.Folder != Input.Folder.LastValue");
			if (Counter.IsChecked == true)
				_wizard.SetCondition("Page.Count > " + Count.Value);
			if (BlankPage.IsChecked == true)
				_wizard.SetCondition("Page.IsBlank");

			return true;
		}

		private void Counter_Click(object sender, RoutedEventArgs e)
		{
			UpdateControls();
		}
	}
}
