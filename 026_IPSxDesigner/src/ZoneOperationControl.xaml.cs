/*
 * Wizard page that turns a zone into a boolean condition and assigns it to a page, batch or
 * document definition. If the zone is temporary, the constructor attaches it to the wizard's
 * extraction settings, creating them if needed, and names it. It then builds a default expression
 * from the zone's value. Cancel undoes that attachment. Validate writes the edited condition to
 * the only definition of each checked kind, while Next hands over to the wizard's selection steps
 * when there are several.
 */
using System.Windows.Media.Animation;
using IPSxCore;
using System.Windows;
using System.Windows.Controls;
using IPSxPlugin.Input;
using IPSxServiceApi;
using IPSxCore.Expression;
using IPSxPlugin;
using IPSxManager;
using IPSxControls;

namespace IPSxDesigner
{
    /// <summary>
    /// Logique d'interaction pour ZoneOperationControl.xaml
    /// </summary>
    public partial class ZoneOperationControl : WizardPageControl
    {
        /// <summary>
        /// The zone's temporary flag as it was on entry; Cancel restores it.
        /// </summary>
        readonly bool _isTemporary;
        readonly WizardControl _wizard;
        /// <summary>
        /// Set only when this page created the extraction settings itself, so Cancel detaches only
        /// settings it made.
        /// </summary>
        readonly ExtractSettings _settings;

        public ZoneOperationControl(WizardControl wizard)
        {
            _wizard = wizard;
            DataContext = this;
            InitializeComponent();

            _isTemporary = wizard.Zone.IsTemporary;
            if (_isTemporary)
            {
                if (wizard.ExtractSettings == null)
                {
                    // Settings are created only when the wizard has none. Existing settings are
                    // reused and _settings stays null, so Cancel will not detach them.
                    wizard.ExtractSettings = ExtractDataFactory.MyCreateSettings();
                    wizard.ExtractSettings.Parent = Project.Current.Operations;
                    _settings = wizard.ExtractSettings;
                }
                // The zone is made permanent, moved into the settings' zone list and named from
                // the "Zone" prefix within that list, then the project is refactored.
                wizard.Zone.IsTemporary = false;
                wizard.Zone.Parent = wizard.ExtractSettings.Zones;
                wizard.Zone.GenerateName("Zone", wizard.Zone.Parent);
                Project.Current.Refactor();
            }

            var valueDef = wizard.Zone.GetValue(null);
            // With no value, the condition tests that the zone text is not empty; a zone named
            // Zone1 gives !IsNullOrEmpty(Image.Zone1).
            if (string.IsNullOrEmpty(valueDef)) wizard.ExpressionBase = new BooleanExpression("!IsNullOrEmpty(Image." + wizard.Zone.DisplayName + ")");
            else
            {
                if (wizard.Zone.IsCheckMark)
                {
                    // Check-mark states become the codes 1 to 4 before the comparison is built;
                    // any other text is used unchanged.
                    switch (valueDef)
                    {
                        case "checked":
                            valueDef = "1";
                            break;
                        case "unchecked":
                            valueDef = "2";
                            break;
                        case "denied":
                            valueDef = "3";
                            break;
                        case "cancelled":
                            valueDef = "4";
                            break;
                    }
                }
                // A checked check-mark zone named Zone1 yields: Image.Zone1 == "1".
                wizard.ExpressionBase = new BooleanExpression("Image." + wizard.Zone.DisplayName + " == \"" + valueDef + "\"");
            }

            Condition.Expression = wizard.ExpressionBase;
        }

        #region Validation...
        public override void Cancel()
        {
            // Restores the entry flag; a zone that was temporary is detached again, and settings
            // this page created are unhooked from the project operations.
            _wizard.Zone.IsTemporary = _isTemporary;
            if (_wizard.Zone.IsTemporary)
                _wizard.Zone.Parent = null;
            if (_settings != null)
                _settings.Parent = null;
            Project.Current.Refactor();
        }

        public override bool Next()
        {
            // The wizard's selection steps run only when there is more than one definition of the
            // checked kind; with one or none, Validate assigns the condition directly.
            if (Page.IsChecked == true && Project.Current.Pages.Count > 1)
                _wizard.SelectPageType();
            if (Batch.IsChecked == true && Project.Current.Batches.Count > 1)
                _wizard.SelectBatchType();
            if (Document.IsChecked == true && Project.Current.Documents.Count > 1)
                _wizard.SelectDocumentType();
            return true;
        }

        public override bool CanNext()
        {
            // Next is enabled only when the expression has no error and at least one checked kind
            // has several definitions to choose from.
            return IsValid() && (
                (Page.IsChecked == true && Project.Current.Pages.Count > 1)
                || (Batch.IsChecked == true && Project.Current.Batches.Count > 1)
                || (Document.IsChecked == true && Project.Current.Documents.Count > 1)
                );
        }

        public override bool IsValid()
        {
            return !Condition.Expression.HasError;
        }

        public override bool Validate()
        {
            if (Project.Current == null)
                return false;

            _wizard.ExpressionBase = Condition.Expression;
            if (Page.IsChecked == true)
            {
                // With no pages yet, a page definition is constructed on the Pages collection and
                // given a unique name before the single-page check below.
                if (Project.Current.Pages.Count == 0)
                {
                    var page = new PageDefinition(Project.Current.Pages);
                    page.DisplayName = Project.Current.GetUniquePageDefinitionName(null);
                }
                if (Project.Current.Pages.Count == 1)
                    Project.Current.Pages[0].Condition = (BooleanExpression)_wizard.ExpressionBase;
            }
            // Batches and documents are never created here; with zero or several of them, Validate
            // assigns nothing to that kind.
            if (Batch.IsChecked == true && Project.Current.Batches.Count == 1)
                Project.Current.Batches[0].Condition = (BooleanExpression)_wizard.ExpressionBase;
            if (Document.IsChecked == true && Project.Current.Documents.Count == 1)
                Project.Current.Documents[0].Condition = (BooleanExpression)_wizard.ExpressionBase;
            return true;
        }
        #endregion
    }
}
