/*
 * Static entry points the designer uses to add, select and remove items in the project tree.
 * ProjectTree and ImagesPickerDialog must be assigned before these methods run, because they are
 * dereferenced without null checks. Add dispatches on the runtime type of the node to a private
 * helper; most helpers open a wizard or dialog and return the created item, or null on cancel.
 * Several helpers also expand the parent in the tree and record an achievement in the user
 * settings.
 */
using System;
using System.Linq;
using System.Windows;
using IPSxCore;
using IPSxCore.Exceptions;
using IPSxCore.Expression;
using IPSxServiceApi;
using Microsoft.Win32;
using IPSxControls;
using System.IO;

namespace IPSxDesigner
{
	public static class DesignerHelper
	{
		public static TreeDocumentViewControl ProjectTree { get; set; }
		public static ImagesPickerDialog ImagesPickerDialog { get; set; }

		public static void SelectItem(IHierarchicalData item)
		{
			ProjectTree.Tree.SelectItem(item);
			SimpleClipBoard.Instance.ClippedItem = item;
		}

		public static void SetIsDraggable(IHierarchicalData data,bool value)
		{
			ProjectTree.Tree.SetIsDraggable(data,true);

		}

		public static IHierarchicalData Add(IHierarchicalData data)
		{
			IHierarchicalData value = null;

			// The first matching type check wins, and a null or unmatched node falls through so
			// that null is returned.
			if (data is PageDefinition || data is PageDefinitionCollection)
				value= AddPageDefinition(data);

			else if (data is BatchFieldsDefinition || data is DocumentFieldsDefinition || data is PageFieldsDefinition)
			{
				IndexingDefinition definition = (IndexingDefinition)data;
				value= AddFieldDescriptor(definition.Fields);
			}
			else if (data is BatchDefinition || data is BatchDefinitionCollection)
				value= AddBatchDefinition(data);

			else if (data is DocumentDefinition || data is DocumentDefinitionCollection)
				value= AddDocumentDefinition(data);

			else if (data is OutputTypeCollection || data is OutputType)
				value= AddOutputType(data);

            else if (data is ScriptTypeCollection || data is ScriptType)
                value = AddScriptType();

            else if (data is DataSourceTypeCollection || data is DataSourceType)
                value = AddDataSourceType();

            else if (data is FieldDescriptor)
				value= AddFieldDescriptor((FieldDescriptorCollection)data.Parent, (FieldDescriptor)data);

			else if (data is FieldDescriptorCollection)
				value= AddFieldDescriptor((FieldDescriptorCollection)data);

			else if (data is SettingsCollection)
				value= AddOperation((SettingsCollection)data);

			else if (data is ImageDefinitionCollection)
				value= AddImage((ImageDefinitionCollection)data);

			else if (data is Settings && ((Settings)data).Factory.Name.Equals("ImageProcessing"))
				value= AddImageOperations((Settings)data);

            else if (data is ProjectParametersCollection)
            {
                // This branch edits a detached copy. Each existing parameter is copied into a new
                // collection, and a new one named from the localized "Parameter" text is added.
                // The dialog also receives the real collection. The branch returns null whatever
                // the dialog result.
                ProjectParametersCollection ppc = new ProjectParametersCollection(null);
                foreach (ProjectParameter pp in data.Children)
                    new ProjectParameter(pp.DisplayName, pp.Value, pp.ParameterList, pp.IsDefault, ppc);

                ProjectParameter clone = new ProjectParameter(WPFLocalizeExtension.Engine.Babl.GetString("Parameter"), null, null, false, ppc);
                clone.GenerateName(clone.DisplayName, ppc);
                ProjectParameterProperties pp1 = new ProjectParameterProperties (clone, true, (ProjectParametersCollection)data);
                ContentDialog dialog = new ContentDialog(pp1, WPFLocalizeExtension.Engine.Babl.GetString("Parameter"), System.Windows.Controls.ScrollBarVisibility.Auto, System.Windows.Controls.ScrollBarVisibility.Auto, true, true, true, false) { Width = 450, Height = 170, ResizeMode = ResizeMode.NoResize };
                dialog.ShowDialog();
            }

			return value;
		}

		public static void Remove(IHierarchicalData data)
		{
			// An item outside the current selection is removed on its own; otherwise the whole
			// selection is removed.
			if (!ProjectTree.SelectedItems.Contains(data))
			{
				ProjectTree.Tree.RemoveItem(data);
				return;
			}

			// Only the first selected item is checked; if it is a default batch or document
			// definition, nothing in the selection is removed.
			var first = ProjectTree.SelectedItems.First();
			if (first is BatchDefinition && ((BatchDefinition)first).IsDefault)
				return;

			if (first is DocumentDefinition && ((DocumentDefinition)first).IsDefault)
				return;

			ProjectTree.Tree.RemoveSelectedItems();
		}

		private static IHierarchicalData AddImage(ImageDefinitionCollection images)
		{
			// The dialog instance is shared, so InitialPath set below carries over and the next
			// call opens in the folder of the last picked path.
			ImagesPickerDialog dialog = ImagesPickerDialog;

			bool? value = dialog.ShowDialog();
			if (value != true)
				return null;

			ImageDefinition def = null;
			bool isFingerPrintMissing = false;
			// Paths that fail the image check or the read check are skipped silently, and the
			// error text is discarded.
			foreach (string imagePath in dialog.ImagePaths)
			{
				dialog.InitialPath = System.IO.Path.GetDirectoryName(imagePath);
				string error = "";
				if (Image.CheckImage(imagePath, ref error) && SystemVariables.CanRead(imagePath))
				{
					ImageDefinition im = images.AddImage(imagePath);
					if (im == null)
						continue;

					// def holds the first image actually added, which is the value returned; for
					// example, if three files are picked and only the second and third load, the
					// second is returned.
					if (def == null)
						def = im;
					
					var page = im.FindAncestorOfType<PageDefinition>();
					if (page != null)
					{
						page.CurrentImage = im;
						// If any added image's page has fingerprinting enabled, the project
						// fingerprint is reset once after the loop.
						isFingerPrintMissing |= page.EnableFingerPrint;
					}
				}
			}
			if (Project.Current != null && isFingerPrintMissing)
				Project.Current.ResetFingerPrint();
			return def;
		}

		public static IHierarchicalData AddImageOperations(Settings settings)
		{
			WizardControl wizzard = new WizardControl(settings);
			bool? value = wizzard.ShowDialog(640,540);

			if (value != true)
				return null;

			ProjectTree.Tree.ExpandItem(settings);
			return wizzard.Settings;
		}

		private static IHierarchicalData AddOperation(IHierarchicalData parent)
		{
			// Outside a page definition, an operation needs a current image in the open project;
			// without one a localized UserException is thrown.
			if (parent.FindAncestorOfType<PageDefinition>() == null &&
				Project.Current != null && Project.Current.CurrentImage == null)
            { 
				throw new UserException(WPFLocalizeExtension.Engine.Babl.GetString("NoImageError"));
                }

			if (!ProjectTree.SelectedItems.Any())
				return null;

			// The wizard targets the settings collection above the first selected tree item, not
			// necessarily the parent argument, which is only expanded afterwards.
			var settings = ProjectTree.SelectedItems.First().FindAncestorOfType<SettingsCollection>();
			if (settings == null)
				return null;

			WizardControl wizzard = new WizardControl(settings);
			bool? value = wizzard.ShowDialog(640,540);

			if (value != true)
				return null;

			UserSettings.Current.Achieve("AchievementFirstOperation");
			ProjectTree.Tree.ExpandItem(parent);
			return wizzard.Settings;
		}

		private static IHierarchicalData AddPageDefinition(IHierarchicalData data)
		{
			var definitions = data.FindAncestorOfType<PageDefinitionCollection>();
			WizardControl wizzard = new WizardControl();
			wizzard.Initialize(WizardFlow.addPageType, definitions);

			bool? value = wizzard.ShowDialog(640,540);

			return value != true ? null : wizzard.PageDefinition;
		}

		private static IHierarchicalData AddBatchDefinition(IHierarchicalData data)
		{
			Project project = Project.Current;
			BatchDefinition definition = new BatchDefinition(null, project.Batches);
			ProjectTree.Tree.ExpandItem(project.Batches);

			UserSettings.Current.Achieve("AchievementFirstBatchType");
			return definition;
		}

		private static IHierarchicalData AddDocumentDefinition(IHierarchicalData data)
		{
			Project project = Project.Current;
			DocumentDefinition definition = new DocumentDefinition(null, project.Documents);
			ProjectTree.Tree.ExpandItem(project.Documents);

            UserSettings.Current.Achieve("AchievementFirstDocumentType");
			return definition;
		}

		private static IHierarchicalData AddFieldDescriptor(FieldDescriptorCollection parent, FieldDescriptor actual = null)
	    {
	        if (parent == null)
	            return null;

            // The descriptor is assigned to parent only after the edit dialog returns true; on
            // cancel this method assigns nothing to parent.
            FieldDescriptor descriptor = new FieldDescriptor(parent.GetDefaultName(), null);

		    bool? value = FieldDialog.Edit(descriptor, true);

            if (value != true)
		        return null;

		    Project.Current.UpdateDataContext();
            descriptor.Parent = parent;
		
            if(actual != null)
	        {
                // When the add starts from an existing descriptor, the new one moves from its
                // current index to just after actual; for example, with actual at 2 and the new
                // item at 5, it moves to 3.
                int index = parent.IndexOf(actual);
                int indexNew = parent.IndexOf(descriptor);
                parent.Move(indexNew, index+1);
	        }

	        SetIsDraggable(descriptor, true);
			parent.Update();

			return descriptor;
		}

		private static IHierarchicalData AddOutputType(IHierarchicalData data)
		{
			Project project = Project.Current;
			// The new output type gets a generated name and an empty boolean condition that is
			// parsed at once. It also gets a clone of the first destination whose Id is "folder",
			// if there is one.
			OutputType clone = new OutputType(project.OutputTypes);
			clone.GenerateName();

			BooleanExpression expression = new BooleanExpression();
			clone.Condition = expression;
			expression.Parse();

			foreach (OutputDestination destination in project.OutputDestinations)
			{
				if (destination.Id != "folder")
					continue;

				clone.Destinations.Add((OutputDestination)destination.Clone());
				break;
			}

			project.OutputTypes.ForceRefresh();
			ProjectTree.Tree.ExpandItem(project.OutputTypes);
			UserSettings.Current.Achieve("AchievementFirstOutputType");

		    // When the add starts from an existing output type, the last entry of the collection
		    // moves to just after it; for example, with 4 types and data at index 1, index 3 moves
		    // to 2.
		    if (data is OutputType)
		    {
		        int index = data.Parent.Children.IndexOf(data);
                project.OutputTypes.Move(project.OutputTypes.Count - 1, index + 1);
		    }
		    return clone;
		}

        private static IHierarchicalData AddDataSourceType ()
        {
            WizardControl wizzard = new WizardControl();
            wizzard.Initialize(WizardFlow.addDataSourceType, null);

            bool? value = wizzard.ShowDialog(640, 540);

            return value != true ? null : wizzard.DataSourceType;
        }

        private static IHierarchicalData AddScriptType()
        {
            // Without an open project no dialog is shown; otherwise the chosen .dll, .cs or .vb
            // file is added through the project's script types.
            if (Project.Current == null)
                return null;
            OpenFileDialog dialog = new OpenFileDialog
            {
                Title = WPFLocalizeExtension.Engine.Babl.GetString("SelectScript"),
                RestoreDirectory = true,
                InitialDirectory=Project.Current.Path,
                Filter = WPFLocalizeExtension.Engine.Babl.GetString("ScriptFiles") + "|*.dll;*.cs;*.vb"
            };

            bool? value = dialog.ShowDialog();
            return value != true ? null : Project.Current.ScriptTypes.AddScript(dialog.FileName);
        }
    }
}
