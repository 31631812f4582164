/*
 * Wizard page for choosing a zone's type: the constructor checks the radio button matching the
 * wizard's current zone type. UpdateControls, run at start and through its routed-event overload,
 * shows or hides the checkmark and anchor options per system variables. When creating, it also
 * copies settings from the last other zone of the chosen type. Next writes the checked type into
 * the zone through Validate and then calls AddZoneProperties with the create flag.
 */
using System.Linq;
using System.Windows;
using IPSxControls;
using IPSxCore;
using IPSxServiceApi;

namespace IPSxDesigner
{
    /// <summary>
    /// Interaction logic for AddZoneControl.xaml
    /// </summary>
    public partial class AddZoneControl : WizardPageControl
    {
        private readonly WizardControl _wizard;
        /// <summary>
        /// True when a new zone is being created; only then are settings copied from an earlier
        /// zone.
        /// </summary>
        private readonly bool _create;

        public AddZoneControl(WizardControl wizard, bool create)
        {
            _wizard = wizard;
            _create = create;
            this.DataContext = this;
            InitializeComponent();

            ctlText.IsChecked = wizard.Zone.Type == (byte)ZoneType.Text;
            ctlHand.IsChecked = wizard.Zone.Type == (byte)ZoneType.Hand;
            ctlBarCode.IsChecked = wizard.Zone.Type == (byte)ZoneType.BarCode;
            ctlPatchCode.IsChecked = wizard.Zone.Type == (byte)ZoneType.PatchCode;
            ctlCheckMark.IsChecked = wizard.Zone.Type == (byte)ZoneType.CheckMark;
            ctlAnchor.IsChecked = wizard.Zone.Type == (byte)ZoneType.Anchor;
            ctlAnchorText.IsChecked = wizard.Zone.Type == (byte)ZoneType.AnchorText;

            UpdateControls();
        }

        private void UpdateControls()
        {
            Zone zone = _wizard.Zone;
            var zones = zone.Parent as ZoneCollection;
            // A zone not held in a ZoneCollection has no siblings to copy from, and in that case
            // no option is shown or hidden either.
            if (zones == null)
                return;

            Helper.SetVisibility(SystemVariables.ShowCheckMarks, ctlCheckMark);
            Helper.SetVisibility(SystemVariables.ShowAnchors, ctlAnchor, ctlAnchorText);

            if (_create)
            {
                if (ctlCheckMark.IsChecked == true)
                {
                    // LastOrDefault with z != zone picks the most recent other checkmark zone;
                    // with none, the new zone keeps its own settings.
                    var lastCheckmarkZone = zones.LastOrDefault(z => z != zone && z.Type == (byte)ZoneType.CheckMark);
                    if (lastCheckmarkZone != null)
                        zone.CopyCheckmarkSettings(lastCheckmarkZone);
                }
                else if (ctlAnchor.IsChecked == true)
                {
                    var lastAnchorZone = zones.LastOrDefault(z => z != zone && z.Type == (byte)ZoneType.Anchor);
                    if (lastAnchorZone != null)
                        zone.CopyAnchorSettings(lastAnchorZone);
                }
                else if (ctlAnchorText.IsChecked == true)
                {
                    var lastAnchorZone = zones.LastOrDefault(z => z != zone && z.Type == (byte)ZoneType.AnchorText);
                    if (lastAnchorZone != null)
                        zone.CopyAnchorSettings(lastAnchorZone);
                }
            }
        }

        /// <summary>
        /// Routed-event handler overload that reruns the update.
        /// </summary>
        private void UpdateControls(object sender, RoutedEventArgs e)
        {
            UpdateControls();
        }

        public override bool Next()
        {
            // Validate's result is ignored; the zone type is written before AddZoneProperties is
            // called.
            Validate();
            _wizard.AddZoneProperties(_create);
            return true;
        }

        /// <summary>
        /// The checks run in a fixed order, so if several were checked the last one, AnchorText,
        /// would win; with none checked the type is unchanged.
        /// </summary>
        public override bool Validate()
        {
            if (Project.Current == null)
                return false;

            if (ctlText.IsChecked == true)
                _wizard.Zone.Type = (byte)ZoneType.Text;
            if (ctlHand.IsChecked == true)
                _wizard.Zone.Type = (byte)ZoneType.Hand;
            if (ctlBarCode.IsChecked == true)
                _wizard.Zone.Type = (byte)ZoneType.BarCode;
            if (ctlPatchCode.IsChecked == true)
                _wizard.Zone.Type = (byte)ZoneType.PatchCode;
            if (ctlCheckMark.IsChecked == true)
                _wizard.Zone.Type = (byte)ZoneType.CheckMark;
            if (ctlAnchor.IsChecked == true)
                _wizard.Zone.Type = (byte)ZoneType.Anchor;
            if (ctlAnchorText.IsChecked == true)
                _wizard.Zone.Type = (byte)ZoneType.AnchorText;

            return true;
        }
    }
}
