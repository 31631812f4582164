/*
 * Lets a wizard step pick one input type from the shared catalogue and hands a clone of the
 * selection to the owning wizard. Next passes it on as new settings, and Validate sets it as the
 * wizard's input type when none is set yet.
 */
using System.Collections.ObjectModel;
using System.Windows;
using IPSxControls;
using IPSxServiceApi;

namespace IPSxDesigner
{
    public partial class AddInputTypeControl
    {
        #region Fields

        private WizardControl wizard = null;

        #endregion

        public ObservableCollection<InputType> InputTypes
        {
            get
            {
                return IPSxServiceApi.InputType.AllInputTypes;
            }
        }

        #region Constructors

        public AddInputTypeControl(WizardControl wizard)
        {
            this.wizard = wizard;
            // DataContext is set before InitializeComponent so bindings to InputTypes resolve
            // against this control as soon as the markup loads.
            DataContext = this;

            InitializeComponent();
        }

        #endregion

        #region Events

        private void listViewItem_MouseDoubleClick(object sender, RoutedEventArgs e)
        {
            // Double-clicking an item moves the wizard on, as if Next were pressed.
            if (wizard != null)
                wizard.OnNext();
        }

        #endregion

        #region Implements WizardControl base

        public override bool Next()
        {
            InputType inputType = lstInputTypes.SelectedItem as InputType;
            if (inputType != null)
                wizard.AddInputTypeSettings(inputType.Clone() as InputType, true);

            return true;
        }

        public override bool IsValid()
        {
            return lstInputTypes.SelectedItem != null;
        }

        public override bool Validate()
        {
            // Only an empty InputType is filled; a value already on the wizard is kept.
            if (wizard != null && wizard.InputType == null)
            {
                InputType inputType = lstInputTypes.SelectedItem as InputType;
                if (inputType != null)
                    wizard.InputType = inputType.Clone() as InputType;
            }
            return true;
        }

        #endregion
    }

}
