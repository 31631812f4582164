/*
 * Edits one ProjectParameter through a form bound to it as DataContext. BeginEdit snapshots the
 * display name and value. CancelEdit either removes a newly created parameter from its parent's
 * children or restores that snapshot. EndEdit assigns the supplied collection as Parent when
 * needed and then calls txtName.ForceSave().
 */
using IPSxCore;
using IPSxManager;
using IPSxServiceApi;
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;

namespace IPSxDesigner
{
    /// <summary>
    /// Interaction logic for ProjectParameterProperties.xaml
    /// </summary>
    public partial class ProjectParameterProperties
    {
        /// <summary>
        /// These hold the values snapshotted by BeginEdit and restored by CancelEdit for an
        /// existing parameter; they stay null if BeginEdit was never called.
        /// </summary>
        string oldName, oldValue;
        bool isNew = false;
        ProjectParametersCollection parent;

        public ProjectParameterProperties(ProjectParameter param, bool isNew = false, ProjectParametersCollection parent=null)
        {
            InitializeComponent();

            this.DataContext = param;

            txtName.Object = param;
            // Default parameters keep their name, so the name box is disabled for them.
            if (param.IsDefault)
                txtName.IsEnabled = false;

            // When the parameter offers a list of choices, the free-text box is hidden and the
            // combo box shows that list; a null or empty list keeps the text box.
            if(param.ParameterList != null &&  param.ParameterList.Count >0)
            {
                txtParam.Visibility = Visibility.Collapsed;
                cmbParam.Visibility = Visibility.Visible;
                cmbParam.ItemsSource = param.ParameterList;
            }
            this.isNew = isNew;
            this.parent = parent;
            
        }

        public override void BeginEdit()
        {
            oldName = (DataContext as ProjectParameter).DisplayName;

            oldValue = (DataContext as ProjectParameter).Value;
        }

        public override void CancelEdit()
        {
            if(isNew)
            {
                (DataContext as ProjectParameter).Parent.Children.Remove((DataContext as ProjectParameter)); 
            }
            else
            {
                (DataContext as ProjectParameter).DisplayName = oldName;

                (DataContext as ProjectParameter).Value = oldValue;
            }
        }

        public override void EndEdit()
        {
            // A non-null parent is assigned even when isNew is false, while isNew with no parent
            // sets Parent to null.
            if(isNew || parent!=null)
                (DataContext as ProjectParameter).Parent = parent;

            txtName.ForceSave();
        }
    }
}
