/*
 * Edits a project's script types and lists its event handlers. Initialize binds the given
 * collection as DataContext and shows the event handler list only when Project.Current has
 * handlers. Commands registered in the constructor let the user edit a selected handler, add a
 * script file chosen in a file dialog, and delete the selected types after confirmation.
 * Double-clicking the types list passes the last selected type to DesignerHelper.SelectItem, and
 * clicking a column header sorts the list by that column.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using IPSxServiceApi;
using IPSxCore;
using IPSxControls;
using System.ComponentModel;
using WPFLocalizeExtension.Engine;

namespace IPSxDesigner
{
	public partial class ScriptTypesProperties : UserControl
	{
		public ScriptTypesProperties()
		{
			InitializeComponent();
			SetCommandBindings();
		}

		public void Initialize(ScriptTypeCollection scriptTypes)
		{
			DataContext = scriptTypes;
			if (Project.Current == null)
				return;

			Helper.SetVisibility(Project.Current.EventHandlers.Count > 0, grdEventHandlers, brdEventHandlers);
			ctlEventHandlers.ItemsSource = Project.Current.EventHandlers;
		}

		private void CanEdit(object sender, CanExecuteRoutedEventArgs e)
		{
			// Editing applies to the event handler list, while deleting is enabled by the types
			// list instead.
			e.CanExecute = ctlEventHandlers.SelectedItem != null;
		}

		private void Edit(object sender, RoutedEventArgs e)
		{
			if (ctlEventHandlers.SelectedItem is CsEventHandler handler)
				handler.Configure();
		}

		private void Create(object sender, RoutedEventArgs e)
		{
			if (Project.Current == null) return;
			var ofd = new Microsoft.Win32.OpenFileDialog
			{
				Title = Babl.GetString("SelectScript"),
				RestoreDirectory = true,
				InitialDirectory = Project.Current.Path,
				Filter = $"{Babl.GetString("ScriptFiles")}|*.dll;*.cs;*.vb"
			};

			var r = ofd.ShowDialog();
			// ShowDialog returns null or false when the dialog is cancelled, so nothing is added.
			if (r == null || !r.Value) return;

			Project.Current.ScriptTypes.AddScript(ofd.FileName);
		}

		private void CanDelete(object sender, CanExecuteRoutedEventArgs e)
		{
			e.CanExecute = typesList.SelectedItem != null;
		}

		private void Delete(object sender, RoutedEventArgs e)
		{
			// The message shows the count when several types are selected and the type's own text
			// for a single one.
			var msg = typesList.SelectedItems.Count > 1
				? string.Format(Babl.GetString("MultipleDelete"), typesList.SelectedItems.Count)
				: $"{Babl.GetString("Delete")} {typesList.SelectedItem}?";

			var r = CMessageBox.Show(msg, Babl.GetString("ConfirmDeleteTitle"), eMessageBoxButton.YesNo, eMessageBoxImage.Question);
			if (r != eMessageBoxResult.Yes)
				return;

			var index = -1;
			// Each pass removes the first selected type. The loop relies on Remove also dropping
			// that type from SelectedItems, and index ends up as the position of the last type
			// removed.
			while (typesList.SelectedItems.Count > 0)
			{
				var type = typesList.SelectedItems[0] as ScriptType;

				index = Project.Current.ScriptTypes.IndexOf(type);
				Project.Current.ScriptTypes.Remove(type);
			}

			if (index >= 0)
			{
				// Selects the item now at the removed position, or the last item if that position
				// fell off the end. With five types and the fifth deleted, index 4 is not below
				// count 4, so index 3 is selected; an emptied list gives -1, which clears the
				// selection.
				typesList.SelectedIndex = index < Project.Current.ScriptTypes.Count
					? index : Project.Current.ScriptTypes.Count - 1;
			}

			Project.Current.ScriptTypes.Update();
		}

		private ScriptType SelectedType { get; set; }

		private void typesList_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			// Only additions update SelectedType, so deselecting leaves the previous type in place
			// for a later double-click.
			if (e.AddedItems != null && 
				e.AddedItems.Count > 0 && 
				e.AddedItems[0] != null && 
				e.AddedItems[0] is ScriptType)
					SelectedType = (ScriptType)e.AddedItems[0];
		}

		private void typesList_PreviewMouseDown(object sender, MouseButtonEventArgs e)
		{
			if (e.ClickCount >= 2)
				DesignerHelper.SelectItem(SelectedType);
		}

		private GridViewColumnHeader _lastHeaderClicked;
		private ListSortDirection _lastDirection = ListSortDirection.Ascending;

		private void GridViewColumnHeader_Click(object sender, RoutedEventArgs e)
		{
			GridViewColumnHeader h = e.OriginalSource as GridViewColumnHeader;

			if (h == null ||
				h.Role == GridViewColumnHeaderRole.Padding)
				return;

			// A newly clicked header starts ascending; clicking the same header again flips the
			// previous direction.
			var direction = !Equals(h, _lastHeaderClicked) ? ListSortDirection.Ascending : (_lastDirection == ListSortDirection.Ascending ? ListSortDirection.Descending : ListSortDirection.Ascending);
			// The header text is used as the sort property path, so it has to match a property
			// name of the listed items.
			var sortBy = h.Column.Header as string;

			Sort(sortBy, direction);

			var template = direction == ListSortDirection.Ascending ? "HeaderTemplateArrowUp" : "HeaderTemplateArrowDown";

			// The arrow template on this header shows the direction, and the previous header's
			// arrow is cleared just below.
			h.Column.HeaderTemplate = Resources[template] as DataTemplate;

			/* Remembering */
			if (_lastHeaderClicked != null && !Equals(_lastHeaderClicked, h))
				_lastHeaderClicked.Column.HeaderTemplate = null;

			_lastHeaderClicked = h;
			_lastDirection = direction;
		}

		/* This method sorts and used in method above (GridViewColumnHeader_Click) */
		private void Sort(string sortBy, ListSortDirection direction)
		{
			var dataView = CollectionViewSource.GetDefaultView(typesList.ItemsSource);
			// Clearing first keeps a single sort key active at a time.
			dataView.SortDescriptions.Clear();
			var sortDescription = new SortDescription(sortBy, direction);
			dataView.SortDescriptions.Add(sortDescription);
			dataView.Refresh();
		}

		private void SetCommandBindings()
		{
			CommandBindings.Add(new CommandBinding(Commands.EditScript.Command, Edit, CanEdit));
			CommandBindings.Add(new CommandBinding(Commands.CreateScript.Command, Create));
			CommandBindings.Add(new CommandBinding(Commands.DeleteScript.Command, Delete, CanDelete));
		}
	}
}
