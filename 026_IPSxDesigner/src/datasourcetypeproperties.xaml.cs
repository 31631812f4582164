/*
 * Shows one data source type for editing: Initialize binds the name editor and the view's data
 * context to that type.
 */
using IPSxServiceApi;
using System;
using System.Windows;
using System.Windows.Controls;

namespace IPSxDesigner
{
    /// <summary>
    /// Interaction logic for DataSourceTypeProperties.xaml
    /// </summary>
    public partial class DataSourceTypeProperties : UserControl
    {
        private DataSourceType DataSourceType = null;
        public DataSourceTypeProperties()
        {
            InitializeComponent();
        }

        public void Initialize (DataSourceType DataSourceType)
        {
            this.DataSourceType = DataSourceType;
            txtName.Object = DataSourceType;
            this.DataContext = DataSourceType;
            // The settings object builds its own editor, with null passed, and that editor
            // replaces whatever the host showed before.
            Settings.Content = DataSourceType.Settings.CreateUserInterface(null);
        }




    }
}
