// Stands in for the product WPF control library IPSxControls: the types the project designer (026) names, written from its callers.
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace IPSxControls
{
    /// <summary>A window around a content control.</summary>
    public partial class ContentDialog : Window
    {
        public ContentDialog(object content, string title) { Content = content; Title = title; }
    }

    /// <summary>What a drop carries in the operations tree.</summary>
    public partial class DropInfo { }

    /// <summary>A sample expression offered to the user: its name and text.</summary>
    public partial class ExpressionSample
    {
        public ExpressionSample(string name, string expression) { Name = name; Expression = expression; }
        public string Name { get; set; }
        public string Expression { get; set; }
    }

    public partial class ImageViewer : UserControl { }
    public partial class DateControl : UserControl { }
    public partial class ListControl : UserControl { }

    /// <summary>The routed commands of the designer's panels.</summary>
    public static partial class Commands
    {
        public static readonly DesignerCommand AddDestination = new DesignerCommand("AddDestination", "AddDestination", typeof(Commands));
        public static readonly DesignerCommand AddDocumentType = new DesignerCommand("AddDocumentType", "AddDocumentType", typeof(Commands));
        public static readonly DesignerCommand AddInputType = new DesignerCommand("AddInputType", "AddInputType", typeof(Commands));
        public static readonly DesignerCommand AddPageType = new DesignerCommand("AddPageType", "AddPageType", typeof(Commands));
        public static readonly DesignerCommand Browse = new DesignerCommand("Browse", "Browse", typeof(Commands));
        public static readonly DesignerCommand CreateBatchType = new DesignerCommand("CreateBatchType", "CreateBatchType", typeof(Commands));
        public static readonly DesignerCommand CreateDesignerField = new DesignerCommand("CreateDesignerField", "CreateDesignerField", typeof(Commands));
        public static readonly DesignerCommand CreateOutput = new DesignerCommand("CreateOutput", "CreateOutput", typeof(Commands));
        public static readonly DesignerCommand CreateScript = new DesignerCommand("CreateScript", "CreateScript", typeof(Commands));
        public static readonly DesignerCommand DeleteInputType = new DesignerCommand("DeleteInputType", "DeleteInputType", typeof(Commands));
        public static readonly DesignerCommand DeleteScript = new DesignerCommand("DeleteScript", "DeleteScript", typeof(Commands));
        public static readonly DesignerCommand Edit = new DesignerCommand("Edit", "Edit", typeof(Commands));
        public static readonly DesignerCommand EditScript = new DesignerCommand("EditScript", "EditScript", typeof(Commands));
        public static readonly DesignerCommand Erase = new DesignerCommand("Erase", "Erase", typeof(Commands));
        public static readonly DesignerCommand FormatSettings = new DesignerCommand("FormatSettings", "FormatSettings", typeof(Commands));
        public static readonly DesignerCommand MoveDownDesignerField = new DesignerCommand("MoveDownDesignerField", "MoveDownDesignerField", typeof(Commands));
        public static readonly DesignerCommand MoveUpDesignerField = new DesignerCommand("MoveUpDesignerField", "MoveUpDesignerField", typeof(Commands));
        public static readonly DesignerCommand RefreshScript = new DesignerCommand("RefreshScript", "RefreshScript", typeof(Commands));
        public static readonly DesignerCommand RemoveDestination = new DesignerCommand("RemoveDestination", "RemoveDestination", typeof(Commands));
        public static readonly DesignerCommand RenameDestination = new DesignerCommand("RenameDestination", "RenameDestination", typeof(Commands));
        public static readonly DesignerCommand RenameInputType = new DesignerCommand("RenameInputType", "RenameInputType", typeof(Commands));
        public static readonly DesignerCommand RenameSample = new DesignerCommand("RenameSample", "RenameSample", typeof(Commands));
    }

    /// <summary>The routed commands that move through fields and pages.</summary>
    public static partial class NavigationCommands
    {
        public static readonly RoutedUICommand NextField = new RoutedUICommand("NextField", "NextField", typeof(NavigationCommands));
        public static readonly RoutedUICommand NextPage = new RoutedUICommand("NextPage", "NextPage", typeof(NavigationCommands));
        public static readonly RoutedUICommand PrevField = new RoutedUICommand("PrevField", "PrevField", typeof(NavigationCommands));
    }

    /// <summary>What the wizard asks of a page when it shows it and when it leaves it.</summary>
    public partial class WizardPageControl
    {
        public virtual bool Load(System.Windows.Threading.Dispatcher dispatcher, out string error)
        {
            error = null;
            return Load();
        }

        public virtual bool Save(System.Windows.Threading.Dispatcher dispatcher, out string error)
        {
            error = null;
            return true;
        }
    }

    /// <summary>Edits the name of an item: the text is the item's DisplayName; a blank name is an error; ForceSave writes the text back.</summary>
    public partial class NameControl
    {
        private readonly TextBox _box = new TextBox();
        private IPSxCore.IHierarchicalData _object;

        public event System.Action<object> NameChangedEvent;

        public NameControl()
        {
            Content = _box;
            _box.TextChanged += (s, e) =>
            {
                if (NameChangedEvent != null)
                    NameChangedEvent(this);
            };
        }

        public IPSxCore.IHierarchicalData Object
        {
            get { return _object; }
            set { _object = value; _box.Text = value == null ? string.Empty : value.DisplayName; }
        }

        public string Text
        {
            get { return _box.Text; }
            set { _box.Text = value; }
        }

        public bool HasError
        {
            get { return string.IsNullOrWhiteSpace(_box.Text); }
        }

        public void ForceSave()
        {
            if (_object != null && !HasError)
                _object.DisplayName = _box.Text.Trim();
        }
    }

    /// <summary>A choice offered by the add-item wizard.</summary>
    public partial class WizardChoice { }
}

namespace IPSxControls.Fields { internal static class _Ns { } }
namespace IPSxControls.Dialog { internal static class _Ns { } }
