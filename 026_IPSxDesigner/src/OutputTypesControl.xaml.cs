/*
 * Lists the project's output types and adds new ones. A new output type gets an empty parsed
 * condition, a generated name and a copy of the project's "folder" destination. The
 * DeleteBatchOnExport dependency property mirrors the project flag: BeginEdit loads it, and its
 * change callback writes it back.
 */
using System.Windows;
using System.Windows.Input;
using IPSxServiceApi;

namespace IPSxDesigner
{
  public partial class OutputTypesControl
  {
    public static readonly DependencyProperty DeleteBatchOnExportProperty = DependencyProperty.Register(nameof(DeleteBatchOnExport), typeof(bool), typeof(OutputTypesControl), new PropertyMetadata(OnDeleteBatchOnExportPropertyChanged));

    public bool DeleteBatchOnExport
    {
      get => (bool)GetValue(DeleteBatchOnExportProperty);
      set => SetValue(DeleteBatchOnExportProperty, value);
    }

    /// <summary>
    /// Writes the new value to the current project only when it differs. As a result, the
    /// assignment in BeginEdit, which copies the project's own value, leaves the project untouched.
    /// </summary>
    private static void OnDeleteBatchOnExportPropertyChanged(DependencyObject source, DependencyPropertyChangedEventArgs e)
    {
      Project project = Project.Current;
      if (project == null)
        return;
      var val = (bool)e.NewValue;
      if (project.DeleteBatchOnExport == val)
        return;
      project.DeleteBatchOnExport = val;
    }

    public OutputTypesControl()
    {
      InitializeComponent();

      // The static CurrentListView points at the list of the most recently constructed control.
      CurrentListView = outputsList;
      SetCommandBindings();
      chkDelBatch.DataContext = this;
    }

    private OutputTypeCollection outputs = null;
    public OutputTypeCollection Outputs
    {
      set
      {
        outputs = value;
        outputsList.ItemsSource = outputs;
      }
    }

    public static System.Windows.Controls.ListView CurrentListView { get; private set; }

    private void Add_Click(object sender, RoutedEventArgs e)
    {
      Project project = Project.Current;

      // Only the first destination with id "folder" is cloned into the new output type. If the
      // project has none, nothing is added.
      OutputType outputType = new OutputType(project.OutputTypes);

      outputType.Condition = new IPSxCore.Expression.BooleanExpression();
      outputType.Condition.Parse();

      outputType.GenerateName();

      // Add folder as destination per default
      foreach (OutputDestination destination in project.OutputDestinations)
      {
        if (destination.Id == "folder")
        {
          outputType.Destinations.Add((OutputDestination)destination.Clone());
          break;
        }
      }

      // Refreshes the collection, records the first-output-type achievement and expands the output
      // types node in the project tree.
      project.OutputTypes.ForceRefresh();
      IPSxCore.UserSettings.Current.Achieve("AchievementFirstOutputType");
      DesignerHelper.ProjectTree.Tree.ExpandItem(project.OutputTypes);
    }

    private void outputsList_MouseDoubleClick(object sender, System.Windows.Input.MouseButtonEventArgs e)
    {
      if (outputsList.SelectedItem != null)
        DesignerHelper.SelectItem(outputsList.SelectedItem as IPSxCore.IHierarchicalData);
    }

    private void SetCommandBindings()
    {
      CommandBindings.Add(new CommandBinding(IPSxControls.Commands.CreateOutput.Command, Add_Click));
    }

    public override void BeginEdit()
    {
      Project project = Project.Current;
      if (project == null)
        return;
      // Get the settings into binding variable
      DeleteBatchOnExport = project.DeleteBatchOnExport;
    }

  }
}
