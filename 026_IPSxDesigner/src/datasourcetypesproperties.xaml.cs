/*
 * Lists data source types in a sortable grid view and opens one in the project tree on a double
 * press. Initialize sets the collection as the data context. Selection changes remember the chosen
 * type, and a double press hands it to DesignerHelper.SelectItem. Clicking a column header sorts
 * the default collection view by that header's text. Repeated clicks on the same header flip the
 * direction, and the arrow template moves to the clicked header.
 */
using IPSxCore;
using IPSxServiceApi;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;

namespace IPSxDesigner
{
    /// <summary>
    /// Interaction logic for DataSourceTypesProperties.xaml
    /// </summary>
    public partial class DataSourceTypesProperties : UserControl
    {
        public DataSourceTypesProperties()
        {
            InitializeComponent();
            // The list of the most recently constructed instance is exposed through this static
            // property, so a newer instance replaces the reference.
            CurrentListView = typesList;
        }

        public static System.Windows.Controls.ListView CurrentListView { get; private set; }

        /// <summary>
        /// lastHeaderClicked and lastDirection carry the sort state between header clicks; null
        /// means nothing has been sorted yet.
        /// </summary>
        GridViewColumnHeader lastHeaderClicked = null;
        ListSortDirection lastDirection = ListSortDirection.Ascending;

        public void Initialize (DataSourceTypeCollection dataSourceTypes)
        {
            DataContext = dataSourceTypes;
        }

        private DataSourceType SelectedType { get; set; }

        private void typesList_SelectionChanged (object sender, SelectionChangedEventArgs e)
        {
            // Events that only deselect leave SelectedType unchanged, so it keeps the previously
            // chosen type.
            if (e.AddedItems != null && e.AddedItems.Count > 0 && e.AddedItems [0] is DataSourceType)
                SelectedType = (DataSourceType) e.AddedItems [0];

        }


        private void typesList_PreviewMouseDown (object sender, MouseButtonEventArgs e)
        {
            // A ClickCount of 2 or more counts as a double press; if nothing was ever selected,
            // SelectedType is still null and is passed on as null.
            if (e.ClickCount >= 2)
                DesignerHelper.SelectItem(SelectedType);

        }

        private void GridViewColumnHeader_Click (object sender, System.Windows.RoutedEventArgs e)
        {
            GridViewColumnHeader header = e.OriginalSource as GridViewColumnHeader;
            if (header != null)
            {
                // Padding headers fill the space to the right of the last column and have no
                // column to sort by.
                if (header.Role != GridViewColumnHeaderRole.Padding)
                {
                    ListSortDirection direction;
                    if (!Equals(header, lastHeaderClicked))
                    {
                        direction = ListSortDirection.Ascending;
                    }
                    else
                    {
                        if (lastDirection == ListSortDirection.Ascending)
                        {
                            direction = ListSortDirection.Descending;
                        }
                        else
                        {
                            direction = ListSortDirection.Ascending;
                        }
                    }

                    // The header text doubles as the property name of the sort description; for
                    // example, a header "Name" sorts by the Name property.
                    string headerString = header.Column.Header as string;
                    Sort(headerString, direction);

                    if (direction == ListSortDirection.Ascending)
                    {
                        header.Column.HeaderTemplate = Resources ["HeaderTemplateArrowUp"] as DataTemplate;
                    }
                    else
                    {
                        header.Column.HeaderTemplate = Resources ["HeaderTemplateArrowDown"] as DataTemplate;
                    }

                    // Remove arrow from previously sorted header
                    if (lastHeaderClicked != null && !Equals(lastHeaderClicked, header))
                    {
                        lastHeaderClicked.Column.HeaderTemplate = null;
                    }


                    lastHeaderClicked = header;
                    lastDirection = direction;
                }
            }
        }

        private void Sort (string sortBy, ListSortDirection direction)
        {
            ICollectionView dataView = CollectionViewSource.GetDefaultView(typesList.ItemsSource);
            // Clearing first keeps exactly one sort key, so sorts on different columns do not
            // stack.
            dataView.SortDescriptions.Clear();
            SortDescription sd = new SortDescription(sortBy, direction);
            dataView.SortDescriptions.Add(sd);
            dataView.Refresh();

        }
    }
}
