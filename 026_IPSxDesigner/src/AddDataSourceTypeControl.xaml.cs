/*
 * Wizard page where the user names a new data source and picks its kind from a combo box. Each
 * selection trims the wizard pages after the current step and sets the wizard Flow that decides
 * which pages come next. It also replaces the DataSourceType settings with a fresh object from the
 * matching plugin factory, carrying over the display name. CanNext returns false for this page.
 */
using System;
using System.Collections.Generic;
using System.Text;
using IPSxControls;
using IPSxCore;
using IPSxServiceApi;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Collections.ObjectModel;
using WPFLocalizeExtension.Engine;

namespace IPSxDesigner
{
    /// <summary>
    /// Interaction logic for AddDataSourceTypeControl.xaml
    /// </summary>
    public partial class AddDataSourceTypeControl : WizardPageControl
    {
        private WizardControl wizard;

        public ObservableCollection<DataSourceTypePlugin> Plugins { get; set; }

        public DataSourceType DataSourceType { get; set; }

        public AddDataSourceTypeControl(WizardControl wizard)
        {
            this.Plugins = new ObservableCollection<DataSourceTypePlugin>();
            this.wizard = wizard;
            this.DataSourceType = wizard.DataSourceType;
            // A unique name is assigned before any plugin is selected, because the selection
            // handler copies DisplayName into the new settings.
            this.DataSourceType.DisplayName = Project.Current.GetUniqueDataSourceName();

            this.Plugins.Add(new DataSourceTypePlugin("List", "LIST"));
            this.Plugins.Add(new DataSourceTypePlugin("Odbc", "ODBC"));
            this.Plugins.Add(new DataSourceTypePlugin("Excel", "EXCEL"));
            // The text-files entry reuses the Excel description; the selection handler tells it
            // apart only by its index, 3.
            this.Plugins.Add(new DataSourceTypePlugin(Babl.GetString("TextFiles").ToLower(), "EXCEL"));
            this.Plugins.Add(new DataSourceTypePlugin(Babl.GetString("Folders"), "FOLDERS"));
            this.Plugins.Add(new DataSourceTypePlugin("M-Files", "MFILES"));

            this.DataContext = this;
            InitializeComponent();
            txtName.Object = this.DataSourceType;

            // The list entry, at index 0, starts selected.
            this.cbxPlugins.SelectedIndex = 0;
        }


        public override bool IsValid()
        {
            if (this.txtName.HasError)
                return false;

            return !string.IsNullOrEmpty(this.DataSourceType.DisplayName);
        }

        public override bool Validate()
        {
            return Project.Current != null;
        }

        public override bool CanNext()
        {
            return false;
        }

        private void CbxPlugins_OnSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Remove all pages after the current step
            var originalPagesCount = wizard.Pages.Count;
            // Truncates the page list to Step + 1 entries. For example, with 5 pages at step 1,
            // indices 4, 3 and 2 are removed, leaving 2; removing from the end keeps the remaining
            // indices stable.
            if (originalPagesCount > wizard.Step + 1)
            {
                for (var i = originalPagesCount - 1; i > wizard.Step ; i--)
                {
                    wizard.Pages.RemoveAt(i);
                }
            }

            // These defaults apply when no branch below matches, such as SelectedIndex -1 when
            // nothing is selected.
            wizard.Flow = WizardFlow.addDataSourceType;
            var dataFactory = PluginManager.GetFactory("DataSourceOdbc");
            // List
            if (this.cbxPlugins.SelectedIndex == 0)
            {
                wizard.Flow = WizardFlow.addDataSourceList;
                dataFactory = PluginManager.GetFactory("DataSourceList");
            }
            // Odbc
            else if (this.cbxPlugins.SelectedIndex == 1)
            {
                wizard.Flow = WizardFlow.addDataSourceOdbc;
                dataFactory = PluginManager.GetFactory("DataSourceOdbc");
            }
            // Excel or text file
            else if (this.cbxPlugins.SelectedIndex == 2 || this.cbxPlugins.SelectedIndex == 3)
            {
                wizard.Flow = WizardFlow.addDataSourceExcel;
                dataFactory = PluginManager.GetFactory("DataSourceExcel");
            }
            // Folders
            else if (this.cbxPlugins.SelectedIndex == 4)
            {
                wizard.Flow = WizardFlow.addDataSourceFolders;
                dataFactory = PluginManager.GetFactory("DataSourceFolders");
            }
            else if (this.cbxPlugins.SelectedIndex >= 5)
            {
                // Index 5, the M-Files entry, maps to the DrareNo flow and factory.
                wizard.Flow = WizardFlow.addDataSourceDrareNo;
                dataFactory = PluginManager.GetFactory("DataSourceDrareNo");
            }

            if (dataFactory != null)
            {
                // Each selection discards earlier settings and starts from the factory's new
                // settings; if the factory lookup returned null, the previous settings are kept.
                this.DataSourceType.Settings = dataFactory.CreateSettings();
                this.DataSourceType.Settings.SetOption("name", this.DataSourceType.DisplayName);
                // True only for the text-files entry, so the shared Excel settings distinguish it
                // from the Excel entry.
                this.DataSourceType.Settings.SetOption("textfile", (this.cbxPlugins.SelectedIndex == 3).ToString());
                if (this.cbxPlugins.SelectedIndex == 5)
                {
                    this.DataSourceType.Settings.SetOption("target", "drareno.mfiles.dll");
                    // Only this entry adds the data source to the wizard at selection time, after
                    // its target option is set.
                    wizard.AddDataSource(this.DataSourceType);
                }
            }
        }
    }

    /// <summary>
    /// Name and Description pair listed in the plugin combo box; both are set once through the
    /// constructor and cannot be changed from outside.
    /// </summary>
    public class DataSourceTypePlugin
    {
        public string Name { get; private set; }

        public string Description { get; private set; }

        public DataSourceTypePlugin(string name, string description)
        {
            this.Name = name;
            this.Description = description;
        }
    }
}
