/*
 * Proposes and checks a name for saving a project under a new name. The constructor starts from
 * the project's display name and bumps a trailing digit until Project.IsValidName accepts the
 * result. Each DisplayName assignment revalidates the name and updates the error icon and text.
 */
using IPSxCore;
using IPSxServiceApi;
using System;
using System.Drawing.Imaging;
using System.Windows;
using System.Windows.Controls;
using System.Text.RegularExpressions;


namespace IPSxControls
{
	/// <summary>
	/// Interaction logic for SaveAsControl.xaml
	/// </summary>
	public partial class SaveAsControl : EditableControl
	{
		public string displayName;
		public string ErrorMessage;
		public bool onError = false;

		public SaveAsControl(Project project)
		{
			InitializeComponent();

			DisplayName = project.DisplayName.Clone() as String;

			Regex regex = new Regex(@"[0-9]+");
			String Suffix = DisplayName.Substring(DisplayName.Length - 1);
			Match number = regex.Match(Suffix);

			// A name that does not end in a digit gets "1" appended.
			if (!number.Success)
				DisplayName += 1;

			// Only the last character is incremented: "Plan9" becomes "Plan10", and a further pass
			// turns "Plan10" into "Plan11".
			while (!IsValid())
			{
				Suffix = DisplayName.Substring(DisplayName.Length - 1);
				DisplayName = DisplayName.Substring(0, displayName.Length - (1));
				DisplayName = DisplayName + (int.Parse(Suffix) + 1);
			}
			DataContext = this;
		}
		public string DisplayName
		{
			get { return displayName; }
			set
			{ displayName = value;
				IsValid();
			}
		}

		private new void refresh()
		{
			imgNameInvalid.ToolTip = ErrorMessage;
			TxtInvalid.Text = ErrorMessage;
			imgNameInvalid.Visibility = onError ? Visibility.Visible : Visibility.Collapsed;
		}

		public override bool IsValid()
		{
			bool currentIsValid = Project.IsValidName(DisplayName, out ErrorMessage);
			onError = !currentIsValid;
			refresh();
			return currentIsValid;
		}
	}
}
