/*
 * Lists the batch definitions of a project and lets the user open or create them. Assigning
 * BatchDefinitions subscribes to each definition's change events. A "CurrentImage" change resets
 * the property to the definition's parent collection so that bindings refresh. The most recently
 * built instance exposes its list view through the static CurrentListView.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace IPSxDesigner
{
	public partial class BatchDefinitionsProperties : UserControl
	{
		public static readonly DependencyProperty BatchDefinitionsProperty =
			   DependencyProperty.Register(
					"BatchDefinitions",
					typeof(IPSxServiceApi.BatchDefinitionCollection),
					typeof(BatchDefinitionsProperties));

		public static System.Windows.Controls.ListView CurrentListView
		{
			get;
			private set;
		}

		public BatchDefinitionsProperties()
		{
			DataContext = this;
			InitializeComponent();
			CurrentListView = lst;
			CommandBindings.Add(new CommandBinding(IPSxControls.Commands.CreateBatchType.Command, Add_Click));
		}

		public IPSxServiceApi.BatchDefinitionCollection BatchDefinitions
		{
			get
			{
				return (IPSxServiceApi.BatchDefinitionCollection)this.GetValue(BatchDefinitionsProperty);
			}
			set
			{

				this.SetValue(BatchDefinitionsProperty, value);
				if (value == null)
					return;
				// Only definitions present in the collection when it is assigned are subscribed.
				foreach (IPSxServiceApi.BatchDefinition def in value)
					def.PropertyChanged += item_PropertyChanged;
			}
		}

		void item_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (!e.PropertyName.Equals("CurrentImage"))
				return;
			// Setting null first makes sure a change is raised even when Parent is the same
			// collection. SetValue bypasses the CLR setter, so the handlers are not subscribed a
			// second time.
			this.SetValue(BatchDefinitionsProperty, null);
			IPSxServiceApi.BatchDefinition def = sender as IPSxServiceApi.BatchDefinition;
			if (def != null)
				this.SetValue(BatchDefinitionsProperty, def.Parent);
		}

		private void lst_PreviewMouseDoubleClick(object sender, MouseButtonEventArgs e)
		{
			if (lst.SelectedItem != null)
				DesignerHelper.SelectItem(lst.SelectedItem as IPSxServiceApi.BatchDefinition);
		}

		private void Add_Click(object sender, RoutedEventArgs e)
		{
                // The new definition is given the collection and is not kept here; the project's
                // Refactor call follows right after.
                new IPSxServiceApi.BatchDefinition(null, BatchDefinitions);
                IPSxServiceApi.Project.Current.Refactor();
		}
	}
}
