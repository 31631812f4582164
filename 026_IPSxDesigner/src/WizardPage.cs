using System.Windows.Threading;
using IPSxControls;
using WPFLocalizeExtension.Engine;

namespace IPSxDesigner
{
    /// <summary>
    /// WizardPage class definition.
    /// </summary>
    public class WizardPage
    {
        /// <summary>
        /// Localization key. Title looks up the key plus "Title" and Description looks up the key
        /// itself, so "AddBatch" gives "AddBatchTitle" and "AddBatch".
        /// </summary>
        private readonly string _babl;
        private readonly string _title;
        private readonly string _description;

        /// <summary>
        /// UI control of the page
        /// </summary>
        public WizardPageControl Control { get; }
        /// <summary>
        /// Name of the page
        /// </summary>
        public string Name { get; set; }
        /// <summary>
        /// Title of the page
        /// </summary>
        public string Title => _title ?? GetString(_babl + "Title");
        /// <summary>
        /// Description of the page
        /// </summary>
        public string Description => _description ?? GetString(_babl);

        private static string GetString(string babl)
        {
            // The success flag is ignored, so a missing key yields whatever the lookup leaves in
            // value.
            Babl.TryGetString(babl, out var value);
            return value;
        }

        /// <summary>
        /// Is page the currently shown one?
        /// </summary>
        public bool IsSelected { get; set; }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="control">User control.</param>
        /// <param name="babl">Page localization key.</param>
        public WizardPage(WizardPageControl control, string babl)
        {
            Name = null;
            IsSelected = false;
            _babl = babl;
            Control = control;
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="control">User control.</param>
        /// <param name="description">Description.</param>
        /// <param name="title">Title.</param>
        public WizardPage(WizardPageControl control, string description, string title)
        {
            // _babl stays null here, so a null title makes Title look up the plain key "Title".
            Name = null;
            IsSelected = false;
            _title = title;
            _description = description;
            Control = control;
        }

        /// <summary>
        /// Load the page content.
        /// </summary>
        public bool Load(Dispatcher dispatcher, out string error)
        {
            error = null;
            // A page without a control always loads and saves successfully, with error left null.
            return Control == null || Control.Load(dispatcher, out error);
        }

        /// <summary>
        /// Save the page content.
        /// </summary>
        public bool Save(Dispatcher dispatcher, out string error)
        {
            error = null;
            return Control == null || Control.Save(dispatcher, out error);
        }

        /// <summary>
        /// Cancel dialog box validation.
        /// </summary>
        public void Cancel()
        {
            Control?.Cancel();
        }

        /// <summary>
        /// Is next page possible? Can the 'next' ,'apply' or 'finish' button be pressed?
        /// </summary>
        public bool Next()
        {
            // Without a control every navigation check passes.
            return Control == null || Control.Next();
        }

        /// <summary>
        /// Is next button possible? Can the 'next' method be called.
        /// </summary>
        public bool CanNext()
        {
            return Control == null || Control.CanNext();
        }

        /// <summary>
        /// Is finish button possible? Can the 'finish' method be called.
        /// </summary>
        public bool CanFinish()
        {
            return Control == null || Control.CanFinish();
        }

        /// <summary>
        /// Does page content validation passed? Can the wizard go to next page?
        /// </summary>
        public bool IsValid()
        {
            // Control must derive from EditableControl, or this cast throws InvalidCastException.
            return Control == null || ((EditableControl)Control).IsValid();
        }

        /// <summary>
        /// Validate the page content.
        /// </summary>
        public void Validate()
        {
            Control?.Validate();
        }

        /// <summary>
        /// Set focus first page.
        /// </summary>
        public void SetFocus()
        {
            Control?.SetFocus();
        }
    }
}
