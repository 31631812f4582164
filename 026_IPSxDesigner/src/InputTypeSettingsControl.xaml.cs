/*
 * Settings panel that puts a caller-supplied element in its general tab and edits rotation, line
 * removal and stamp position on the current project's image operations. Each combo box maps its
 * selected index by position to an enum value or a stored string. BeginEdit copies the
 * ImageOperations values into the combos, and EndEdit copies the selections back. The static
 * ShowDialog builds a new control and hosts it in a ContentDialog.
 */
using System;
using System.Collections.ObjectModel;
using IPSxCore;
using System.Windows.Media.Imaging;
using System.Windows;
using System.Windows.Controls;
using IPSxCore.Expression;
using IPSxPlugin;
using IPSxServiceApi;
using IPSxControls;
using IPSxManager;
using WPFLocalizeExtension.Engine;

namespace IPSxDesigner
{
    public partial class InputTypeSettingsControl
    {
        /// <summary>
        /// Taken from Project.Current once, in the constructor, so it keeps pointing at that
        /// project's operations; when null, BeginEdit and EndEdit do nothing.
        /// </summary>
        readonly ImageOperations _operations;

        public InputTypeSettingsControl(FrameworkElement element)
        {
            InitializeComponent();

            DataContext = Project.Current;
            _operations = Project.Current.ImageOperations;

            tabGeneralities.Content = element;
            

            // Item order matters: indexes 0 to 4 stand for None, 90, 180, 270 and Auto in
            // BeginEdit and EndEdit. Only the first and last labels are localized.
            cbxRotation.ItemsSource = new ObservableCollection<string>
                                         {
                                             Babl.GetString("None")
                                             ,"90"
                                             ,"180"
                                             ,"270"
                                             ,Babl.GetString("Auto")
                                         };
            // Indexes 0 to 3 stand for None, Vertical, Horizontal and Both, in that order, in both
            // BeginEdit and EndEdit.
            cbxLineRemoval.ItemsSource = new ObservableCollection<string>
                                         {
                                             Babl.GetString("None"),
                                             Babl.GetString("Vertical"),
                                             Babl.GetString("Horizontal"),
                                             Babl.GetString("Both")
                                         };

            // Only the labels are localized; indexes 0 to 2 are stored as the fixed strings
            // "None", "Top" and "Bottom".
            cbxStampPosition.ItemsSource = new ObservableCollection<string>
                                               {
                                                   Babl.GetString("NoneMasc"),
                                                   Babl.GetString("Top"),
                                                   Babl.GetString("Bottom")
                                               };
        }

        public override void BeginEdit()
        {
            if (_operations == null) return;
            // A rotation outside these five values matches no branch and leaves the current
            // selection as it is.
            if (_operations.Rotation == ImageOperations.RotationEnum.None)
                cbxRotation.SelectedIndex = 0;
            else if (_operations.Rotation == ImageOperations.RotationEnum.Rotation90)
                cbxRotation.SelectedIndex = 1;
            else if (_operations.Rotation == ImageOperations.RotationEnum.Rotation180)
                cbxRotation.SelectedIndex = 2;
            else if (_operations.Rotation == ImageOperations.RotationEnum.Rotation270)
                cbxRotation.SelectedIndex = 3;
            else if (_operations.Rotation == ImageOperations.RotationEnum.Auto)
                cbxRotation.SelectedIndex = 4;

            if (_operations.LineRemoval == ImageOperations.LineRemovalEnum.None)
                cbxLineRemoval.SelectedIndex = 0;
            else if (_operations.LineRemoval == ImageOperations.LineRemovalEnum.Vertical)
                cbxLineRemoval.SelectedIndex = 1;
            else if (_operations.LineRemoval == ImageOperations.LineRemovalEnum.Horizontal)
                cbxLineRemoval.SelectedIndex = 2;
            else if (_operations.LineRemoval == ImageOperations.LineRemovalEnum.Both)
                cbxLineRemoval.SelectedIndex = 3;

            // A null or empty position is shown as None. Equals is an ordinal, case-sensitive
            // match, so "top" matches nothing and the selection is left unchanged.
            if (string.IsNullOrEmpty(_operations.StampPosition) || _operations.StampPosition.Equals("None"))
                cbxStampPosition.SelectedIndex = 0;
            else if (_operations.StampPosition.Equals("Top"))
                cbxStampPosition.SelectedIndex = 1;
            else if (_operations.StampPosition.Equals("Bottom"))
                cbxStampPosition.SelectedIndex = 2;
        }

        public override void EndEdit()
        {
            if (_operations == null) return;
            // SelectedIndex is -1 when nothing is selected. That matches no branch, so the
            // existing Rotation stays; the same holds for the two combos below.
            if (cbxRotation.SelectedIndex == 0)
                _operations.Rotation = ImageOperations.RotationEnum.None;
            else if (cbxRotation.SelectedIndex == 1)
                _operations.Rotation = ImageOperations.RotationEnum.Rotation90;
            else if (cbxRotation.SelectedIndex == 2)
                _operations.Rotation = ImageOperations.RotationEnum.Rotation180;
            else if (cbxRotation.SelectedIndex == 3)
                _operations.Rotation = ImageOperations.RotationEnum.Rotation270;
            else if (cbxRotation.SelectedIndex == 4)
                _operations.Rotation = ImageOperations.RotationEnum.Auto;

            if (cbxLineRemoval.SelectedIndex == 0)
                _operations.LineRemoval = ImageOperations.LineRemovalEnum.None;
            else if (cbxLineRemoval.SelectedIndex == 1)
                _operations.LineRemoval = ImageOperations.LineRemovalEnum.Vertical;
            else if (cbxLineRemoval.SelectedIndex == 2)
                _operations.LineRemoval = ImageOperations.LineRemovalEnum.Horizontal;
            else if (cbxLineRemoval.SelectedIndex == 3)
                _operations.LineRemoval = ImageOperations.LineRemovalEnum.Both;

            // Writes the same fixed, unlocalized strings that BeginEdit compares against, so a
            // value that is saved and then loaded again selects the same entry.
            if (cbxStampPosition.SelectedIndex == 0)
                _operations.StampPosition = "None";
            else if (cbxStampPosition.SelectedIndex == 1)
                _operations.StampPosition = "Top";
            else if (cbxStampPosition.SelectedIndex == 2)
                _operations.StampPosition = "Bottom";
        }

        /// <summary>
        /// A fresh control is built on each call, so the combos start from whatever Project.Current
        /// holds at that moment.
        /// </summary>
        public static bool? ShowDialog(FrameworkElement element, Window owner = null)
        {
            var control = new InputTypeSettingsControl(element);

            // The owner defaults to the application's main window. Width is fixed at 500, and the
            // height follows the content because resizing is disabled.
            var dialog = new ContentDialog(control, Babl.GetString("Settings"))
            {
                Owner = owner ?? Application.Current.MainWindow,
                SizeToContent = SizeToContent.Height,
                ResizeMode = ResizeMode.NoResize,
                Width = 500,
                WindowStartupLocation = WindowStartupLocation.CenterScreen
            };
            return dialog.ShowDialog();
        }
    }
}
