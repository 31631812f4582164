/*
 * Edits one page type held in DataContext. BeginEdit fills the condition editor's samples, binds
 * the editors to the page and remembers its display name and fingerprint flag. EndEdit saves the
 * description, resets the project fingerprint when either remembered value changed, and updates
 * the page.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Net.Mime;
using System.Windows;

using IPSxCore;

using IPSxControls;

using IPSxServiceApi;
using WPFLocalizeExtension.Engine;


namespace IPSxDesigner
{
  public partial class PageProperties : IPSxControls.EditableControl
  {
    public PageProperties()
    {
      // Starts with a new PageDefinition as DataContext, so the bindings have an object before a
      // page is assigned.
      DataContext = new PageDefinition();
      InitializeComponent();
    }

    private PageDefinition Page
    {
      get => DataContext as PageDefinition;
      set => DataContext = value;
    }

    private string displayName;
    private bool hasFingerprint;

    public override void BeginEdit()
    {
      if (Page == null)
        return;

      // samples
      if (Project.Current != null)
      {
        ObservableCollection<ExpressionSample> samples = new ObservableCollection<ExpressionSample>();
        // The input-file sample is offered only when the project scans from files. Zone samples
        // follow the blank-page sample, and insertion at index 0 puts them first, in reverse
        // order.
        if (Project.Current.ScanFromFiles)
          samples.Add(new ExpressionSample("InputFile", "Input.PageIndex == 1"));
        samples.Add(new ExpressionSample("PageBlank", "Page.IsBlank"));
        ExpressionControlEx.AddZones(ref samples);
        Condition.Samples = null;
        Condition.Samples = IPSxControls.ExpressionExtension.AddExpressions(Condition.Samples, false, true, true, false, false);
        foreach (ExpressionSample sample in samples)
          Condition.Samples.Insert(0, sample);
      }

      Condition.WizardObject = Page;
      Condition.Expression = Page.Condition;

      txtName.Object = Page;

      displayName = Page.DisplayName;
      hasFingerprint = Page.HasFingerprint;

      // The confidence controls show only when the page's Pages list exists and is empty. A null
      // list or one with entries hides them.
      lblConfidence.Visibility = Page.Pages == null || Page.Pages.Count > 0 ? Visibility.Collapsed : Visibility.Visible;
      ctlConfidence.Visibility = Page.Pages == null || Page.Pages.Count > 0 ? Visibility.Collapsed : Visibility.Visible;
    }

    public override void EndEdit()
    {
      PageDefinition page = DataContext as PageDefinition;

      if (page == null)
        return;

      page.Description = txtDescription.Text;

      // Compares against the values captured in BeginEdit, so changing the name or the fingerprint
      // flag resets the project's fingerprint.
      if (displayName != Page.DisplayName || hasFingerprint != Page.HasFingerprint)
        if (Project.Current != null)
          Project.Current.ResetFingerPrint();

      page.Update();

      txtName.ForceSave();
    }

    private void btnVariablesUp(object sender, System.Windows.Input.MouseButtonEventArgs e)
    {
      popVariables.IsOpen = false;
    }

    private void btnVariablesDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
    {
      popVariables.DataContext = DataContext;
      popVariables.IsOpen = true;
    }

  }

}
