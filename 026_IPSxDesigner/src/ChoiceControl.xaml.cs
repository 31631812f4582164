/*
 * Shows the wizard's first page, a list of WizardChoice items, and turns the selected item's Name
 * into a WizardFlow. On Next, or on a double-click, which goes through the wizard's OnNext, each
 * branch sets wizard.Flow and most branches also rebuild wizard.Pages after the first page. Load
 * sets Flow back to choice each time the page is shown, and Validate only maps a selection to a
 * flow while that state holds. CanFinish lets a few choices end the wizard straight from this
 * page.
 */
using IPSxControls;
using IPSxServiceApi;
using System;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace IPSxDesigner
{
  /// <summary>
  /// Interaction logic for ChoiceControl.xaml
  /// </summary>
  public partial class ChoiceControl : WizardPageControl
  {
    /// <summary>
    /// Shared wizard whose Flow and Pages this page rewrites. Only the double-click handler checks
    /// it for null, so every other member needs it to be non-null.
    /// </summary>
    private WizardControl wizard;

    public ObservableCollection<WizardChoice> Choices { get; set; }

    public ChoiceControl(WizardControl wizard)
      : base()
    {
      // The constructor leaves Choices empty for the caller to fill, and DataContext is set before
      // InitializeComponent so that bindings on this control can find Choices when the markup
      // loads.
      this.Choices = new ObservableCollection<WizardChoice>();
      this.wizard = wizard;
      this.DataContext = this;

      this.InitializeComponent();
    }

    private void lstChoices_MouseDoubleClick(object sender, MouseButtonEventArgs e)
    {
      // A double-click takes the same path as the wizard's Next button.
      if (wizard != null)
        wizard.OnNext();
    }

    private void AddImage()
    {
      wizard.Flow = WizardFlow.addImage;
      // Keeps page 0, which is this choice page, and drops the pages a previous choice added, so
      // going back and picking again does not stack them. For example, [choice, A, B] becomes
      // [choice], and then the new page is added.
      while (wizard.Pages.Count > 1)
        wizard.Pages.RemoveAt(1);
      wizard.Pages.Add(new WizardPage(new AddImageControl(wizard), "WizardAddImage"));
    }

    private void AddOperation()
    {
      wizard.Flow = WizardFlow.addOperation;
      while (wizard.Pages.Count > 1)
        wizard.Pages.RemoveAt(1);
      wizard.Pages.Add(new WizardPage(new AddOperationPageControl(wizard, null), "WizardAddOperation"));
    }

    private void AddImageOperation()
    {
      wizard.Flow = WizardFlow.addImageOperation;
      while (wizard.Pages.Count > 1)
        wizard.Pages.RemoveAt(1);
      wizard.Pages.Add(new WizardPage(new AddImageOperationControl(wizard, false), "WizardAddImageOperation"));
    }

    private void AddPageType()
    {
      wizard.Flow = WizardFlow.addPageType;

      while (wizard.Pages.Count > 1)
        wizard.Pages.RemoveAt(1);
      wizard.Pages.Add(new WizardPage(new AddPageTypeControl(wizard), "WizardAddPageType"));
    }

    private void AddBatchType()
    {
      wizard.Flow = WizardFlow.addBatchType;

      while (wizard.Pages.Count > 1)
        wizard.Pages.RemoveAt(1);
      // Two pages are added in order. The naming page receives the Flow that was just set.
      wizard.Pages.Add(new WizardPage(new AddBatchTypeControl(wizard), "WizardAddBatchType"));
      wizard.Pages.Add(new WizardPage(new AddNamingControl(wizard, wizard.Flow), "WizardAddBatchNaming"));
    }

    private void AddBatchSeparation()
    {
      // Only Flow changes here, and wizard.Pages is left as it is.
      wizard.Flow = WizardFlow.addBatchSeparation;
    }

    private void AddBatchSeparationBasedOnZone()
    {
      wizard.Flow = WizardFlow.addBatchSeparationBasedOnZone;
    }

    private void AddDocumentType()
    {
      wizard.Flow = WizardFlow.addDocumentType;

      while (wizard.Pages.Count > 1)
        wizard.Pages.RemoveAt(1);
      wizard.Pages.Add(new WizardPage(new AddDocumentTypeControl(wizard), "WizardAddDocumentType"));
      wizard.Pages.Add(new WizardPage(new AddNamingControl(wizard, wizard.Flow), "WizardAddDocumentNaming"));
    }

    private void AddDocumentSeparation()
    {
      wizard.Flow = WizardFlow.addDocumentSeparation;
    }

    private void AddDocumentSeparationBasedOnZone()
    {
      wizard.Flow = WizardFlow.addDocumentSeparationBasedOnZone;
    }

    private void AddOutputType()
    {
      wizard.Flow = WizardFlow.addOutputType;

      while (wizard.Pages.Count > 1)
        wizard.Pages.RemoveAt(1);

      // The destination page follows the type page.
      wizard.Pages.Add(new WizardPage(new AddOutputTypeControl(wizard), "WizardAddOutputType"));
      wizard.Pages.Add(new WizardPage(new AddOutputTypeDestinationControl(wizard), "WizardAddOutputTypeDestination"));

      // Gives the wizard's output type a unique display name from the current project, but only
      // when both objects exist.
      if (wizard.OutputType != null && Project.Current != null)
        wizard.OutputType.DisplayName = Project.Current.GetUniqueOutputTypeName(null);
    }

    /// <summary>
    /// The "addDataSource" choice comes here. The list, ODBC, Excel, folders and DrareNo variants
    /// below add the same page and differ only in the Flow value they set.
    /// </summary>
    private void AddDataSourceType()
    {
      wizard.Flow = WizardFlow.addDataSourceType;

      while (wizard.Pages.Count > 1)
        wizard.Pages.RemoveAt(1);
      wizard.Pages.Add(new WizardPage(new AddDataSourceTypeControl(wizard), "WizardAddDataSourceType"));
    }

    private void AddDataSourceList()
    {
      wizard.Flow = WizardFlow.addDataSourceList;
      while (wizard.Pages.Count > 1)
        wizard.Pages.RemoveAt(1);
      wizard.Pages.Add(new WizardPage(new AddDataSourceTypeControl(wizard), "WizardAddDataSourceType"));
    }

    private void AddDataSourceOdbc()
    {
      wizard.Flow = WizardFlow.addDataSourceOdbc;
      while (wizard.Pages.Count > 1)
        wizard.Pages.RemoveAt(1);
      wizard.Pages.Add(new WizardPage(new AddDataSourceTypeControl(wizard), "WizardAddDataSourceType"));
    }

    private void AddDataSourceExcel()
    {
      wizard.Flow = WizardFlow.addDataSourceExcel;
      while (wizard.Pages.Count > 1)
        wizard.Pages.RemoveAt(1);
      wizard.Pages.Add(new WizardPage(new AddDataSourceTypeControl(wizard), "WizardAddDataSourceType"));
    }

    private void AddDataSourceFolders()
    {
      wizard.Flow = WizardFlow.addDataSourceFolders;
      while (wizard.Pages.Count > 1)
        wizard.Pages.RemoveAt(1);
      wizard.Pages.Add(new WizardPage(new AddDataSourceTypeControl(wizard), "WizardAddDataSourceType"));
    }

    private void AddDataSourceDrareNo()
    {
      wizard.Flow = WizardFlow.addDataSourceDrareNo;
      while (wizard.Pages.Count > 1)
        wizard.Pages.RemoveAt(1);
      wizard.Pages.Add(new WizardPage(new AddDataSourceTypeControl(wizard), "WizardAddDataSourceType"));
    }

    /// <summary>
    /// Setting Flow back to choice on every load lets Validate map the selection again after the
    /// user returns to this page.
    /// </summary>
    public override bool Load()
    {
      wizard.Flow = WizardFlow.choice;
      return base.Load();
    }

    private string GetChoice()
    {
      // An item that is not a WizardChoice gives null, the same as having no selection.
      WizardChoice c = lstChoices.SelectedItem as WizardChoice;
      return (c != null) ? c.Name : null;
    }

    public override bool Next()
    {
      string choice = GetChoice();
      // With no selection, Next refuses and nothing changes.
      if (choice == null)
        return false;

      // These are case-sensitive comparisons against Name. A name that matches no branch still
      // returns true and leaves Flow and Pages unchanged.
      if (choice.Equals("addImage"))
        AddImage();
      else if (choice.Equals("addOperation"))
        AddOperation();
      else if (choice.Equals("addImageOperation"))
        AddImageOperation();
      else if (choice.Equals("addPageType"))
        AddPageType();
      else if (choice.Equals("addDocumentType"))
        AddDocumentType();
      else if (choice.Equals("addDocumentSeparation"))
        AddDocumentSeparation();
      else if (choice.Equals("addDocumentSeparationBasedOnZone"))
        AddDocumentSeparationBasedOnZone();
      else if (choice.Equals("addBatchType"))
        AddBatchType();
      else if (choice.Equals("addBatchSeparation"))
        AddBatchSeparation();
      else if (choice.Equals("addBatchSeparationBasedOnZone"))
        AddBatchSeparationBasedOnZone();
      else if (choice.Equals("addOutputType"))
        AddOutputType();
      else if (choice.Equals("addDataSource"))
        AddDataSourceType();
      else if (choice.Equals("addDataSourceList"))
        AddDataSourceList();
      else if (choice.Equals("addDataSourceOdbc"))
        AddDataSourceOdbc();
      else if (choice.Equals("addDataSourceExcel"))
        AddDataSourceExcel();
      else if (choice.Equals("addDataSourceFolers"))
        AddDataSourceFolders();
      else if (choice.Equals("addDataSourceDrareNo"))
        AddDataSourceDrareNo();
      return true;
    }

    public override bool CanNext()
    {
      return IsValid();
    }

    public override bool CanFinish()
    {
      // The wizard can only finish directly from this page for an image whose file exists at
      // wizard.PathOnDisk, or for a page, batch or document type. Every other choice gives false.
      string choice = GetChoice();
      if (choice == null)
        return false;

      if (choice.Equals("addImage"))
        return System.IO.File.Exists(wizard.PathOnDisk);
      else if (choice.Equals("addPageType") || choice.Equals("addBatchType") || choice.Equals("addDocumentType"))
        return true;
      return false;
    }

    public override bool IsValid()
    {
      // A selection is enough to allow Next, whatever its Name is.
      return lstChoices.SelectedItem != null;
    }

    public override bool Validate()
    {
      // The mapping only runs while the wizard is still in the choice state. After Next has set
      // Flow, Validate returns true at once.
      if (wizard.Flow == WizardFlow.choice)
      {
        string choice = GetChoice();
        if (choice == null)
          return false;
        if (choice.Equals("addImage"))
          wizard.Flow = WizardFlow.addImage;
        if (choice.Equals("addPageType"))
          wizard.Flow = WizardFlow.addPageType;
        if (choice.Equals("addBatchType"))
          wizard.Flow = WizardFlow.addBatchType;
        if (choice.Equals("addDocumentType"))
          wizard.Flow = WizardFlow.addDocumentType;
        // A name outside these four leaves Flow at choice, which is not none, so the result is
        // still true. For example, "addOperation" gives true with Flow still set to choice.
        return wizard.Flow != WizardFlow.none;
      }
      return true;
    }
  }
}
