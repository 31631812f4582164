/*
 * Shows the project's parameters in a list view bound to a ProjectParametersCollection and handles
 * the Edit and Erase commands for it. Editing copies every listed parameter into a temporary
 * collection and opens the copy of the selected one in a ProjectParameterProperties dialog. It
 * then writes that copy's name and value back onto the selected item. Removing asks for
 * confirmation, deletes the selected items from Project.Current.Parameters one at a time,
 * reselects a neighbouring row and calls Update. Initialize must run after construction to supply
 * the data and bind the commands.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media.Effects;
using IPSxControls;
using IPSxCore;
using IPSxManager;
using IPSxDesigner;
using IPSxServiceApi;
using WPFLocalizeExtension.Engine;

namespace IPSxDesigner
{
    /// <summary>
    /// Interaction logic for ProjectParametersControl.xaml
    /// </summary>
    public partial class ProjectParametersControl
    {
        
        #region Constructors
        /// <summary>
        /// Initialization of ProjectParametersControl
        /// </summary>
        public ProjectParametersControl()
        {
            InitializeComponent();

            // The property is static, so it exposes the list view of the most recently constructed
            // control.
            CurrentListView = this.parametersList;
        }

        public void Initialize(ProjectParametersCollection parameters)
        {
            this.DataContext = parameters;
            // The Edit and Erase commands get their enabling checks, CanEdit and CanRemove, only
            // through these bindings.
            this.CommandBindings.Add(new CommandBinding(IPSxControls.Commands.Edit.Command, OnEdit, CanEdit));
            this.CommandBindings.Add(new CommandBinding(IPSxControls.Commands.Erase.Command, Remove_Click, CanRemove));
        }

        public static System.Windows.Controls.ListView CurrentListView { get; private set; }

        private void CanEdit(object sender, CanExecuteRoutedEventArgs e)
        {
            // Editing needs exactly one selected row; zero or several selected rows disable it.
            e.CanExecute = parametersList.SelectedItems.Count == 1;
        }

        private void OnEdit(object sender, ExecutedRoutedEventArgs e)
        {
            Edit();
        }

        private void parametersList_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            Edit();
        }

        private void Edit()
        {
            if (parametersList.SelectedItem != null)
            {
                // Every listed parameter is copied into this throwaway collection, which is passed
                // to each constructor as its IHierarchicalData. Only the copy of the selected item
                // is kept in param, and the originals stay untouched until the dialog closes.
                ProjectParametersCollection tmp = new ProjectParametersCollection(null);

                ProjectParameter param = null;

                foreach(ProjectParameter p in parametersList.ItemsSource)
                {
                    // The selected row is matched by reference, and its copy gets a cloned
                    // DisplayName string.
                    if (p == parametersList.SelectedItem)
                        param = new ProjectParameter(p.DisplayName.Clone() as string, p.Value, p.ParameterList, p.IsDefault, tmp as IHierarchicalData);
                    else
                        new ProjectParameter(p.DisplayName as string, p.Value, p.ParameterList, p.IsDefault,  tmp as IHierarchicalData);
                }
                // The dialog is created with isNew false and no parent, so EndEdit leaves the
                // copy's Parent as it is.
                ProjectParameterProperties parametersConfiguration = new ProjectParameterProperties(param);

                ContentDialog dialog = new ContentDialog(parametersConfiguration, Babl.GetString("Parameter"), ScrollBarVisibility.Auto, ScrollBarVisibility.Auto
                    , true, true, true) { Width = 450, Height = 170, ResizeMode = ResizeMode.NoResize};

                // The result of ShowDialog is not checked. The copy's name and value are always
                // written back onto the selected item, so a cancelled edit depends on the copy
                // having been reverted.
                dialog.ShowDialog();

                (parametersList.SelectedItem as ProjectParameter).DisplayName = param.DisplayName;

                (parametersList.SelectedItem as ProjectParameter).Value = param.Value;

            }
        }

        private void CanRemove(object sender, CanExecuteRoutedEventArgs e)
        {
            // Removal needs at least one selected row, and none of the selected parameters may be
            // a default one.
            e.CanExecute = parametersList.SelectedItems.Count > 0 && !parametersList.SelectedItems.Cast<ProjectParameter>().Any(p => p.IsDefault);
        }

        private void Remove_Click(object sender, RoutedEventArgs e)
        {
            string message = string.Empty;
            // For example, three selected rows produce the MultipleDelete text formatted with 3,
            // while a single row produces "Delete <item>?".
            if (parametersList.SelectedItems.Count > 1)
                message = string.Format(Babl.GetString("MultipleDelete"), parametersList.SelectedItems.Count);
            else
                message = Babl.GetString("Delete") + " " + parametersList.SelectedItem.ToString() + "?";

            var result = CMessageBox.Show( message, Babl.GetString("ConfirmDeleteTitle"), eMessageBoxButton.YesNo, eMessageBoxImage.Question);
            // Any answer other than Yes aborts the removal.
            if (result != eMessageBoxResult.Yes)
                return;

            int index = -1;

            // The loop always takes the first remaining selected item. It ends only when removing
            // that item from Project.Current.Parameters also drops it from SelectedItems.
            while (parametersList.SelectedItems.Count > 0) 
            {
                ProjectParameter selectedParameter = parametersList.SelectedItems[0] as ProjectParameter;
                // After the loop, index holds the position of the last removed item.
                index = Project.Current.Parameters.IndexOf(selectedParameter);

                Project.Current.Parameters.Remove(selectedParameter);
            }

            if (index >= 0)
            {
                // For example, with five items, removing the one at index 4 leaves four, so index
                // 3 is selected. Removing the one at index 1 instead selects the item that moved
                // into position 1.
                if (index >= Project.Current.Parameters.Count)
                    parametersList.SelectedIndex = Project.Current.Parameters.Count - 1;
                else
                    parametersList.SelectedIndex = index;
            }
           // Update runs once, after all removals and the reselection.
           Project.Current.Parameters.Update();

        }
        #endregion
    }
}
