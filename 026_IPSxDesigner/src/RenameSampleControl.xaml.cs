/*
 * Dialog content for entering a new name, shared by input type and sample renaming. The static
 * ShowDialog(string) builds the control prefilled with the current name, hosts it in a fixed-size
 * ContentDialog and returns the edited text only when the dialog result is true. Name is filled by
 * EndEdit, so it holds the new text only after the dialog has ended the edit.
 */
using IPSxControls;
using System.Windows;
using System.Windows.Controls;

namespace IPSxDesigner
{
    /// <summary>
    /// Interaction logic for RenameSampleControl.xaml
    /// </summary>
    public partial class RenameSampleControl : EditableControl
    {
        #region Properties

        public string Name { get; set; }

        #endregion //Properties

        #region Constructor

        public RenameSampleControl(string name)
        {
            InitializeComponent();
            txtName.Text = name;
        }

        #endregion // Constructor

        #region Methods

        public override void BeginEdit()
        {
            txtName.Focus();
            // The caret goes to the end of the prefilled text so typing appends to it.
            txtName.CaretIndex = txtName.Text.Length;
        }

        public override void EndEdit()
        {
            Name = txtName.Text;
        }

        private static bool? ShowDialog(RenameSampleControl control)
        {
            var window = new IPSxControls.ContentDialog(control, WPFLocalizeExtension.Engine.Babl.GetString("Rename")) { Width = 300, Height = 150, ResizeMode = ResizeMode.NoResize };
            // Window.ShowDialog returns a nullable bool; true means the dialog was accepted.
            return window.ShowDialog();
        }

        /// <summary>
        /// Displays the rename dialog with the <paramref name="name"/>.
        /// </summary>
        /// <param name="name">The current name.</param>
        /// <returns>The new name, or null if the dialog was cancelled.</returns>
        public static string ShowDialog(string name)
        {
            var control = new RenameSampleControl(name);

            // False and null are both treated as cancel and give null.
            if ((ShowDialog(control) == true))
                return control.Name;
            else
                return null;
        }

        #endregion //Methods
    }
}
