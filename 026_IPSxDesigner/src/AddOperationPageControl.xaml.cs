/*
 * Builds the list of operations a user can pick on the first page of the add-operation wizard,
 * then turns the pick into settings that are placed in the project. The constructor fills
 * Operations from plugin factories, and license or system flags decide which entries appear.
 * Without a settings collection, Next adds the target page whenever the project has pages. With
 * one, Next sets the wizard flow for custom naming, separation or identification and rebuilds the
 * following wizard pages. Validate hands the chosen Settings to the wizard and, when this page
 * already knows the destination, attaches them there. WizardControlOperation pairs each code with
 * display text that falls back to the settings' localized text.
 */
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using IPSxControls;
using IPSxCore;
using IPSxServiceApi;
using WPFLocalizeExtension.Engine;

namespace IPSxDesigner
{
  /// <summary>
  /// Logica di interazione per AddOperationControl.xaml
  /// </summary>
  public partial class AddOperationPageControl : WizardPageControl
  {
    #region Fields

    /// <summary>
    /// Host wizard whose Flow, Pages, Settings, FromDesigner and CheckExtractBlank this page reads
    /// and rewrites.
    /// </summary>
    private readonly WizardControl _wizard;
    /// <summary>
    /// When non-null, Next and CanNext switch to the custom naming, separation and identification
    /// mode, and Validate makes this collection the parent of the chosen settings instead of the
    /// project's Operations.
    /// </summary>
    private readonly SettingsCollection _settingsCollection;

    #endregion

    #region Properties
    /// <summary>
    /// Bound list source, in insertion order. The constructor selects index 0, so the first entry
    /// (ImageProcessing) starts selected.
    /// </summary>
    public ObservableCollection<WizardControlOperation> Operations { get; }

    #endregion

    #region Constructors

    public AddOperationPageControl(WizardControl wizard, SettingsCollection settingsCollection = null)
    {
      Operations = new ObservableCollection<WizardControlOperation>();

      _wizard = wizard;
      _settingsCollection = settingsCollection;

      // Passing null for name and tooltip makes WizardControlOperation show the settings'
      // LocalizedName and LocalizedTip instead.
      Operations.Add(
        new WizardControlOperation(
          "ImageProcessing",
          null,
          null,
          null,
          PluginManager.GetFactory("ImageProcessing").CreateSettings()));
      Operations.Add(
        new WizardControlOperation(
          "ExtractData",
          null,
          null,
          null,
          PluginManager.GetFactory("ExtractData").CreateSettings()));
      Operations.Add(
        new WizardControlOperation(
          "ExtractBlank",
          null,
          null,
          null,
          PluginManager.GetFactory("ExtractBlank").CreateSettings()));
      // Optional entries are added only when their system flag (and, for fingerprints, the feature
      // check) is on, so list positions after this point vary.
      if (SystemVariables.ColorMatching)
      {
        Operations.Add(
          new WizardControlOperation(
            "ExtractColor",
            Babl.GetString("ExtractColor"),
            null,
            null,
            PluginManager.GetFactory("ExtractColor").CreateSettings()));
      }

      if (Feature.HasFingerprint() && SystemVariables.ShowFingerPrint)
      {
        Operations.Add(
          new WizardControlOperation(
            "ExtractFingerprint",
            null,
            null,
            null,
            PluginManager.GetFactory("ExtractFingerprint").CreateSettings()));
      }

      Operations.Add(
        new WizardControlOperation(
          "SwapFrontRear",
          Babl.GetString("SwapSides"),
          Babl.GetString("SwapSidesTip"),
          null,
          PluginManager.GetFactory("SwapFrontRear").CreateSettings()));

      // The entry code is "Reorder" but the factory key is "ReorderPage". The code is what other
      // methods compare against.
      Operations.Add(
        new WizardControlOperation(
          "Reorder",
          null,
          null,
          null,
          PluginManager.GetFactory("ReorderPage").CreateSettings()));

      // The variable is reused, but each entry calls CreateSettings again and gets its own object,
      // so options set for one entry are not shared with another.
      Settings settings;
      var deleteFactory = PluginManager.GetFactory("Delete");
      // All four delete entries come from one factory and differ only in options: "page" selects
      // whole page (true) or single image (false), and "expression" limits deletion to blank
      // items.
      if (deleteFactory != null)
      {
        settings = deleteFactory.CreateSettings();
        settings.DisplayName = "ISettingsDeletePage";
        settings.SetOption("page", "false");
        Operations.Add(
          new WizardControlOperation(
            "DeleteImage",
            Babl.GetString("ISettingsDeleteImage"),
            Babl.GetString("ISettingsDeleteImageTip"),
            null,
            settings));

        settings = deleteFactory.CreateSettings();
        settings.DisplayName = "ISettingsDeletePage";
        settings.SetOption("page", "true");
        Operations.Add(
          new WizardControlOperation(
            "DeletePage",
            Babl.GetString("ISettingsDeletePage"),
            Babl.GetString("ISettingsDeletePageTip"),
            null,
            settings));

        settings = deleteFactory.CreateSettings();
        settings.DisplayName = "ISettingsDeletePage";
        settings.SetOption("expression", "Image.IsBlank");
        settings.SetOption("page", "false");
        // Validate matches the DeleteBlankImage and DeleteBlankPage codes and ensures an
        // ExtractBlank operation exists, because the blank expressions depend on it.
        Operations.Add(
          new WizardControlOperation(
            "DeleteBlankImage",
            Babl.GetString("ISettingsDeleteBlankImage"),
            Babl.GetString("ISettingsDeleteBlankImageTip"),
            null,
            settings));

        settings = deleteFactory.CreateSettings();
        settings.DisplayName = "ISettingsDeletePage";
        settings.SetOption("expression", "Page.IsBlank");
        settings.SetOption("page", "true");
        Operations.Add(
          new WizardControlOperation(
            "DeleteBlankPage",
            Babl.GetString("ISettingsDeleteBlankPage"),
            Babl.GetString("ISettingsDeleteBlankPageTip"),
            null,
            settings));
      }

      var attachFactory = PluginManager.GetFactory("Attach");
      // The attach entry is preset with the Page.IsBlank expression and allPages=true.
      if (attachFactory != null)
      {
        settings = attachFactory.CreateSettings();
        settings.DisplayName = "ISettingsAttach";
        settings.SetOption("expression", "Page.IsBlank");
        settings.SetOption("allPages", "true");
        Operations.Add(
          new WizardControlOperation(
            "ISettingsAttach",
            null,
            null,
            null,
            settings));
      }

      Operations.Add(
        new WizardControlOperation(
          "SetVariable",
          null,
          null,
          null,
          PluginManager.GetFactory("SetVariable").CreateSettings()));
      Operations.Add(
        new WizardControlOperation(
          "SetCounter",
          null,
          null,
          null,
          PluginManager.GetFactory("SetCounter").CreateSettings()));
      // The six Update entries differ only in the "action" option and are gated in pairs:
      // CustomNaming adds BatchNaming and DocumentNaming, CustomSeparation the two separations,
      // CustomIdentification the two identifications. Their codes are the ones Next and CanNext
      // recognise.
      var updateFactory = PluginManager.GetFactory("Update");
      if (updateFactory != null && SystemVariables.CustomNaming)
      {
        settings = updateFactory.CreateSettings();
        settings.DisplayName = Babl.GetString("WizardAddBatchNaming");
        settings.SetOption("action", "BatchNaming");
        Operations.Add(
          new WizardControlOperation(
            "BatchNaming",
            Babl.GetString("WizardAddBatchNaming"),
            Babl.GetString("WizardAddBatchNaming"),
            null,
            settings));
      }

      if (updateFactory != null && SystemVariables.CustomSeparation)
      {
        settings = updateFactory.CreateSettings();
        settings.DisplayName = Babl.GetString("WizardBatchSeparation");
        settings.SetOption("action", "BatchSeparation");
        Operations.Add(
          new WizardControlOperation(
            "BatchSeparation",
            Babl.GetString("WizardBatchSeparation"),
            Babl.GetString("WizardBatchSeparation"),
            null,
            settings));
      }

      if (updateFactory != null && SystemVariables.CustomIdentification)
      {
        settings = updateFactory.CreateSettings();
        settings.DisplayName = Babl.GetString("BatchIdentification");
        settings.SetOption("action", "BatchIdentification");
        Operations.Add(
          new WizardControlOperation(
            "BatchIdentification",
            Babl.GetString("BatchIdentification"),
            Babl.GetString("BatchIdentification"),
            null,
            settings));
      }

      if (updateFactory != null && SystemVariables.CustomNaming)
      {
        settings = updateFactory.CreateSettings();
        settings.DisplayName = Babl.GetString("WizardAddDocumentNaming");
        settings.SetOption("action", "DocumentNaming");
        Operations.Add(
          new WizardControlOperation(
            "DocumentNaming",
            Babl.GetString("WizardAddDocumentNaming"),
            Babl.GetString("WizardAddDocumentNaming"),
            null,
            settings));
      }

      if (updateFactory != null && SystemVariables.CustomSeparation)
      {
        settings = updateFactory.CreateSettings();
        settings.DisplayName = Babl.GetString("WizardDocumentSeparation");
        settings.SetOption("action", "DocumentSeparation");
        Operations.Add(
          new WizardControlOperation(
            "DocumentSeparation",
            Babl.GetString("WizardDocumentSeparation"),
            Babl.GetString("WizardDocumentSeparation"),
            null,
            settings));
      }

      if (updateFactory != null && SystemVariables.CustomIdentification)
      {
        settings = updateFactory.CreateSettings();
        settings.DisplayName = Babl.GetString("DocumentIdentification");
        settings.SetOption("action", "DocumentIdentification");
        Operations.Add(
          new WizardControlOperation(
            "DocumentIdentification",
            Babl.GetString("DocumentIdentification"),
            Babl.GetString("DocumentIdentification"),
            null,
            settings));
      }

      // The list is filled before InitializeComponent so the bindings find it. SelectedIndex is
      // set afterwards because lstOperations is only assigned during InitializeComponent.
      DataContext = this;
      InitializeComponent();
      lstOperations.SelectedIndex = 0;
    }

    #endregion

    #region Private methods

    /// <summary>
    /// A double-click on an item advances the wizard as the Next button does.
    /// </summary>
    private void listViewItem_MouseDoubleClick(object sender, RoutedEventArgs e)
    {
      _wizard?.OnNext();
    }

    /// <summary>
    /// Naming needs no batch choice, so only the flow changes and the wizard's page list is left as
    /// it is.
    /// </summary>
    private void AddBatchNaming()
    {
      _wizard.Flow = WizardFlow.addCustomBatchNaming;
    }

    private void AddBatchSeparation()
    {
      AddBatchTypeSelection(WizardFlow.addCustomBatchSeparation);
    }

    private void AddBatchIdentification()
    {
      AddBatchTypeSelection(WizardFlow.addCustomBatchIdentification);
    }

    /// <summary>
    /// Keeps only the wizard's first page, then appends a batch picker unless the project has fewer
    /// than two batches. Example: with 3 pages and 1 batch the wizard ends with 1 page; with 2
    /// batches it ends with 2 pages.
    /// </summary>
    private void AddBatchTypeSelection(WizardFlow flow)
    {
      _wizard.Flow = flow;
      while (_wizard.Pages.Count > 1)
      {
        _wizard.Pages.RemoveAt(1);
      }

      // When there is no current project the condition is false, so the picker page is still
      // added.
      if (Project.Current != null && Project.Current.Batches.Count < 2)
      {
        return;
      }

      _wizard.Pages.Add(
        new WizardPage(new SelectBatchControl(_wizard), "WizardSelectBatch"));
    }

    private void AddDocumentNaming()
    {
      _wizard.Flow = WizardFlow.addCustomDocumentNaming;
    }

    private void AddDocumentSeparation()
    {
      AddDocumentTypeSelection(WizardFlow.addCustomDocumentSeparation);
    }

    private void AddDocumentIdentification()
    {
      AddDocumentTypeSelection(WizardFlow.addCustomDocumentIdentification);
    }

    /// <summary>
    /// Document counterpart of AddBatchTypeSelection: it trims to the first page and appends a
    /// SelectDocumentControl page only when there are at least two documents or no current project.
    /// </summary>
    private void AddDocumentTypeSelection(WizardFlow flow)
    {
      _wizard.Flow = flow;
      while (_wizard.Pages.Count > 1)
      {
        _wizard.Pages.RemoveAt(1);
      }

      if (Project.Current != null && Project.Current.Documents.Count < 2)
      {
        return;
      }

      _wizard.Pages.Add(
        new WizardPage(new SelectDocumentControl(_wizard), "WizardSelectDocument"));
    }

    #endregion

    #region WizardPageControl Methods

    /// <summary>
    /// In collection mode, the selected code chooses at most one flow setup, because the codes are
    /// distinct. Other codes still return true, but CanNext has already refused them. Returns false
    /// only when nothing is selected.
    /// </summary>
    public override bool Next()
    {
      if (_settingsCollection != null)
      {
        if (!(lstOperations.SelectedItem is WizardControlOperation operation))
        {
          return false;
        }

        if (operation.Code == "BatchNaming")
        {
          AddBatchNaming();
        }

        if (operation.Code == "BatchSeparation")
        {
          AddBatchSeparation();
        }

        if (operation.Code == "BatchIdentification")
        {
          AddBatchIdentification();
        }

        if (operation.Code == "DocumentNaming")
        {
          AddDocumentNaming();
        }

        if (operation.Code == "DocumentSeparation")
        {
          AddDocumentSeparation();
        }

        if (operation.Code == "DocumentIdentification")
        {
          AddDocumentIdentification();
        }

        return true;
      }

      // In normal mode a target page is appended only when the project defines pages. Otherwise
      // the settings are placed by Validate on this page.
      if (Project.Current?.Pages.Count > 0)
      {
        _wizard.AddOperationTarget();
      }

      return true;
    }

    /// <summary>
    /// In collection mode only the six custom codes can advance. The naming codes always can, while
    /// separation and identification need more than one batch or document, matching when the later
    /// picker page would be added.
    /// </summary>
    public override bool CanNext()
    {
      if (_settingsCollection != null)
      {
        if (!(lstOperations.SelectedItem is WizardControlOperation operation))
        {
          return false;
        }

        if (operation.Code == "BatchNaming" || operation.Code == "DocumentNaming")
        {
          return true;
        }

        if (operation.Code == "BatchSeparation" || operation.Code == "BatchIdentification")
        {
          return Project.Current != null && Project.Current.Batches.Count > 1;
        }

        if (operation.Code == "DocumentSeparation" || operation.Code == "DocumentIdentification")
        {
          return Project.Current != null && Project.Current.Documents.Count > 1;
        }

        return false;
      }

      // Outside the addOperation flow a selection is enough. Within it, the project must also have
      // at least one page.
      if (_wizard.Flow != WizardFlow.addOperation)
      {
        return IsValid();
      }

      return IsValid() && Project.Current?.Pages != null && Project.Current.Pages.Count > 0;
    }

    public override bool IsValid()
    {
      return lstOperations.SelectedValue != null;
    }

    /// <summary>
    /// Returns false when there is no project, no selection or no settings. Otherwise it stores the
    /// selected Settings object itself on the wizard, so later pages change that same instance.
    /// </summary>
    public override bool Validate()
    {
      if (Project.Current == null)
      {
        return false;
      }

      if (!(lstOperations.SelectedValue is WizardControlOperation operation))
      {
        return false;
      }

      if (operation.Settings == null)
      {
        return false;
      }

      _wizard.Settings = operation.Settings;
      // Custom separation and identification flows default the "type" option to the default batch
      // or document indexing type. Flow was set in Next, so this depends on Next running first.
      if (_wizard.Flow == WizardFlow.addCustomBatchSeparation ||
          _wizard.Flow == WizardFlow.addCustomBatchIdentification)
      {
        _wizard.Settings.SetOption(
          "type",
          IndexingTypeCollection.DefaultBatchType.DisplayName);
      }

      if (_wizard.Flow == WizardFlow.addCustomDocumentSeparation ||
          _wizard.Flow == WizardFlow.addCustomDocumentIdentification)
      {
        _wizard.Settings.SetOption(
          "type",
          IndexingTypeCollection.DefaultDocumentType.DisplayName);
      }

      // Without a collection and with more than one project page, the settings stay unparented
      // here and the method returns true.
      if (_settingsCollection == null
          && Project.Current.Pages != null
          && Project.Current.Pages.Count > 1)
      {
        return true;
      }

      // Example: with a null collection and a project with one page, the operation is attached to
      // Project.Current.Operations.
      var settings = _settingsCollection ?? Project.Current.Operations;
      // Blank-deletion entries need blank detection: an ExtractBlank operation is created in the
      // target when neither the project operations nor the target contain one. The target is then
      // enabled.
      if (operation.Code == "DeleteBlankPage" || operation.Code == "DeleteBlankImage")
      {
        if (!_wizard.CheckExtractBlank(Project.Current.Operations)
            && !_wizard.CheckExtractBlank(settings))
        {
          PluginManager.CreateSettings("ExtractBlank").Parent = settings;
        }

        settings.IsEnabled = true;
      }
      _wizard.Settings.Parent = settings;
      // Inside the designer, the tree reveals and selects the new node and the addition is
      // recorded for undo.
      if (_wizard.FromDesigner)
      {
        DesignerHelper.ProjectTree.Tree.ExpandItem(settings);
        DesignerHelper.ProjectTree.Tree.SelectItem(_wizard.Settings);
        UndoManager.Add(new AddHierarchicalChange(_wizard.Settings));
      }

      return true;
    }
    #endregion
  }

  /// <summary>
  /// One selectable entry in the operation list. Code identifies it to the wizard logic, while the
  /// display properties fall back to the attached Settings.
  /// </summary>
  public class WizardControlOperation
  { public string Code { get; set; }

    private string _name;
    public string Name
    {
      // A null or empty stored name falls back to Settings.LocalizedName, and likewise the tooltip
      // falls back to LocalizedTip, so entries built with null text still show text.
      get { return Settings != null && string.IsNullOrEmpty(_name) ? Settings.LocalizedName : _name; }
      set { _name = value; }
    }

    private string _tooltip;
    public string Tooltip
    {
      get { return Settings != null && string.IsNullOrEmpty(_tooltip) ? Settings.LocalizedTip : _tooltip; }
      set { _tooltip = value; }
    }

    private ImageSource _icon;
    public ImageSource Icon
    {
      // Whenever Settings is present its Icon takes precedence, so the stored icon is used only
      // for entries without settings.
      get { return Settings != null ? Settings.Icon : _icon; }
      set { _icon = value; }
    }

    public Settings Settings { get; set; }

    public WizardControlOperation(
      string code, string name, string tooltip, BitmapImage icon,
      Settings settings)
    {
      Code = code;
      _name = name;
      _icon = icon;
      _tooltip = tooltip;
      Settings = settings;
    }
  }
}
