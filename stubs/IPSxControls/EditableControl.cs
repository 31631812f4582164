// Stands in for the product WPF control library IPSxControls: the base of the settings panels and of the wizard pages.
using System.Windows.Controls;

namespace IPSxControls
{
    /// <summary>A panel that edits an object: Begin/End/CancelEdit around the change, CanAccept/CanCancel/IsValid for the host's buttons.</summary>
    public partial class EditableControl : UserControl
    {
        public virtual void BeginEdit() { }
        public virtual void EndEdit() { }
        public virtual void CancelEdit() { }
        public virtual bool CanAccept() { return IsValid(); }
        public virtual bool CanCancel() { return true; }
        public virtual bool IsValid() { return true; }
    }

    /// <summary>A page of a wizard: Load when shown, Validate and Next to go on, CanFinish/Cancel for the wizard's buttons.</summary>
    public partial class WizardPageControl : EditableControl
    {
        public virtual bool Load() { return true; }
        public virtual bool Validate() { return true; }
        public virtual bool CanNext() { return Validate(); }
        public virtual bool Next() { return true; }
        public virtual bool CanFinish() { return false; }
        public virtual void Cancel() { }
        public virtual void SetFocus() { }
    }
}
