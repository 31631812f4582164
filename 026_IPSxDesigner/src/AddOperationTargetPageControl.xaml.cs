/*
 * Second wizard page that chooses where the wizard's Settings are attached: the project-wide
 * operations or the operations of one page definition. Pages lazily flattens the project's
 * page-definition tree into a list for the selector, and Validate parents the settings to the
 * chosen collection and reveals it in the designer tree.
 */
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using IPSxControls;
using IPSxCore;
using IPSxServiceApi;
using WPFLocalizeExtension.Engine;

namespace IPSxDesigner
{
  /// <summary>
  /// Logica di interazione per AddOperationTargetControl.xaml
  /// </summary>
  public partial class AddOperationTargetPageControl
  {
    readonly WizardControl _wizard;

    /// <summary>
    /// Built on first read and never rebuilt, so pages added to the project afterwards do not
    /// appear.
    /// </summary>
    private ObservableCollection<PageDefinition> _pages;
    public ObservableCollection<PageDefinition> Pages
    {
      get
      {
        if (_pages != null)
        {
          return _pages;
        }

        // The field is assigned before AddPages runs so that the Pages reads inside the recursion
        // return this same collection instead of starting the build again.
        _pages = new ObservableCollection<PageDefinition>();
        AddPages();
        return _pages;
      }
    }

    private void AddPages()
    {
      if (Project.Current == null)
      {
        return;
      }

      AddPages(Project.Current.Pages);
    }

    private void AddPages(PageDefinition page)
    {
      if (page == null)
      {
        return;
      }

      AddPages(page.Pages);
    }

    /// <summary>
    /// Depth-first pre-order: each page is added before its children. Example: A with child A1,
    /// then B, gives A, A1, B.
    /// </summary>
    private void AddPages(PageDefinitionCollection pages)
    {
      foreach (var page in pages)
      {
        Pages.Add(page);
        AddPages(page);
      }
    }

    public AddOperationTargetPageControl(WizardControl wizard)
    {
      _wizard = wizard;

      DataContext = this;
      InitializeComponent();
      // Selects the second flattened entry, not the first.
      lstPages.SelectedIndex = 1;
      if (Project.Current != null)
      {
        // The list is collapsed when the project has no top-level page definitions.
        lstPages.Visibility = Project.Current.Pages.Count > 0
                                ? Visibility.Visible
                                : Visibility.Collapsed;
      }
    }

    private void listViewItem_MouseDoubleClick(object sender, RoutedEventArgs e)
    {
      _wizard?.OnNext();
    }

    /// <summary>
    /// Walks up the parents first so that ancestors are expanded before the item. The walk stops at
    /// the first node that is neither a PageDefinition nor a PageDefinitionCollection.
    /// </summary>
    private static void Expand(IHierarchicalData item)
    {
      if (item == null)
      {
        return;
      }

      switch (item)
      {
        case PageDefinition _:
        case PageDefinitionCollection _:
          Expand(item.Parent);
          DesignerHelper.ProjectTree.Tree.ExpandItem(item);
          break;
      }
    }

    public override bool IsValid()
    {
      if (Project.Current == null)
      {
        return false;
      }

      // AllPages needs no selection, while the page option needs a selected list item. With
      // neither option checked the page is invalid.
      if (AllPages.IsChecked == true)
      {
        return true;
      }

      if (PageType.IsChecked != true)
      {
        return false;
      }

      return lstPages.SelectedItem != null;
    }

    public override bool Validate()
    {
      if (Project.Current == null)
      {
        return false;
      }

      SettingsCollection settings = null;
      if (AllPages.IsChecked == true)
      {
        settings = Project.Current.Operations;
      }

      // When both options are checked, the selected page overrides the project-wide target.
      if (PageType.IsChecked == true)
      {
        if (!(lstPages.SelectedItem is PageDefinition page))
        {
          return false;
        }

        Expand(page);
        settings = page.Operations;
      }

      // With neither option checked, nothing is attached and the method still returns true.
      if (settings == null)
      {
        return true;
      }
      // Blank deletion is recognised by comparing the display name with localized strings. When a
      // match is found, ExtractBlank is ensured in the target and the target is enabled, as on the
      // operation page.
      if (_wizard.Settings.Name == "Delete"
          && (_wizard.Settings.DisplayName == Babl.GetString("ISettingsDeleteBlankPage")
              || _wizard.Settings.DisplayName == Babl.GetString("ISettingsDeleteBlankImage")))
      {
        if (!_wizard.CheckExtractBlank(Project.Current.Operations)
            && !_wizard.CheckExtractBlank(settings))
        {
          PluginManager.CreateSettings("ExtractBlank").Parent = settings;
        }

        settings.IsEnabled = true;
      }
      _wizard.Settings.Parent = settings;
      DesignerHelper.ProjectTree.Tree.ExpandItem(settings);
      DesignerHelper.ProjectTree.Tree.SelectItem(_wizard.Settings);

      return true;
    }
  }
}
