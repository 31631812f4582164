/*
 * Edits one output type in the designer. The OutputType setter fills the condition and file-naming
 * expression editors with sample expressions, and Initialize binds the destination list. The
 * list's selection then decides which plugin settings panel UserInterface shows. Commands, the
 * Delete key and button handlers add, rename and remove destinations on the output type. Changing
 * the output format pushes its id into every destination's settings, and
 * DestinationTemplateSelector supplies the destination list's item template.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using IPSxCore;

using IPSxControls;

using IPSxServiceApi;
using WPFLocalizeExtension.Engine;
using Image = System.Drawing.Image;
using Application = System.Windows.Application;
using UserControl = System.Windows.Controls.UserControl;

namespace IPSxDesigner
{
  public partial class OutputTypeProperties : EditableControl
  {
    /// <summary>
    /// Each setter in this class raises a property change so bindings against this control, which
    /// is its own DataContext, pick up the new value.
    /// </summary>
    private ObservableCollection<ExpressionSample> _namingSamples = new ObservableCollection<ExpressionSample>();

    public ObservableCollection<ExpressionSample> NamingSamples
    {
      get => _namingSamples;
      set
      {
        _namingSamples = value;
        OnPropertyChanged("NamingSamples");
      }
    }

    /// <summary>
    /// Holds the panel the destination plugin built for the selected destination, or null when no
    /// destination is selected.
    /// </summary>
    private UserControl _userInterface;

    public UserControl UserInterface
    {
      get => _userInterface;
      set
      {
        _userInterface = value;
        OnPropertyChanged("UserInterface");
      }
    }

    private OutputType _outputType;

    public OutputType OutputType
    {
      get => _outputType;
      set
      {
        // The field is stored first because the lines below read the new value back through the
        // OutputType getter.
        _outputType = value;

        // Add samples
        if (Project.Current != null)
        {
          // Samples are rebuilt only when a project is open and the value is non-null. Otherwise
          // the editors keep their previous samples and only the change notification below is
          // raised.
          if (value != null)
          {
            ObservableCollection<ExpressionSample> samples = new ObservableCollection<ExpressionSample>()
            {
              new ExpressionSample(Babl.GetString("VariableImageIsBest"), "Image.IsBest"),
              new ExpressionSample(Babl.GetString("VariableImageIsTrueColor"), "Image.IsColor"),
              new ExpressionSample(Babl.GetString("VariableImageIsGrayscale"), "Image.IsGrayscale"),
              new ExpressionSample(Babl.GetString("VariableImageIsBitonal"), "Image.IsBitonal"),
              new ExpressionSample(Babl.GetString("VariableImageIsChecked"), "Image.IsChecked"),
              new ExpressionSample(Babl.GetString("VariableImageIsVisible"), "Image.IsVisible"),
            };
            // These helpers extend the local list, passed by reference, with page, document and
            // batch variables after the six image flags.
            ExpressionControlEx.AddPageTypes(ref samples);
            ExpressionControlEx.AddDocumentTypes(ref samples);
            ExpressionControlEx.AddBatchTypes(ref samples);
            // Clearing Samples first means AddExpressions receives null, not the samples built for
            // a previous output type.
            Condition.Samples = null;
            Condition.Samples = IPSxControls.ExpressionExtension.AddExpressions(Condition.Samples, false, true, true, false, false);
            // Each sample is inserted at index 0, so the block lands ahead of the common
            // expressions in reverse order. The last added batch variable ends up first and
            // "Image.IsBest" sits just before the common expressions.
            foreach (ExpressionSample sample in samples)
              Condition.Samples.Insert(0, sample);

            // Binds the name editor and the filename expression editor to the new output type.
            txtName.Object = OutputType;
            Naming.Expression = OutputType.Filename;
            Naming.WizardObject = value;
            AddNamingSamples();
          }
        }
        OnPropertyChanged("OutputType");

      }
    }

    /// <summary>
    /// Builds the naming editor's samples the same way. The three filename templates have empty
    /// labels and end up in the order Output.Type + Document.Count, Document.Name + Image.Index,
    /// Document.Name, ahead of the common expressions.
    /// </summary>
    private void AddNamingSamples()
    {
      ObservableCollection<ExpressionSample> samples = new ObservableCollection<ExpressionSample>()
      {
        new ExpressionSample("", "Document.Name"),
        new ExpressionSample("", $"Document.Name + \" \" + Image.Index"),
        new ExpressionSample("", $"Output.Type + \" \" + Document.Count"),
      };
      Naming.Samples = null;
      Naming.Samples = IPSxControls.ExpressionExtension.AddExpressions(Naming.Samples, false, true, true, false, false);
      foreach (ExpressionSample sample in samples)
        Naming.Samples.Insert(0, sample);
      // "Document.Name" becomes the default, matching the third of the inserted samples.
      Naming.DefaultValue = "Document.Name";
    }

    public OutputTypeProperties()
    {
      // DataContext is set before InitializeComponent so the XAML bindings resolve against this
      // instance from the start.
      DataContext = this;
      InitializeComponent();

      KeyDown += OutputTypeProperties_KeyDown;
      SetCommandBindings();
    }

    /// <summary>
    /// Assigning OutputType runs the setter above before the destination list is bound. A null
    /// output type leaves the list with no items.
    /// </summary>
    public void Initialize(OutputType outputType)
    {
      OutputType = outputType;
      DataContext = this;

      ListDestinations.ItemsSource = outputType?.Destinations;

      if (outputType != null)
      {
        // Repeats the filename assignment from the setter, so the naming editor gets it even when
        // no project is open and the setter skipped it.
        Naming.Expression = OutputType.Filename;
      }

      if (ListDestinations.Items.Count == 1)
        ListDestinations.SelectedIndex = 0;

      // When this changes the selection, ListDestinations_SelectionChanged runs and builds the
      // destination's settings panel.
      if (ListDestinations.HasItems)
        ListDestinations.SelectedIndex = 0;

      // With no destinations, or none selected, the content border is drawn with zero thickness.
      if (ListDestinations.Items.Count == 0 || ListDestinations.SelectedIndex == -1)
        brdContent.BorderThickness = new Thickness(0);
    }

    #region Eventhandlers

    /// <summary>
    /// Pressing Delete inside the destination list removes the selected destination. Anywhere else
    /// in this control the key is only marked handled, so it does not route on to the control's
    /// ancestors.
    /// </summary>
    private void OutputTypeProperties_KeyDown(object sender, KeyEventArgs e)
    {
      if (ListDestinations.IsKeyboardFocusWithin && e.Key == Key.Delete)
      {
        DeleteDestination();
        e.Handled = true;
      }
      else if (IsKeyboardFocusWithin && e.Key == Key.Delete)
      {
        e.Handled = true;
      }
    }

    private void btnVariablesUp(object sender, MouseButtonEventArgs e)
    {
      popVariables.IsOpen = false;
    }

    /// <summary>
    /// Pressing the mouse on the variables button opens the popup bound to this control, and
    /// releasing it closes the popup, so it shows only while the button is held.
    /// </summary>
    private void btnVariablesDown(object sender, MouseButtonEventArgs e)
    {
      popVariables.DataContext = this;
      popVariables.IsOpen = true;
    }

    #endregion

    /// <summary>
    /// Commits the pending name edit first, then refreshes the output type, skipping the refresh
    /// when none is set.
    /// </summary>
    public override void EndEdit()
    {
      txtName.ForceSave();

      OutputType?.ForceRefresh();
    }

    #region Format Settings

    private void EditFormat(object sender, RoutedEventArgs e)
    {
      // The plugin factory is looked up by the format's name. If no factory is found, the command
      // does nothing.
      PluginFactory factory = PluginManager.GetFactory(OutputType.Format.Name);

      if (factory == null)
        return;

      // Passes the format's own UserInterface name when one is set, otherwise "IPSx". The panel is
      // built over Format.Settings and shown in the modal dialog below.
      UserControl sampleUserControl = (UserControl)factory.CreateUserInterface(OutputType.Format.Settings, OutputType.Format.UserInterface ?? "IPSx");

      ContentDialog dlg = new ContentDialog(sampleUserControl, Babl.GetString("Settings"), ScrollBarVisibility.Auto, ScrollBarVisibility.Disabled, true, true, true, false, null, true)
      {
        Owner = Application.Current.MainWindow,
        Width = 580,
        ResizeMode = System.Windows.ResizeMode.NoResize,
        SizeToContent = SizeToContent.Height
      };

      dlg.ShowDialog();
    }

    /// <summary>
    /// Records whether the current format has editable settings. It is set in
    /// ListOutputs_SelectionChanged and mirrored into FormatSettings.IsEnabled.
    /// </summary>
    private bool _canEditFormat;

    public bool CanEditFormat
    {
      get => _canEditFormat;
      set
      {
        _canEditFormat = value;
        OnPropertyChanged("CanEditFormat");
      }
    }

    #endregion

    #region Destionation Handling

    private void btnAdd_Click(object sender, RoutedEventArgs e)
    {
      // The wizard receives this output type. On a true dialog result the last list entry is
      // selected, and the output type is refreshed either way.
      WizardControl wiz = new WizardControl(_outputType);
      bool? result = wiz.ShowDialog(640, 540);
      if (result.HasValue && result.Value)
        ListDestinations.SelectedIndex = ListDestinations.Items.Count - 1;
      OutputType.ForceRefresh();
    }

    private void btnDelete_Click(object sender, RoutedEventArgs e)
    {
      DeleteDestination();
      OutputType.ForceRefresh();
    }

    private void btnRename_Click(object sender, RoutedEventArgs e)
    {
      // Nothing changes without a selection, or when the rename dialog returns null or empty text.
      OutputDestination selectedItem = ListDestinations.SelectedItem as OutputDestination;
      if (selectedItem == null)
        return;

      string newName = RenameSampleControl.ShowDialog(selectedItem.DisplayName);
      if (!string.IsNullOrEmpty(newName))
        selectedItem.DisplayName = newName;
    }

    /// <summary>
    /// Asks for confirmation, removes the selected destination and moves the selection to the one
    /// before it. Deleting index 2 selects 1. Deleting index 0 gives -1, so index 0, now the next
    /// destination, is selected. Deleting the only destination clears the selection.
    /// </summary>
    private void DeleteDestination()
    {
      int oldIndex = ListDestinations.SelectedIndex;
      OutputDestination selectedItem = ListDestinations.SelectedItem as OutputDestination;
      if (selectedItem == null)
        return;

      eMessageBoxResult res = CMessageBox.Show(Babl.GetString("Delete") + " " + selectedItem.DisplayName + "?", Babl.GetString("ConfirmDeleteTitle"), eMessageBoxButton.YesNo, eMessageBoxImage.Question, eMessageBoxResult.None);
      if (res != eMessageBoxResult.Yes)
        return;

      _outputType.RemoveDestination(selectedItem);

      int newSelectIndex = oldIndex - 1;
      if (_outputType.Destinations.Count > 0)
        ListDestinations.SelectedIndex = newSelectIndex >= 0 ? newSelectIndex : oldIndex;
      else
      {
        ListDestinations.SelectedIndex = -1;
      }

      // Only removing the ConnectorDrareNo destination makes the project's data sources
      // reload.
      if (selectedItem.Name != "ConnectorDrareNo") return;
      if (Project.Current != null)
        Project.Current.UpdateDataSources(true);
    }

    #endregion

    #region Selection Changed & Co.

    /// <summary>
    /// A cleared selection also clears the panel. If no plugin factory matches the destination's
    /// name, the previous panel stays shown.
    /// </summary>
    private void ListDestinations_SelectionChanged(object sender, SelectionChangedEventArgs e)
    {
      OutputDestination selection = ListDestinations.SelectedItem as OutputDestination;
      if (selection == null)
      {
        UserInterface = null;
        return;
      }

      PluginFactory factory = PluginManager.GetFactory(selection.Name);

      if (factory != null)
      {
        // The destination's settings receive the current format id under "formatid" before the
        // plugin builds its panel from them.
        selection.Settings.SetOption("formatid", OutputType.Format.Id);
        UserInterface = (UserControl)factory.CreateUserInterface(selection.Settings, "IPSx");
      }
    }

    private void ListOutputs_SelectionChanged(object sender, SelectionChangedEventArgs e)
    {
      // Formats "png", "bmp", "txt" and "xlsx" get a disabled format-settings control. Any other
      // id enables it.
      switch (OutputType.Format.Id)
      {
        case "png":
        case "bmp":
        case "txt":
        case "xlsx":
          CanEditFormat = false;
          break;
        default:
          CanEditFormat = true;
          break;
      }
      FormatSettings.IsEnabled = CanEditFormat;

      UpdateDestinations(OutputType.Format.Id);
    }

    /// <summary>
    /// Writes the id under "formatId" into every destination bound to the list, and does nothing
    /// while the list has no source.
    /// </summary>
    private void UpdateDestinations(string formatId)
    {
      if (ListDestinations.ItemsSource != null)
      {
        foreach (OutputDestination destination in ListDestinations.ItemsSource)
        {
          destination.Settings.SetOption("formatId", formatId);
        }
      }
    }

    /// <summary>
    /// Only the rename command has a CanExecute handler, and CanRenameDestination ties it to a
    /// destination being selected.
    /// </summary>
    private void SetCommandBindings()
    {
      CommandBindings.Add(new CommandBinding(Commands.AddDestination.Command, btnAdd_Click));
      CommandBindings.Add(new CommandBinding(Commands.RemoveDestination.Command, btnDelete_Click));
      CommandBindings.Add(new CommandBinding(Commands.RenameDestination.Command, btnRename_Click, CanRenameDestination));
      CommandBindings.Add(new CommandBinding(Commands.FormatSettings.Command, EditFormat));
    }

    private void CanRenameDestination(object sender, CanExecuteRoutedEventArgs canExecuteRoutedEventArgs)
    {
      canExecuteRoutedEventArgs.CanExecute = ListDestinations.SelectedItem != null;
    }
    #endregion

  }

  /// <summary>
  /// Returns Template for every item, whatever its type, so DummyTemplate is never chosen here.
  /// </summary>
  public class DestinationTemplateSelector : DataTemplateSelector
  {
    public DataTemplate Template { get; set; }
    public DataTemplate DummyTemplate { get; set; }

    public override DataTemplate SelectTemplate(object item, DependencyObject container)
    {
      return Template;
    }
  }
}
