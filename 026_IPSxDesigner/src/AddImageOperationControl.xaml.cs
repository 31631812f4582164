/*
 * Lets the user pick image operations from a fixed list and turns them into entries on an
 * operation stack. The selection is saved in the wizard option "ImageOperations" as `<Code>`
 * tokens and restored from it on Load. Next refreshes the "operations" summary and may ask the
 * wizard for a target step. Validate finds or creates an OperationStackSettings and appends one
 * entry per selected operation. If the wizard had no settings yet, the stack becomes its Settings.
 */
using IPSxControls;
using IPSxCore;
using IPSxPlugin;
using IPSxServiceApi;
using WPFLocalizeExtension.Engine;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Imaging;
using System.Windows.Threading;

namespace IPSxDesigner
{
    /// <summary>
    /// Interaction logic for AddImageOperationControl.xaml
    /// </summary>
    public partial class AddImageOperationControl : WizardPageControl
    {
        readonly WizardControl _wizard;
        /// <summary>
        /// The items shown in lstOperations. Their order is the order of the Add calls in the
        /// constructor.
        /// </summary>
        public ObservableCollection<WizardControlImageOperation> Operations { get; set; }

        /// <summary>
        /// When true, IsValid accepts an empty selection, though Validate still returns false
        /// without one.
        /// </summary>
        private bool allowEmptySelection;

        public AddImageOperationControl(WizardControl wizard, bool allowEmptySelection)
        {
            this.Operations = new ObservableCollection<WizardControlImageOperation>();
            _wizard = wizard;
            this.DataContext = this;

            InitializeComponent();
            // The second argument is the localization key DisplayName looks up. Here it always
            // equals the code.
            Operations.Add(new WizardControlImageOperation("ContrastBrightness", "ContrastBrightness"));
            Operations.Add(new WizardControlImageOperation("Crop", "Crop"));
            Operations.Add(new WizardControlImageOperation("Negative", "Negative"));
            Operations.Add(new WizardControlImageOperation("Binarize", "Binarize"));
            Operations.Add(new WizardControlImageOperation("Grayscale", "Grayscale"));
            Operations.Add(new WizardControlImageOperation("ColorDropout", "ColorDropout"));
            Operations.Add(new WizardControlImageOperation("AutoRotate", "AutoRotate"));
            Operations.Add(new WizardControlImageOperation("Rotate90", "Rotate90"));
            Operations.Add(new WizardControlImageOperation("Rotate180", "Rotate180"));
            Operations.Add(new WizardControlImageOperation("Rotate270", "Rotate270"));
            Operations.Add(new WizardControlImageOperation("Deskew", "Deskew"));
            Operations.Add(new WizardControlImageOperation("Despeckle", "Despeckle"));
            Operations.Add(new WizardControlImageOperation("LineRemoval", "LineRemoval"));
            Operations.Add(new WizardControlImageOperation("LineRemovalVertical", "LineRemovalVertical"));
            Operations.Add(new WizardControlImageOperation("LineRemovalHorizontal", "LineRemovalHorizontal"));
            Operations.Add(new WizardControlImageOperation("BlackBorderRemoval", "BlackBorderRemoval"));
            Operations.Add(new WizardControlImageOperation("PunchHoleRemoval", "PunchHoleRemoval"));
            Operations.Add(new WizardControlImageOperation("DitherRemoval", "DitherRemoval"));
            Operations.Add(new WizardControlImageOperation("Stamp", "Stamp"));
            Operations.Add(new WizardControlImageOperation("StampImage", "StampImage"));
            Operations.Add(new WizardControlImageOperation("StampBarcode", "StampBarcode"));
            Operations.Add(new WizardControlImageOperation("Downscale", "Downscale"));
            Operations.Add(new WizardControlImageOperation("Perspective", "Perspective"));

            this.allowEmptySelection = allowEmptySelection;
        }

        private void OnLoad()
        {
            LoadOptions();
        }

        /// <summary>
        /// Any missing wizard or option leaves the list unselected.
        /// </summary>
        private void LoadOptions()
        {
            if (_wizard == null)
                return;

            string operations = _wizard.GetOption("ImageOperations");
            if (operations == null)
                return;

            // We have to iterate the class items, because of the conflict between LineRemoval
            // and LineRemovalHorizontal/LineRemovalVertical. If we look for LineRemoval, it will
            // be found among LineRemovalHorizontal and LineRemovalVertical. If we don't include
            // <> at both ends, then Contains("Rotate90") would return true if operations contained
            // Rotate180.
            foreach (WizardControlImageOperation op in Operations)
                if (operations.Contains("<" + op.Code + ">"))
                    lstOperations.SelectedItems.Add(op);
        }

        /// <summary>
        /// For example, selecting Crop and Rotate90 stores `&lt;Crop&gt;&lt;Rotate90&gt;`. An empty
        /// selection writes nothing, so an earlier stored value is kept.
        /// </summary>
        private void SaveOptions()
        {
            if (_wizard == null)
                return;

            string operations = "";
            foreach (object obj in lstOperations.SelectedItems)
            {
                WizardControlImageOperation op = obj as WizardControlImageOperation;
                if (op != null)
                    operations += "<" + op.Code + ">";
            }

            if (operations.Length > 0)
                _wizard.Options["ImageOperations"] = operations;
        }

        /// <summary>
        /// Double-clicking an operation advances the wizard like Next.
        /// </summary>
        private void OnMouseDoubleClick(object sender, RoutedEventArgs e)
        {
            {
                if (_wizard != null)
                    _wizard.OnNext();
            }
        }

        /// <summary>
        /// Selecting list items has to happen on the control's own thread, so calls from elsewhere
        /// are sent through the Dispatcher synchronously before returning.
        /// </summary>
        public override bool Load()
        {
            if (!Dispatcher.CheckAccess())
            {
                Dispatcher.Invoke(OnLoad);
                return true;
            }
            OnLoad();
            return true;
        }

        /// <summary>
        /// The order matters. A wizard with its own Project always allows Next, existing wizard
        /// Settings block it, and otherwise the open project needs more than one page.
        /// </summary>
        public override bool CanNext()
        {
            if (!IsValid())
                return false;

            // Am I just building a single operation collection tied to a
            // specific process project?
            if (_wizard.Project != null)
                return true;

            if (_wizard.Settings != null)
                return false;

            return Project.Current != null && Project.Current.Pages.Count > 1;
        }

        public override bool Next()
        {
            if (_wizard == null)
                return false;

            SaveOptions();

            {
                // Old values are cleared first so that repeated Next calls do not pile up
                // duplicate summary entries.
                if (_wizard.FindSummaryItem("operations") != null)
                    _wizard.FindSummaryItem("operations").Values.Clear();
                foreach (object obj in lstOperations.SelectedItems)
                {
                    WizardControlImageOperation op = obj as WizardControlImageOperation;
                    if (op == null)
                        continue;
                    _wizard.AddSummaryItem("operations", op.DisplayName);
                }
            }

            // A target step is requested only when there are pages. In the project-less case it
            // also requires that the wizard has no Settings yet.
            if (_wizard.Project != null)
            {
                if (_wizard.Project.Pages.Count > 0)
                    _wizard.AddOperationTarget();
            }
            else
            {
                if (_wizard.Settings == null && Project.Current != null && Project.Current.Pages.Count > 0)
                    _wizard.AddOperationTarget();
            }
            return true;
        }

        public override bool IsValid()
        {
            // SelectedItem is the first selected item, so any non-empty selection passes.
            return allowEmptySelection || lstOperations.SelectedItem != null;
        }

        public override bool Validate()
        {
            // The wizard's own project wins over the globally open one.
            Project project = _wizard.Project ?? Project.Current;
            if (project == null)
                return false;

            SaveOptions();

            if (lstOperations.SelectedItem == null)
                return false;

            // The stack is looked for in this order: the wizard's Settings, then the first
            // OperationStackSettings in the project's operations, then a new one from the
            // "ImageProcessing" plugin factory, parented to those operations.
            OperationStackSettings stackOps = _wizard.Settings as OperationStackSettings;
            if (stackOps == null)
            {
                foreach (Settings op in project.Operations)
                {
                    if (op is OperationStackSettings)
                    {
                        stackOps = op as OperationStackSettings;
                        break;
                    }
                }
                if (stackOps == null)
                {
                    PluginFactory f = PluginManager.GetFactory("ImageProcessing");
                    stackOps = f.CreateSettings() as OperationStackSettings;
                    stackOps.Parent = project.Operations;
                }
            }

            // Entries are added in SelectedItems order. Codes are compared whole, so LineRemoval
            // does not also match LineRemovalVertical. Some stack names differ from the codes:
            // Grayscale is added as "Greyscale" and ColorDropout as "ColorDrop". Rotations and
            // line removal go through dedicated helpers. LineRemoval passes (true, true), Vertical
            // passes (true, false) and Horizontal passes (false, true).
            foreach (object obj in lstOperations.SelectedItems)
            {
                WizardControlImageOperation op = obj as WizardControlImageOperation;
                if (op.Code.Equals("ContrastBrightness", StringComparison.InvariantCultureIgnoreCase))
                    stackOps.Stack.Add("ContrastBrightness", true);
                if (op.Code.Equals("Crop", StringComparison.InvariantCultureIgnoreCase))
                    stackOps.Stack.Add("Crop", true);
                if (op.Code.Equals("Negative", StringComparison.InvariantCultureIgnoreCase))
                    stackOps.Stack.Add("Negative", true);
                if (op.Code.Equals("Binarize", StringComparison.InvariantCultureIgnoreCase))
                    stackOps.Stack.Add("Binarize", true);
                if (op.Code.Equals("Grayscale", StringComparison.InvariantCultureIgnoreCase))
                    stackOps.Stack.Add("Greyscale", true);
                if (op.Code.Equals("ColorDropOut", StringComparison.InvariantCultureIgnoreCase))
                    stackOps.Stack.Add("ColorDrop", true);
                if (op.Code.Equals("AutoRotate", StringComparison.InvariantCultureIgnoreCase))
                    stackOps.Stack.Add("AutoRotate", true);
                if (op.Code.Equals("Rotate90", StringComparison.InvariantCultureIgnoreCase))
                    stackOps.AddRotation(90);
                if (op.Code.Equals("Rotate180", StringComparison.InvariantCultureIgnoreCase))
                    stackOps.AddRotation(180);
                if (op.Code.Equals("Rotate270", StringComparison.InvariantCultureIgnoreCase))
                    stackOps.AddRotation(270);
                if (op.Code.Equals("Deskew", StringComparison.InvariantCultureIgnoreCase))
                    stackOps.Stack.Add("Deskew", true);
                if (op.Code.Equals("Despeckle", StringComparison.InvariantCultureIgnoreCase))
                    stackOps.Stack.Add("Despeckle", true);
                if (op.Code.Equals("LineRemoval", StringComparison.InvariantCultureIgnoreCase))
                    stackOps.AddLineRemoval(true, true);
                if (op.Code.Equals("LineRemovalVertical", StringComparison.InvariantCultureIgnoreCase))
                    stackOps.AddLineRemoval(true, false);
                if (op.Code.Equals("LineRemovalHorizontal", StringComparison.InvariantCultureIgnoreCase))
                    stackOps.AddLineRemoval(false, true);
                if (op.Code.Equals("BlackBorderRemoval", StringComparison.InvariantCultureIgnoreCase))
                    stackOps.Stack.Add("BlackBorderRemoval", true);
                if (op.Code.Equals("PunchHoleRemoval", StringComparison.InvariantCultureIgnoreCase))
                    stackOps.Stack.Add("PunchHoleRemoval", true);
                if (op.Code.Equals("DitherRemoval", StringComparison.InvariantCultureIgnoreCase))
                    stackOps.Stack.Add("DitherRemoval", true);
                if (op.Code.Equals("Stamp", StringComparison.InvariantCultureIgnoreCase))
                    stackOps.Stack.Add("Stamp", true);
                if (op.Code.Equals("StampImage", StringComparison.InvariantCultureIgnoreCase))
                    stackOps.Stack.Add("StampImage", true);
                if (op.Code.Equals("StampBarcode", StringComparison.InvariantCultureIgnoreCase))
                    stackOps.Stack.Add("StampBarcode", true);
                if (op.Code.Equals("Downscale", StringComparison.InvariantCultureIgnoreCase))
                    stackOps.Stack.Add("Downscale", true);
                if (op.Code.Equals("Perspective", StringComparison.InvariantCultureIgnoreCase))
                    stackOps.Stack.Add("Perspective", true);
            }

            // A stack passed in through the wizard's Settings is edited in place and needs no
            // further wiring.
            if (_wizard.Settings == null)
            {
                _wizard.Settings = stackOps;
                // This count comes from the project the stack belongs to, which is the wizard's
                // own project when it has one.
                if (project.Pages.Count < 2)
                {
                    _wizard.Settings.Parent = project.Operations;
                    if (_wizard.FromDesigner)
                    {
                        // When opened from the designer, the project tree expands the operations
                        // node and selects the stack.
                        DesignerHelper.ProjectTree.Tree.ExpandItem(Project.Current.Operations);
                        DesignerHelper.ProjectTree.Tree.SelectItem(_wizard.Settings);
                    }
                }
            }
            return true;
        }
    }

    /// <summary>
    /// Pairs an operation code with the localization key for its caption.
    /// </summary>
    public class WizardControlImageOperation
    {
        public string Code { get; private set; }
        public string DisplayName
        {
            get
            {
                // The caption is looked up through Babl on every read, using the stored key.
                string displayName = babl;
                Babl.TryGetString(babl, out displayName);
                return displayName;
            }
        }

        public BitmapImage Icon
        {
            get
            {
                // Each operation shows the same application resource. The result is null when that
                // resource is missing or is not a BitmapImage.
                return Application.Current.TryFindResource("OperationGreenImage") as BitmapImage;
            }
        }

        private string babl;

        public WizardControlImageOperation(string code, string babl)
        {
            this.Code = code;
            this.babl = babl;
        }
    }
}
