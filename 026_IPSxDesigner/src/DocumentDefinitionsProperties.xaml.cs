/*
 * Shows the project's document definitions in a list and lets the user add one, or open one with a
 * double-click. Assigning DocumentDefinitions subscribes to each definition's PropertyChanged
 * event. When a definition reports CurrentImage, the dependency property is cleared and then set
 * to that definition's parent collection. The static CurrentListView exposes the list of the most
 * recently constructed instance.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using IPSxControls;
using IPSxServiceApi;

namespace IPSxDesigner
{
    /// <summary>
    /// Contains the DocumentationDefinition editor.
    /// </summary>
    public partial class DocumentDefinitionsProperties
    {
        /// <summary>
        /// Identifies the DocumentDefinitions dependency property.
        /// </summary>
        public static readonly DependencyProperty DocumentDefinitionsProperty = DependencyProperty.Register("DocumentDefinitions",
                                                                                                             typeof(DocumentDefinitionCollection),
                                                                                                             typeof(DocumentDefinitionsProperties));
        /// <summary>
        /// Gets the document definition list view currently selected.
        /// </summary>
        public static System.Windows.Controls.ListView CurrentListView { get; private set; }

        /// <summary>
        /// Initializes a new instance of the DocumentDefinitionsProperties class.
        /// </summary>
        public DocumentDefinitionsProperties()
        {
            DataContext = this;
            InitializeComponent();

            CurrentListView = lst;

            // The AddDocumentType command is handled by Add_Click when it is raised on this
            // control or on elements inside it.
            CommandBindings.Add(new CommandBinding(Commands.AddDocumentType.Command, Add_Click));
        }

        /// <summary>
        /// Gets or sets the DocumentDefinition collection.
        /// </summary>
        public DocumentDefinitionCollection DocumentDefinitions
        {
            get { return (DocumentDefinitionCollection) GetValue(DocumentDefinitionsProperty); }
            set
            {
                SetValue(DocumentDefinitionsProperty, value);

                if (value == null)
                    return;

                // Subscription happens only through this setter. WPF bindings and the SetValue
                // calls in item_PropertyChanged store the value without running it.
                foreach (var def in value)
                    def.PropertyChanged += item_PropertyChanged;
            }
        }

        private void item_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (!e.PropertyName.Equals("CurrentImage"))
                return;

            // Setting null first makes the next assignment a real change, so bound views re-read
            // the collection even when the parent is the instance already held.
            SetValue(DocumentDefinitionsProperty, null);

            var item = sender as DocumentDefinition;
            if (item != null)
                SetValue(DocumentDefinitionsProperty, item.Parent);
        }

        private void lst_PreviewMouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            if (lst.SelectedItem != null)
                DesignerHelper.SelectItem(lst.SelectedItem as DocumentDefinition);
        }

        private void Add_Click(object sender, RoutedEventArgs e)
        {
            // The new definition is given the collection and its reference is not kept. Refactor
            // then runs on the whole project.
            new DocumentDefinition(DocumentDefinitions);
            Project.Current.Refactor();
        }
    }
}
