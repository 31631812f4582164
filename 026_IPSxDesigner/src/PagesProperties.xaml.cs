/*
 * Shows the project's page types in a list bound to the Pages dependency property. New page types
 * are added through the page-type wizard, run with the addPageType flow on that collection.
 * Double-clicking an entry selects that page type in the designer.
 */
using System.Windows;
using System.Windows.Input;
using IPSxServiceApi;

namespace IPSxDesigner
{
  /// <summary>
  /// Interaction logic for PagesProperties.xaml
  /// </summary>
  public partial class PagesProperties
  {
    public PagesProperties()
    {
      DataContext = this;
      this.InitializeComponent();
      // Each new instance replaces the static CurrentListView with its own list.
      CurrentListView = lst;

      this.CommandBindings.Add(new CommandBinding(IPSxControls.Commands.AddPageType.Command, this.Add_Click));
    }

    public static readonly DependencyProperty PagesProperty =
     DependencyProperty.Register("Pages", typeof(PageDefinitionCollection), typeof(PagesProperties));

    public PageDefinitionCollection Pages
    {
      get => (PageDefinitionCollection)GetValue(PagesProperty);
      set => SetValue(PagesProperty, value);
    }

    public static System.Windows.Controls.ListView CurrentListView { get; private set; }

    private void lst_PreviewMouseDoubleClick(object sender, MouseButtonEventArgs e)
    {
      if (lst.SelectedItem != null)
        DesignerHelper.SelectItem(lst.SelectedItem as PageDefinition);
    }

    private void Add_Click(object sender, RoutedEventArgs e)
    {
      WizardControl wiz = new WizardControl();
      wiz.Initialize(WizardFlow.addPageType, Pages);
      wiz.ShowDialog(640, 540);
    }
  }
}
